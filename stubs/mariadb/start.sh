#!/usr/bin/env bash
# Stands in for the Oracle database: starts MariaDB (sql_mode=ORACLE) on 127.0.0.1:3316 with its
# data folder outside git, and (re)creates database H0932QF from db/schema.sql and sample.sql.
set -e
here=$(cd "$(dirname "$0")" && pwd)
top=$(cd "$here/../.." && pwd)
data=${H0932QF_DB_DIR:-/var/tmp/h0932qf-mariadb}
sock=$data/mariadb.sock
client="mariadb --defaults-file=$here/my.cnf -uroot --socket=$sock"
if [ ! -d "$data/mysql" ]; then
  mkdir -p "$data"
  mariadb-install-db --defaults-file="$here/my.cnf" --user=root --datadir="$data" --auth-root-authentication-method=socket >/dev/null
fi
if ! $client -e "SELECT 1" >/dev/null 2>&1; then
  nohup mariadbd --defaults-file="$here/my.cnf" --user=root --datadir="$data" --socket="$sock" \
    --pid-file="$data/mariadb.pid" --log-error="$data/error.log" >/dev/null 2>&1 &
  for i in $(seq 1 60); do $client -e "SELECT 1" >/dev/null 2>&1 && break; sleep 0.5; done
fi
$client <<SQL
DROP DATABASE IF EXISTS H0932QF;
CREATE DATABASE H0932QF CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'h0932qf'@'127.0.0.1' IDENTIFIED BY 'h0932qf';
GRANT ALL ON H0932QF.* TO 'h0932qf'@'127.0.0.1';
SQL
$client H0932QF < "$top/db/schema.sql"
$client H0932QF < "$here/sample.sql"
echo "database stand-in ready on 127.0.0.1:3316"
