Option Strict Off
Option Explicit On
Imports System.Drawing.Printing
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

'**********************************************************
'　　売掛管理表 帳票（gintPrintType 1 プレビュー　2 印刷　3 ＰＤＦ）
'　　gdtbMain を Excel と同じ並びで A4 横に描く
'**********************************************************
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

    Private Const mint行数 As Integer = 30                 '1頁の明細行数
    Private WithEvents mdocPrint As New PrintDocument
    ''' <summary>
    ''' This is the index of the next page PrintPage draws. BeginPrint resets it so each print or
    ''' preview pass starts at page 0.
    ''' </summary>
    Private mintPage As Integer
    Private mctlPreview As New PrintPreviewControl With {.Dock = DockStyle.Fill, .Zoom = 0.8}
    Private mstr条件(2) As String

    Public Sub New()
        MyBase.New()
        Me.Text = gHeaderTitle
        Me.ClientSize = New Size(1000, 720)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.KeyPreview = True
        mdocPrint.DocumentName = gstrPGMID
    End Sub

    Private Sub mFrmRptPrint_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        sub条件作成()
        Select Case gintPrintType
            Case 1
                Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 34}
                For Each strBtn In {"前頁", "次頁", "閉じる"}
                    Dim btn As New Button With {.Text = strBtn, .Width = 90}
                    AddHandler btn.Click, AddressOf sub操作
                    pnl.Controls.Add(btn)
                Next
                ' Docking lays out the last-added control first. The button panel therefore takes
                ' the top strip, and the preview, added before it, fills the rest.
                Me.Controls.Add(mctlPreview)
                Me.Controls.Add(pnl)
                ' Sizes are in hundredths of an inch, so 1169 by 827 is A4 landscape, the same
                ' size each page image is drawn at.
                mdocPrint.DefaultPageSettings.PaperSize = New PaperSize("A4", 1169, 827)
                mctlPreview.Document = mdocPrint
            Case 2
                If Trim(gstrPrinterNm) <> "" Then
                    mdocPrint.PrinterSettings.PrinterName = gstrPrinterNm
                ElseIf Trim(gstrIniプリンター) <> "" Then
                    mdocPrint.PrinterSettings.PrinterName = gstrIniプリンター
                End If
                ' StandardPrintController prints without the progress dialog. Print finishes all
                ' pages before the form closes inside its own Load.
                mdocPrint.PrintController = New StandardPrintController
                mdocPrint.Print()
                Me.Close()
            Case 3
                subPDF出力(gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select
    End Sub

    Private Sub sub操作(ByVal sender As Object, ByVal e As EventArgs)
        Select Case sender.Text
            Case "前頁" : mctlPreview.StartPage = Math.Max(0, mctlPreview.StartPage - 1)
            ' With 65 rows fnc頁数 is 3, so StartPage stays within 0 to 2.
            Case "次頁" : mctlPreview.StartPage = Math.Min(fnc頁数() - 1, mctlPreview.StartPage + 1)
            Case Else : Me.Close()
        End Select
    End Sub

    Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape OrElse e.KeyCode = Keys.F1 Then Me.Close()
    End Sub

    Private Sub mdocPrint_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles mdocPrint.BeginPrint
        mintPage = 0
    End Sub

    Private Sub mdocPrint_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles mdocPrint.PrintPage
        '頁は画像にして描く（印刷先の単位の違いを受けない）。縦の用紙では回転して A4 横に
        If e.PageBounds.Width < e.PageBounds.Height Then
            ' Moving the origin to the top-right corner before the 90 degree turn keeps the
            ' rotated landscape image on portrait paper.
            e.Graphics.TranslateTransform(e.PageBounds.Width, 0)
            e.Graphics.RotateTransform(90)
        End If
        Using bmp As Bitmap = fnc頁画像(mintPage)
            e.Graphics.DrawImage(bmp, 0, 0, 1169, 827)
        End Using
        mintPage += 1
        e.HasMorePages = mintPage < fnc頁数()
    End Sub

    '明細行と合計行が入る頁数
    Private Function fnc頁数() As Integer
        ' Integer division plus one always leaves a slot for the total line. 59 rows give 2 pages,
        ' and 60 rows give 3 with the total alone on the last. No rows give one page with only the
        ' total.
        Return gdtbMain.Rows.Count \ mint行数 + 1
    End Function

    Private Sub sub条件作成()
        With gFrmプリント範囲
            ' CLng and CInt throw on empty or non-numeric text, which stops the load. Customer
            ' codes are zero-padded to 13 digits.
            mstr条件(0) = "得意先範囲 : (" & Format(CLng(.txt得意先From.Text), "0000000000000") & ") ～ (" &
                Format(CLng(.txt得意先To.Text), "0000000000000") & ")"
            If gblnMonthly Then
                mstr条件(1) = gudtチェックボックス項目Data(2).mstrchkNm1
                ' The custom format fills digits from the right, so an eight-digit date integer
                ' splits 4-2-2 around the literal 年, 月 and 日.
                mstr条件(2) = "集計年月 : " & gintDateFrom.ToString("0000年00月00日") & " ～ " & gintDateTo.ToString("0000年00月00日")
            Else
                mstr条件(1) = "得意先締日 : " & Format(CInt(.txtレポートFrom.Text), "00") & "日締め分"
                mstr条件(2) = "集計年月 :  ～ " & gintDateTo.ToString("0000年00月00日")
            End If
        End With
    End Sub

    '****************************************************************************************
    ' 機能      : 1頁描画（単位 1/100 インチ、A4 横）
    '****************************************************************************************
    Private Sub sub頁描画(ByVal g As Graphics, ByVal intPage As Integer)
        Dim fntTitle As New Font("IPAGothic", 14, FontStyle.Bold)
        Dim fnt As New Font("IPAGothic", 7)
        Dim intTotal As Integer = gdtbMain.Rows.Count

        g.DrawString("( " & gHeaderTitle & " )", fntTitle, Brushes.Black, 40, 30)
        sub欄描画(g, fnt, 16, 36, Format(intPage + 1) & " / " & Format(fnc頁数()) & " 頁", True)
        For intI As Integer = 0 To 2
            g.DrawString(mstr条件(intI), fnt, Brushes.Black, 40, 62 + intI * 14)
        Next

        '見出し（ヘッダーA 1-5、入金種別、入金合計、ヘッダーA 6）
        Dim strHead As New List(Of String)
        With gudt帳票ヘッダー項目Data(1)
            strHead.AddRange({.mstrHeaderNm1, .mstrHeaderNm2, .mstrHeaderNm3, .mstrHeaderNm4, .mstrHeaderNm5})
            For intI As Integer = 0 To 9
                strHead.Add(gNyuukin(intI).strName)
            Next
            strHead.Add("入金合計")
            strHead.Add(.mstrHeaderNm6)
        End With
        Dim intY As Integer = 120
        For intC As Integer = 0 To 16
            ' There are 17 headings: five from header set 1, ten payment names, the computed
            ' total, then header 6. Columns 0 and 1 are left-aligned and the rest right-aligned.
            sub欄描画(g, fnt, intC, intY, strHead(intC), intC > 1)
        Next
        g.DrawLine(Pens.Black, 40, intY + 16, 1129, intY + 16)

        '明細（最終頁のあとに合計行）
        For intR As Integer = intPage * mint行数 To Math.Min(intTotal, (intPage + 1) * mint行数 - 1)
            intY += 16
            Dim decRow(16) As Decimal
            If intR = intTotal Then
                ' The total sums every row of gdtbMain, not just the rows on this page.
                For Each row As DataRow In gdtbMain.Rows
                    Dim decOne() As Decimal = fnc行金額(row)
                    For intC As Integer = 2 To 16
                        decRow(intC) += decOne(intC)
                    Next
                Next
                sub欄描画(g, fnt, 1, intY, "※※　合計　※※", False)
                g.DrawLine(Pens.Black, 40, intY + 16, 1129, intY + 16)
            Else
                Dim row As DataRow = gdtbMain.Rows(intR)
                decRow = fnc行金額(row)
                sub欄描画(g, fnt, 0, intY, Format(row("KYAKUCD"), "0"), True)
                sub欄描画(g, fnt, 1, intY, CStr(row("KYAKUNM")), False)
            End If
            For intC As Integer = 2 To 16
                sub欄描画(g, fnt, intC, intY, Format(decRow(intC), "#,##0"), True)
            Next
        Next
    End Sub

    '列 0 得意先 1 得意先名 2 繰越 3 売上 4 消費税 5-14 入金 15 入金合計 16 残高
    Private Shared Function fnc行金額(ByVal row As DataRow) As Decimal()
        ' This returns the 17 column values for one row, with 0 and 1 left at zero. A NULL amount
        ' makes the Decimal conversion throw.
        Dim decRow(16) As Decimal
        decRow(2) = row("ZENZAN") : decRow(3) = row("URI") : decRow(4) = row("TAX")
        For intI As Integer = 1 To 10
            decRow(4 + intI) = row("NYU_" & Format(intI, "00"))
            ' The payment total is summed here from NYU_01 to NYU_10, not read from the data.
            decRow(15) += decRow(4 + intI)
        Next
        decRow(16) = row("ZAN")
        Return decRow
    End Function

    Private Shared Sub sub欄描画(ByVal g As Graphics, ByVal fnt As Font, ByVal intC As Integer, ByVal intY As Integer, ByVal strText As String, ByVal blnRight As Boolean)
        ' Columns from 2 on are 56 wide on a 58 step from 260, so column 16 spans 1072 to 1128,
        ' just inside the rule drawn to 1129.
        Dim sngX As Single = If(intC = 0, 40, If(intC = 1, 110, 260 + (intC - 2) * 58))
        Dim sngW As Single = If(intC = 0, 68, If(intC = 1, 148, 56))
        '印刷先によっては矩形指定の描画が出ないため、幅を測って位置で描く
        If blnRight Then sngX += sngW - g.MeasureString(strText, fnt).Width
        g.DrawString(strText, fnt, Brushes.Black, sngX, intY)
    End Sub

    '1頁を 150dpi の画像に描く
    Private Function fnc頁画像(ByVal intPage As Integer) As Bitmap
        ' 1754 by 1240 pixels at 150 dpi is A4 landscape. The 1.5 scale maps the 1169-wide
        ' hundredth-inch layout onto 1754 pixels.
        Dim bmp As New Bitmap(1754, 1240)
        bmp.SetResolution(150, 150)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            g.PageUnit = GraphicsUnit.Pixel
            g.ScaleTransform(1.5F, 1.5F)
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            sub頁描画(g, intPage)
        End Using
        Return bmp
    End Function

    '****************************************************************************************
    ' 機能      : ＰＤＦ出力（各頁を画像にして PDFsharp で書く）
    '****************************************************************************************
    Private Sub subPDF出力(ByVal strFile As String)
        Using doc As New PdfDocument
            ' Each page bitmap is saved as PNG in memory and drawn over a full 297 by 210 mm page.
            ' Position is reset so XImage reads the stream from its start.
            For intPage As Integer = 0 To fnc頁数() - 1
                Using bmp As Bitmap = fnc頁画像(intPage)
                    Dim page As PdfPage = doc.AddPage()
                    page.Width = XUnit.FromMillimeter(297)
                    page.Height = XUnit.FromMillimeter(210)
                    Using ms As New MemoryStream
                        bmp.Save(ms, Imaging.ImageFormat.Png)
                        ms.Position = 0
                        Using img As XImage = XImage.FromStream(ms), gfx As XGraphics = XGraphics.FromPdfPage(page)
                            gfx.DrawImage(img, 0, 0, page.Width.Point, page.Height.Point)
                        End Using
                    End Using
                End Using
            Next
            doc.Save(strFile)
        End Using
    End Sub

End Class
