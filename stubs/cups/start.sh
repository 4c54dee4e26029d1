#!/usr/bin/env bash
# Stands in for the office printer: starts CUPS by hand with one cups-pdf queue named PDF as the
# default printer, so preview and printing work here; printed pages land as PDF files in ~/PDF/.
set -e
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
  /usr/sbin/cupsd
  for i in $(seq 1 40); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.25; done
fi
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -E -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd
lpoptions -d PDF >/dev/null
echo "printer stand-in ready: queue PDF"
