Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Text
Imports AccountsReceivable.Tests.AppFixture
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

''' <summary>
''' Collection("App") ties these tests to AppCollection, so they share one AppFixture, and with it
''' one loaded form, one print-range dialog and one set of globals. xUnit does not run tests of the
''' same collection in parallel, so these shared objects are never touched by two tests at once.
''' </summary>
<Collection("App")>
Public Class ReceivablesReportTests
    Private ReadOnly App As AppFixture
    Private Shared ReadOnly Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this constructor runs before every test. It
    ''' puts the globals, the company 9 rows and the dialog boxes back to one known state, whatever
    ''' the previous test changed.
    ''' </summary>
    Public Sub New(ByVal fixture As AppFixture)
        App = fixture
        ' Company 9 holds only the rows inserted below. Store mode 2 is the mode where
        ' StoreModeArrangesTheStoreBoxes expects the store box to be enabled and not filled with
        ' the own store.
        gintIni会社 = 9
        gintIni処理店舗 = 99999
        gintSyoriTenpo = 2
        ' This gives ten receipt-kind entries, 0 to 9, matching NYU_01 to NYU_10, and clears any
        ' names an earlier test gave them.
        ReDim gNyuukin(9)
        ' The seed shows how the run maps receipt slips (DKUBN 9): NKUBN k lands in NYU_(k+1), so
        ' NKUBN 1 goes to NYU_02 and NKUBN 9 to NYU_10. 91002 has 91001 in UOYACD and is folded
        ' into it. Fnc対象顧客取得 leaves out 91004 (DELDATE set), 91005 (KAKFLG 1) and 91006 (SIME1 99)
        ' on closing day 20. The URZAN rows give the 2026/10/20 and 2026/11/20 closing balances.
        Exec("DELETE FROM KMF WHERE KAISYA = 9", "DELETE FROM URTZ WHERE KAISYA = 9", "DELETE FROM URZAN WHERE KAISYA = 9",
             "DELETE FROM SNAME WHERE KAISYA = 9",
             "INSERT INTO KMF (KAISYA, CD, CCD, NM, UOYACD, SIME1, KAKFLG, DELDATE) VALUES " &
             "(9, 91001, 91001, '親商店', 0, 20, 0, 0), (9, 91002, 91002, '親商店　支店', 91001, 20, 0, 0), " &
             "(9, 91003, 91003, '動きなし', 0, 20, 0, 0), (9, 91004, 91004, '削除', 0, 20, 0, 20260101), " &
             "(9, 91005, 91005, '売掛対象外', 0, 20, 1, 0), (9, 91006, 91006, '月末締め', 0, 99, 0, 0)",
             "INSERT INTO URTZ (KAISYA, TENPO, DENNO, GDATE, GKAYKU, GKUBN, DKUBN, NKUBN, KINGAKU, TAX) VALUES " &
             "(9, 1, 1, 20261020, 91001, 2, 0, 0, 1000, 100), (9, 1, 2, 20261028, 91001, 2, 0, 0, 600, 60), " &
             "(9, 1, 3, 20261030, 91001, 2, 9, 1, 200, 0), (9, 1, 4, 20261105, 91001, 2, 0, 0, 10000, 1000), " &
             "(9, 2, 5, 20261110, 91001, 2, 1, 0, -2000, -200), (9, 1, 6, 20261112, 91001, 1, 3, 0, 3000, 300), " &
             "(9, 1, 7, 20261115, 91001, 2, 9, 0, 5000, 0), (9, 1, 8, 20261118, 91001, 2, 9, 9, 100, 0), " &
             "(9, 3, 9, 20261101, 91002, 2, 9, 3, 1500, 0), (9, 3, 10, 20261120, 91002, 2, 0, 0, 4000, 400), " &
             "(9, 1, 11, 20261125, 91001, 2, 0, 0, 7777, 777)",
             "INSERT INTO URZAN (KAISYA, GKAYKU, SIMEDATE, ZAN, TAX) VALUES (9, 91001, 20261020, 1000, 0), " &
             "(9, 91002, 20261020, 500, 0), (9, 91003, 20261020, 0, 0), (9, 91001, 20261120, 8460, 1160), " &
             "(9, 91002, 20261120, 3400, 400), (9, 91003, 20261120, 0, 0)")
        ' The ranges cover every store and customer for the 2026/11/20 closing. Unchecking chk2_1
        ' selects the closing-day run. mblnERR_On is cleared because a refused range in an earlier
        ' test leaves it set and blocks the next run.
        With gFrmプリント範囲
            .txt店舗From.Text = "0" : .txt店舗To.Text = "99999"
            .txt得意先From.Text = "0" : .txt得意先To.Text = "9999999999999"
            .txt年月From.Text = "2026/11" : .txtレポートFrom.Text = "20" : .txt日付From.Text = "2026/11/20"
            .chk2_1.Checked = False
            .mblnERR_On = False
        End With
    End Sub

    ''' <summary>
    ''' Under Option Strict Off, the Object that Invoke returns converts to Boolean without a cast.
    ''' </summary>
    Private Function Query() As Boolean
        Return CallPrivate(App.Form, "Fnc問合せ実行処理")
    End Function

    ''' <summary>
    ''' Fills gdtbMain directly, so the output tests do not depend on a query. Clear keeps the
    ''' columns but drops earlier rows.
    ''' </summary>
    Private Sub AddMainRows(ByVal intCount As Integer)
        gdtbMain.Clear()
        For intI As Integer = 1 To intCount
            Dim row As DataRow = gdtbMain.NewRow()
            row("KYAKUCD") = intI : row("KYAKUNM") = "得意先" & intI
            ' Each row balances: 1000 + 2000 + 200 − 300 − 50 = 2850.
            row("ZENZAN") = 1000 : row("URI") = 2000 : row("TAX") = 200 : row("NYU_01") = 300 : row("NYU_10") = 50 : row("ZAN") = 2850
            gdtbMain.Rows.Add(row)
        Next
    End Sub

    ''' <summary>
    ''' The fixture deleted the definition XML before Load, so Load wrote the default. A second form
    ''' reading that file must then see the same definition.
    ''' </summary>
    <Fact>
    Public Sub FirstStartWritesTheDefaultDefinitionAndTheNextStartReadsItBack()
        Assert.StartsWith("対象締日", gudt項目Data(14).mstrName)
        Assert.StartsWith("売掛管理表", gudt項目Data(0).mstrMemo1)
        Dim frmNext As New ReceivablesReportForm
        CallPrivate(frmNext, "subXml_画面定義_Read")
        Assert.Equal(App.Form.mXml画面定義, frmNext.mXml画面定義)
    End Sub

    <Fact>
    Public Sub ClosingRemembersStaffAndLastCsvFolder()
        ' The settings file is saved byte for byte and written back in Finally. App.Start then
        ' reloads, so later tests see the original settings and a fresh form.
        Dim strIni As String = Path.Combine(App.Dir, "INI", "初期設定.xml")
        Dim bytIni() As Byte = File.ReadAllBytes(strIni)
        Try
            glngIni担当者 = 321
            gstrIniCSV_WRITE_PATHLast = "/tmp/売掛"
            CallPrivate(App.Form, "mFrmH0932QF_FormClosed", Nothing, Nothing)
            Dim objNext As New cls共通 With {.mstrPATH = App.Dir}
            Assert.True(objNext.pfc共通開始(Nothing))
            ' The staff number is stored zero-padded to five digits: 321 becomes "00321".
            Assert.Equal("00321", objNext.Xml初期設定.Xml担当者)
            Assert.Equal("/tmp/売掛", objNext.Xml初期設定.XmlCSV_WRITE_PATHLast)
        Finally
            File.WriteAllBytes(strIni, bytIni)
            App.Start()
        End Try
    End Sub

    ''' <summary>
    ''' The four expected lines are the title, the headings and one line per customer, with no
    ''' totals line.
    ''' </summary>
    <Fact>
    Public Sub CsvHasTitleHeadingsAndOneLinePerCustomerInShiftJis()
        Dim strFile As String = Path.GetTempFileName()
        gobjCommDB.mstrCSV_Write_File_Name = strFile
        gNyuukin(0).strName = "現金" : gNyuukin(9).strName = "手数料"
        AddMainRows(2)
        Assert.True(CallPrivate(App.Form, "fncCSV_Write_Head"))
        Assert.True(CallPrivate(App.Form, "fncCSV_Write_Item"))
        Dim strLines() As String = File.ReadAllLines(strFile, Shift_JIS)
        Assert.Equal("売掛管理表(H0932QF)", strLines(0))
        ' The receipt headings come from gNyuukin. The eight unnamed kinds between 現金 and 手数料 give
        ' eight empty headings.
        Assert.Equal("得意先,得意先名,繰越残高,総売上,消費税,現金,,,,,,,,,手数料,残高", strLines(1))
        ' Receipt columns with no value come out as 0, and each data line ends with a trailing
        ' comma.
        Assert.Equal("2,得意先2,1000,2000,200,300,0,0,0,0,0,0,0,0,50,2850,", strLines(3))
        Assert.Equal(4, strLines.Length)
    End Sub

    <Fact>
    Public Sub ReceiptKindNamesComeFromSnameAndMissingKindsStayEmpty()
        ' SNAME sub codes 30 and 31 fill gNyuukin(0) and gNyuukin(1). No row has sub code 32, so
        ' entry 2 stays unflagged with an empty name.
        Exec("INSERT INTO SNAME (KAISYA, MAIN, SUB, NM, VALUE1) VALUES (9, 2, 30, '現金', 0), (9, 2, 31, '振込', 0)")
        CallPrivate(App.Form, "subNyuukin_Get")
        Assert.True(gNyuukin(1).blnFlag)
        Assert.Equal("振込", gNyuukin(1).strName)
        Assert.False(gNyuukin(2).blnFlag)
        Assert.Equal("", gNyuukin(2).strName)
    End Sub

    <Fact>
    Public Sub ClosingDayCustomersAreTheBranchesOfLiveParentsWithThatDay()
        gdtbTokui.Clear()
        ' Fnc対象顧客取得 takes its customer range and closing day from these globals, not from the
        ' dialog.
        glngKyaku_S = 0 : glngKyaku_E = 9999999999999 : gintSimeDate = 20
        Assert.True(CallPrivate(App.Form, "Fnc対象顧客取得"))
        Dim lstCd = gdtbTokui.Rows.Cast(Of DataRow).Select(Function(r) CLng(r("TOKUI"))).ToList()
        Assert.Equal({91001L, 91002L, 91003L}, lstCd)
        ' Rows.Find by code works because TOKUI is the key of gdtbTokui. OYACD links a branch to
        ' its parent.
        Assert.Equal(91001L, gdtbTokui.Rows.Find(91002L)("OYACD"))
    End Sub

    ''' <summary>
    ''' Slips count only after the 2026/10/20 closing, up to and including 2026/11/20. The carried
    ''' balance is 1000 + 500 = 1500. Sales are 600 + 10000 − 2000 + 3000 + 4000 = 15600, and tax is
    ''' 60 + 1000 − 200 + 300 + 400 = 1560. Receipts are 5000 + 200 + 1500 + 100 = 6800. That gives
    ''' 1500 + 15600 + 1560 − 6800 = 11860, which equals the two 2026/11/20 URZAN balances.
    ''' </summary>
    <Fact>
    Public Sub ClosingDayRunGivesOneLinePerParentEndingAtTheClosingsBalance()
        Assert.True(Query())
        Assert.Equal(1, gdtbMain.Rows.Count)
        Dim row As DataRow = gdtbMain.Rows(0)
        Assert.Equal(91001L, row("KYAKUCD"))
        Assert.Equal("親商店", row("KYAKUNM"))
        Assert.Equal({1500D, 15600D, 1560D, 5000D, 200D, 0D, 1500D, 100D, 11860D},
                     {row("ZENZAN"), row("URI"), row("TAX"), row("NYU_01"), row("NYU_02"), row("NYU_03"), row("NYU_04"), row("NYU_10"), row("ZAN")})
        Assert.Equal(8460D + 3400D, row("ZAN"))
    End Sub

    <Fact>
    Public Sub MonthlyRunFoldsSlipsBeforeTheFirstIntoTheCarriedBalance()
        ' In the monthly run, slips dated after 2026/10/20 but before 2026/11/01 fold into the
        ' carried balance: 1500 + 600 + 60 − 200 = 1960. November then adds sales of 22777 and tax
        ' of 2277 and takes off receipts of 6600, giving 20414. Slip 11 now counts, and receipt
        ' slip 3 is no longer in NYU_02.
        gFrmプリント範囲.chk2_1.Checked = True
        Assert.True(Query())
        Dim row As DataRow = gdtbMain.Rows.Find(91001L)
        Assert.Equal({1960D, 22777D, 2277D, 5000D, 0D, 20414D}, {row("ZENZAN"), row("URI"), row("TAX"), row("NYU_01"), row("NYU_02"), row("ZAN")})
    End Sub

    <Fact>
    Public Sub StoreRangeLimitsTheSlips()
        ' The store range filters slips but not the URZAN balance. The carried balance stays 1500,
        ' while the store 2 and store 3 slips drop out: sales become 600 + 10000 + 3000 = 13600,
        ' and NYU_04 becomes 0.
        gFrmプリント範囲.txt店舗From.Text = "1" : gFrmプリント範囲.txt店舗To.Text = "1"
        Assert.True(Query())
        Dim row As DataRow = gdtbMain.Rows(0)
        Assert.Equal({1500D, 13600D, 0D}, {row("ZENZAN"), row("URI"), row("NYU_04")})
    End Sub

    <Fact>
    Public Sub AClosingNotYetMadeStopsTheRun()
        ' URZAN has no row dated 2026/12/20, so the run stops with a message.
        gFrmプリント範囲.txt日付From.Text = "2026/12/20"
        Dim blnResult As Boolean = True
        Dim lstMsg = MessagesOf(Sub() blnResult = Query())
        Assert.False(blnResult)
        Assert.Equal({"締日データがありませんでした。"}, lstMsg)
    End Sub

    ' A failed delete (KAURKAN) or date update (URZAN) of the work table must not leave its
    ' transaction open on the connection, or every later run fails.
    <Theory>
    <InlineData("KAURKAN")>
    <InlineData("URZAN")>
    Public Sub AFailedWorkTableStepIsRolledBackSoTheNextRunWorks(ByVal strTable As String)
        Dim blnResult As Boolean = True
        Exec("RENAME TABLE " & strTable & " TO " & strTable & "_X")
        Try
            ' MessagesOf closes the error boxes, so the failed run does not wait on a dialog.
            ' Finally renames the table back even if Query throws.
            MessagesOf(Sub() blnResult = Query())
        Finally
            Exec("RENAME TABLE " & strTable & "_X TO " & strTable)
        End Try
        Assert.False(blnResult)
        Assert.True(Query())
    End Sub

    <Fact>
    Public Sub ConfirmingTheClosingDaySetsTheClosingDateAndRefusesDaysAbove28()
        With gFrmプリント範囲
            .txt年月From.Text = "2026/11"
            .txtレポートFrom.Text = "20"
            ' Confirming closing day 20 fills both date boxes with that day of the chosen month.
            Assert.True(.fnc入力確定(.txtレポートFrom))
            Assert.Equal({"2026/11/20", "2026/11/20"}, {.txt日付From.Text, .txt日付To.Text})
            ' 99 gives the last day of the month.
            .txtレポートFrom.Text = "99"
            Assert.True(.fnc入力確定(.txtレポートFrom))
            Assert.Equal("2026/11/30", .txt日付From.Text)
            ' 30 is refused with a single message, and the date boxes keep the previous value.
            .txtレポートFrom.Text = "30"
            Dim lstMsg = MessagesOf(Sub() .fnc入力確定(.txtレポートFrom))
            Assert.Single(lstMsg)
            Assert.Equal("2026/11/30", .txt日付From.Text)
        End With
    End Sub

    <Fact>
    Public Sub UncheckingTheCustomerChoiceResetsAndLocksTheRange()
        With gFrmプリント範囲
            .chk1_1.Checked = True
            Assert.True(.txt得意先From.Enabled)
            .txt得意先From.Text = "100"
            ' Unchecking puts back the full customer range and disables both boxes.
            .chk1_1.Checked = False
            Assert.Equal({"0", "9999999999999"}, {.txt得意先From.Text, .txt得意先To.Text})
            Assert.False(.txt得意先From.Enabled Or .txt得意先To.Enabled)
        End With
    End Sub

    ''' <summary>
    ''' Mode 1 locks the store box on the own store, mode 2 leaves it open with the constructor's
    ''' "0", and mode 3 leaves it open but fills in the own store.
    ''' </summary>
    <Theory>
    <InlineData(1, False, True)>
    <InlineData(2, True, False)>
    <InlineData(3, True, True)>
    Public Sub StoreModeArrangesTheStoreBoxes(ByVal intMode As Integer, ByVal blnEnabled As Boolean, ByVal blnOwnStore As Boolean)
        gintSyoriTenpo = intMode
        App.Form.gFrmプリント範囲_ShownGo()
        Assert.Equal(blnEnabled, gFrmプリント範囲.txt店舗From.Enabled)
        Assert.Equal(blnOwnStore, gFrmプリント範囲.txt店舗From.Text = Format(gintIni店舗, "0"))
    End Sub

    <Fact>
    Public Sub InStoreMode3TheStoreTakenIsCopiedIntoTheHiddenToBox()
        gintSyoriTenpo = 3
        App.Form.gFrmプリント範囲_ShownGo()
        With gFrmプリント範囲
            .txt店舗From.Text = "3"
            ' In mode 3, confirming the store also copies it into txt店舗To, so the range is that
            ' single store.
            Assert.True(.fnc入力確定(.txt店舗From))
            Assert.Equal("3", .txt店舗To.Text)
        End With
    End Sub

    <Fact>
    Public Sub AFunctionKeyFirstConfirmsTheBoxBeingTyped()
        Dim strAtKey As String = ""
        ' The handler records the closing date at the moment the dialog raises Frmプリント範囲_Out.
        Dim hnd As Frmプリント範囲.Frmプリント範囲_OutEventHandler = Sub(e) strAtKey = gFrmプリント範囲.txt日付From.Text
        With gFrmプリント範囲
            .txtレポートFrom.Text = "16"
            .fnc入力確定(.txtレポートFrom)
            .ActiveControl = .txtレポートFrom
            .txtレポートFrom.Text = "20"
            .Fkey(8) = True
            AddHandler .Frmプリント範囲_Out, hnd
            ' 16 was confirmed, but 20 was only typed. The recorded 2026/11/20 shows that F8
            ' confirms the active box before raising the event.
            CallPrivate(gFrmプリント範囲, "ProcessCmdKey", New Message, Keys.F8)
            RemoveHandler .Frmプリント範囲_Out, hnd
            ' The dialog is shared, so the handler is removed and the cancel flag reset to keep
            ' later tests unaffected.
            .mblnChk_Cancel = False
        End With
        Assert.Equal("2026/11/20", strAtKey)
    End Sub

    <Fact>
    Public Sub ARangeWithFromAboveToIsRefusedAndBlocksTheOutputs()
        With gFrmプリント範囲
            .txt得意先From.Text = "5000"
            .txt得意先To.Text = "100"
            ' Confirming a To below its From fails and sets mblnERR_On, which makes Fnc実行条件チェック
            ' refuse to run.
            Assert.False(.fnc入力確定(.txt得意先To))
            Assert.True(.mblnERR_On)
            Assert.False(CallPrivate(App.Form, "Fnc実行条件チェック"))
        End With
    End Sub

    <Fact>
    Public Sub ExcelSheetHoldsTitleHeadingsRowsAndTotals()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "h0932qf_test.xls")
        gobjCommDB.mstrCSV_Write_File_Name = strFile
        gNyuukin(0).strName = "現金"
        AddMainRows(2)
        Assert.True(CallPrivate(App.Form, "FncExcel_syori_Go"))
        Dim sh As ISheet
        Using fs As New FileStream(strFile, FileMode.Open, FileAccess.Read)
            sh = New HSSFWorkbook(fs).GetSheetAt(0)
        End Using
        Assert.Equal("売掛管理表", sh.SheetName)
        Assert.Equal("( 売掛管理表 )", sh.GetRow(0).GetCell(0).StringCellValue)
        ' The If(i = 0, 0, c) reads column 0 for the first heading, so the headings checked sit in
        ' columns 0, 1, 2, 5, 15 and 16 of row 5.
        Assert.Equal({"得意先", "得意先名", "繰越残高", "現金", "入金合計", "残高"},
                     {5, 1, 2, 5, 15, 16}.Select(Function(c, i) sh.GetRow(5).GetCell(If(i = 0, 0, c)).StringCellValue))
        Assert.Equal(2.0, sh.GetRow(7).GetCell(0).NumericCellValue)
        ' Row 7 is customer 2. Its receipt total is 300 + 50 = 350, and row 8's balance total is 2
        ' × 2850 = 5700.
        Assert.Equal(350.0, sh.GetRow(7).GetCell(15).NumericCellValue)
        Assert.Equal(5700.0, sh.GetRow(8).GetCell(16).NumericCellValue)
        Assert.Equal("#,##0", sh.GetRow(7).GetCell(3).CellStyle.GetDataFormatString())
        Assert.Equal(BorderStyle.Medium, sh.GetRow(8).GetCell(5).CellStyle.BorderBottom)
    End Sub

    <Fact>
    Public Sub PdfHasAsManyPagesAsTheRowsNeed()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "h0932qf_test.pdf")
        gobjCommDB.mstrCSV_Write_File_Name = strFile
        ' Print type 3 writes a PDF to mstrCSV_Write_File_Name. Thirty-one rows need two pages, so
        ' one page holds fewer than 31 rows.
        AddMainRows(31)
        gintPrintType = 3
        Call New mFrmRptPrint().ShowDialog()
        Assert.Equal(2, PdfSharp.Pdf.IO.PdfReader.Open(strFile, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import).PageCount)
    End Sub

    <Fact>
    Public Sub PrintingToThePdfQueueProducesANewFile()
        Dim strOut As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Dim intBefore As Integer = If(Directory.Exists(strOut), Directory.GetFiles(strOut).Length, 0)
        AddMainRows(1)
        gstrPrinterNm = "PDF"
        gintPrintType = 2
        Call New mFrmRptPrint().ShowDialog()
        ' Polls up to 100 times at 200 ms, about 20 seconds, because the queue writes its file
        ' after ShowDialog returns.
        For intWait As Integer = 1 To 100
            If Directory.Exists(strOut) AndAlso Directory.GetFiles(strOut).Length > intBefore Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Assert.True(Directory.GetFiles(strOut).Length > intBefore)
    End Sub

    <Fact>
    Public Sub ChosenPrinterIsSavedInTheDefinitionAndReadBack()
        ' Saving to the definition and then reading it back must restore the printer name that was
        ' cleared in between.
        CallPrivate(New FrmH0932QF_設定, "subプリンター保存", "PDF")
        gstrPrinterNm = ""
        CallPrivate(App.Form, "subXml_画面定義_Read")
        Assert.Equal("PDF", gstrPrinterNm)
        ' Saving an empty name puts the definition back for the other tests.
        CallPrivate(New FrmH0932QF_設定, "subプリンター保存", "")
    End Sub
End Class
