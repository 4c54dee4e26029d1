' Runs a receivables ledger report as a Windows Forms program. On load it opens or adopts the
' database connection, hands that connection and the common object to every helper, reads the
' screen-definition XML (writing defaults when it is absent) and builds the two working
' DataTables. When shown, it sets up the print-range dialog and runs it modally; the dialog's
' events call back into this form, and function-key codes 5 to 9 run the query and then open the
' report form with print type 1, 2 or 3, or write CSV or Excel. The query collects target
' customers into gdtbTokui and rebuilds this terminal's carry-forward rows in transactions. It
' then adds opening balances, sales, tax and ten deposit kinds per customer through the detail
' dialog, rolls them up by parent code into gdtbMain, drops all-zero rows and sorts by code.
' Closing the form writes settings back, closes the connection only if this form opened it, and
' releases the shared objects.
Option Strict Off
Option Explicit On
Imports System.IO
Imports GrapeCity.SpreadBuilder
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document


Public Class ReceivablesReportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True only when Load opened the connection itself; FormClosed uses it to decide whether to
    ''' close the connection, so a connection owned elsewhere is left open.
    ''' </summary>
    Private mblnDBOpen As Boolean
    ''' <summary>
    ''' Relative path only: subXml_画面定義_Read prefixes either the system directory or the startup
    ''' path, and the Shown handler passes the same relative value to the dialog.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\H0932QF_売掛管理表.xml"      '画面定義XMLファイル
    ''' <summary>
    ''' Resolved full path set in subXml_画面定義_Read; subXML_NoFile writes the default definitions to
    ''' this same path, so a later run reads them back from disk.
    ''' </summary>
    Private mstrXml画面定義_File As String                      '画面定義XMLファイル
    ''' <summary>
    ''' Shift_JIS is used for both reading and writing the definition XML, so a file saved by
    ''' subXML_NoFile reads back with the same encoding.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS") ' 文字コード指定
    ''' <summary>
    ''' Filled by deserialization or by subXML_NoFile; each field is one comma-separated definition
    ''' string that subXml_to_項目Data splits into the global item, checkbox, radio and header arrays.
    ''' </summary>
    Public mXml画面定義 As New XmlData                      '画面定義XMLバッファ
    ''' <summary>
    ''' One serializer for XmlData, shared by the read in subXml_画面定義_Read and the write in
    ''' subXML_NoFile.
    ''' </summary>
    Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))
    '**********************************************************
    '　　画面定義XMLデータ定義体
    '**********************************************************
    Public Structure XmlData
        ''' <summary>
        ''' Item fields hold a usage label, then name, flag, key, X, Y, index, tab stop, home,
        ''' order, note flag, note text, to-field flag, initial from, initial to, max bytes, copy
        ''' flag and two memos, in the column order spelled out by the header row stored in Xml名称;
        ''' sub各項目定義変換処理 reads them from index 1 onward.
        ''' </summary>
        Dim Xml名称 As String
        Dim Xmlタイトル As String
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String

        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml得意先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String
        Dim Xml仕入先 As String
        Dim Xml担当者 As String
        Dim Xmlクラス As String
        Dim Xml委託 As String
        Dim Xmlレポート As String

        Dim Xmlレジ As String
        ''' <summary>
        ''' Checkbox and radio fields carry a group header in slots 1 to 6 (flag, caption, X, Y,
        ''' width, height) followed by six blocks of flag, X, Y and caption; a block flag of 2 marks
        ''' that option as initially checked.
        ''' </summary>
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xmlラジオ3 As String
        ''' <summary>
        ''' Header fields start with a placeholder in slot 0, followed by up to 30 column captions
        ''' read from indices 1 to 30.
        ''' </summary>
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String
        ''' <summary>
        ''' Printer name; when not blank it fills header slot 11 of the dialog, and it is also
        ''' copied to gstrPrinterNm.
        ''' </summary>
        Dim Xmlプリンター As String
    End Structure
    '**********************************************************
    '　　Class 変数
    '**********************************************************
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0

    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer
    Private mstrCommand As String
    Private mintStepCo As Integer
    Private mintZan_S As Integer
    Private mintKYAKU As Integer
    Private mintHenpin As Integer
    Private mintTax As Integer
    Private mintSonota As Integer
    Private mintHarai As Integer
    Private mintZan_E As Integer

    '****************************************************************************************
    ' 機能      : メインルーチン
    '
    ' 返り      : なし
    '
    ' 機能説明  : 
    '
    ' 備考      : 
    '****************************************************************************************
    <STAThread()> _
    Public Shared Sub Main()

        ' Runs the message loop until this form closes; the Shown handler closes it as soon as the
        ' modal print-range dialog returns.
        Call System.Windows.Forms.Application.Run(New ReceivablesReportForm)
    End Sub
    '****************************************************************************************
    ' 機能      : フォームクローズイベント
    '
    ' 返り      : なし
    '
    ' 機能説明  : 
    '
    ' 備考      : 
    '****************************************************************************************
    Private Sub mFrmH0932QF_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed


        '初期設定XML書込み
        If gintSyoriTenpo = 3 Then
            ' In processing-store mode 3 the store number read at load time is restored from
            ' gintini店舗_Back before the settings file is rewritten.
            gobjCommDB.Xml初期設定.Xml店舗 = Format(gintini店舗_Back, "0")
            gobjCommDB.subXML初期設定_WRITE()
        End If

        ' Operator, operator level and last CSV folder are copied back from the globals; the CSV
        ' folder is the one remembered after a successful CSV export.
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        ' Common shutdown runs while the connection is still open; the close below comes after it.
        gobjCommDB.psb共通終了()
        ' Only a connection opened by this form's Load is closed; one that was already open when
        ' the form loaded is left to its owner.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If

        ' References to the shared helper objects and subordinate forms are dropped after
        ' shutdown; nothing in this form uses them after this point.
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjKMF = Nothing
        gobjSystm = Nothing
        gobjSname = Nothing
        gobjTaxMF = Nothing
        gobjURTZ = Nothing
        gobjURTZ配列 = Nothing
        gFrmMs_Get = Nothing
        gFrm買掛売掛明細 = Nothing
        gFrmプリント範囲 = Nothing
        gobjKMF配列 = Nothing

    End Sub
    '****************************************************************************************
    ' 機能      : フォームロード時処理 日付範囲取得.
    '
    ' 返り      : なし
    '
    ' 機能説明  : 会社名.初期個数.初期品番名等載せる
    '               
    '
    ' 備考      : 
    '****************************************************************************************
    Private Sub mFrmH0932QF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '初期処理 
        gstrVER = "Ver " & Me.ProductVersion
        ' The startup path becomes the base directory for the settings file and, as a fallback,
        ' for the definition file.
        gstrAPL_PATH = Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH

        ' End stops the whole process at once, so a failed common start or database open never
        ' reaches the rest of Load.
        If Not gobjCommDB.pfc共通開始(Nothing) Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        ''''---- データベースに接続 ----''''
        If mcnnMate.State = ConnectionState.Closed Then
            ' Reached when the module-level connection is closed: the common object opens one and
            ' this form records ownership in mblnDBOpen. Otherwise the open connection is given to
            ' the common object and FormClosed will not close it.
            If Not gobjCommDB.pfcDBOpen() Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Every helper object and subordinate form is pointed at the same connection and, further
        ' down, at the same common object, so their queries and transactions run over one session.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjKMF.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjTaxMF.mcnnMate = gobjCommDB.mcnnMate
        gobjURTZ.mcnnMate = gobjCommDB.mcnnMate
        gobjURTZ配列.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm買掛売掛明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate
        gobjKMF配列.mcnnMate = gobjCommDB.mcnnMate


        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjKMF.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB
        gobjTaxMF.mobjcommDB = gobjCommDB
        gobjURTZ.mobjcommDB = gobjCommDB
        gobjURTZ配列.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB
        gobjKMF配列.mobjcommDB = gobjCommDB

        ' Session start date and time are taken from the date the common object reports, not from
        ' the local clock.
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        ' Settings loaded by pfc共通開始 are copied into globals that the rest of the program reads;
        ' the store number is also saved to gintini店舗_Back right after.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック

        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日

        gintini店舗_Back = gintIni店舗
        '処理店舗名を取得を取得する

        gintSyoriTenpo = 0
        ' Processing-store mode starts at 0 and is replaced by VALUE1 of the other-name record
        ' with main 999 and sub 251 when that record exists. Values 0 to 3 decide how
        ' gFrmプリント範囲_ShownGo and Fnc実行条件チェック treat the store range.
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 251
            If .fncその他名_get Then
                gintSyoriTenpo = CType(.mudtSNAME(0).mdecVALUE1, Integer)
            End If

        End With

        ' The command line must be captured before the definition XML is read, because
        ' subXml_to_項目Data ends by splitting mstrCommand into gudtCommandData.
        mstrCommand = Command()

        subXml_画面定義_Read()

        ' Deposit-kind names are loaded here because they later label the ten deposit columns of
        ' the sheet and the CSV.
        subNyuukin_Get()

        '************************************************************************
        '    システムより期首・締日取得
        '************************************************************************
        gobjSystm.subシステム_Clear_All()
        ' Fiscal-year start and closing day are read for the configured company into gint期首 and
        ' gint締日, which subDate_get passes to the date helper.
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        ' Both working tables get their columns and primary keys only here; each query run later
        ' only clears their rows.
        subMainDataTable_Set()
        subTokuiDataTable_Set()

    End Sub

    ''' <summary>
    ''' Loads up to ten deposit-kind names from other-name records main 2, subs 30 to 39, into
    ''' gNyuukin(0) to gNyuukin(9); for example sub 32 fills slot 2. A missing record leaves a blank
    ''' name and a false flag, so its column still appears, with an empty heading.
    ''' </summary>
    Private Sub subNyuukin_Get()
        Dim i As Integer
        For i = 0 To 9


            With gobjSname
                .mudtSNAME(0).mintKAISYA = gintIni会社
                .mudtSNAME(0).mintMAIN = 2
                .mudtSNAME(0).mlngSUB = i + 30
                If .fncその他名_get Then
                    gNyuukin(i).blnFlag = True
                    gNyuukin(i).strName = .mudtSNAME(0).mstrNM
                Else
                    gNyuukin(i).blnFlag = False
                    gNyuukin(i).strName = ""
                End If
            End With
        Next
    End Sub
    ''' <summary>
    ''' Configures the print-range dialog and runs it modally. Everything the user does afterwards
    ''' reaches this form through the handlers attached here, and when the dialog closes this form
    ''' closes, which ends the program.
    ''' </summary>
    Private Sub FrmH0932QF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim intDD As Integer
        Dim intI As Integer

        ' Today's day number becomes the default closing day; days 29 to 31 become 99, the
        ' month-end code. On the 30th the default is 99, on the 15th it is 15.
        intDD = Format(Now, "dd")
        If intDD > 28 Then intDD = 99
        ' Suppresses the dialog's change handlers while its controls are being prepared; the flag
        ' is cleared just before ShowDialog.
        mblnFrmChg_Cancel = True
        '**************************************************************
        '    プリント範囲 はじめ
        '**************************************************************
        With gFrmプリント範囲

            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            ' The dialog receives the same relative definition path as this form.
            .mstr画面定義_File = Me.mstr画面定義_File

            ' Each ReDim is followed by an assignment that hands the dialog this form's array, so
            ' the dialog works from the definitions parsed in subXml_to_項目Data.
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData

            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data

            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            ' The report title is Memo1 of item 0, the title definition; trimmed, it also names
            ' the CSV, PDF and Excel files.
            gHeaderTitle = RTrim(gudt項目Data(0).mstrMemo1)

            ' Header panel slots 0 to 8 carry title, program id, version, and labelled store,
            ' terminal and operator numbers.
            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrPGMID
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

            ' A blank printer entry leaves header slot 11 at whatever mcntHP_Init set.
            If Len(Trim(mXml画面定義.Xmlプリンター)) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()

            ' 初期ファンクションキー設定

            .CntFP.mcntFP_Init()
            ' Function-key panel: each key gets an enabled flag, label, caption and colours. Keys
            ' 13 and 17 are the shifted F1 and F5 slots, defined here but disabled in the panel.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(1) = True
            'F1 
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black

            'F3
            .CntFP.mcntFPintF_FUNC(3) = True
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red
            'F5
            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示
            'F6
            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字
            'F7
            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ


            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ


            .CntFP.mcntFPintF_FUNC(9) = True
            .CntFP.mcntFPstrL_NAME(9) = "F9"
            .CntFP.mcntFPstrB_NAME(9) = "Ｅｘｃｅｌ"
            .CntFP.mcntFPcolBColor(9) = Color.WhiteSmoke
            .CntFP.mcntFPcolFColor(9) = Color.Black

            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray
            .CntFP.mcntFPcolFColor(13) = Color.Black


            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black

            'HPはじめ

            For intI = 1 To 24
                ' Copies the panel's enabled flags for keys 1 to 24 into the dialog's key table
                ' before the panel is drawn.
                .Fkey(intI) = .CntFP.mcntFPintF_FUNC(intI)
            Next intI
            .CntFP.cntsubFP_Disp(1)


            .mblnChk_Cancel = False

            'HPロジック
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' The key table is then forced on for F1, F3, F5 to F9 and the two shifted keys;
            ' subFkey_Function applies it, and the key codes arrive in gFrmプリント範囲_Out.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(9) = True

            .Fkey(13) = True
            .Fkey(17) = True
            .subFkey_Function()

            ' Item 14 is the closing-day field; its initial value is the day computed at the top
            ' of this method.
            gudt項目Data(14).mlngInitFrom = intDD

            ' The customer range stays locked until checkbox option chk1_1 is ticked;
            ' gFrmプリント範囲_Chk1Chg unlocks it.
            .txt得意先From.Enabled = False
            .txt得意先To.Enabled = False

            ' Change handlers become live only now, so events raised while the dialog is shown are
            ' processed.
            mblnFrmChg_Cancel = False
            .ShowDialog()

            ' Returning from the modal dialog closes this form, which runs FormClosed and ends the
            ' message loop.
            Me.Close()

        End With

    End Sub
    ''' <summary>
    ''' Maps the first command-line argument onto radio group 2 when that group's flag is 1. Values
    ''' 1 to 6 tick the matching option; Nothing, an empty string, a non-numeric value, 0 or
    ''' anything above 6 tick option 6. For example an argument of 3 sets mblnchkNm3_Chk.
    ''' </summary>
    Private Sub subCommand_処理()
        Dim intI As Integer
        With gFrmプリント範囲
            intI = 2
            With .gudtラジオボックス項目Data(intI)
                If .mintFlag = 1 Then
                    ' In Visual Basic a string compared with Nothing is also equal when it is
                    ' empty, so an empty argument takes this branch.
                    If gudtCommandData(1).mstrConnand = Nothing Then
                        .mblnchkNm6_Chk = True
                    ElseIf Not IsNumeric(gudtCommandData(1).mstrConnand) Then
                        .mblnchkNm6_Chk = True
                    ElseIf CInt(gudtCommandData(1).mstrConnand) = 0 Then
                        .mblnchkNm6_Chk = True
                    Else
                        Select Case CInt(gudtCommandData(1).mstrConnand)
                            Case 1
                                .mblnchkNm1_Chk = True
                            Case 2
                                .mblnchkNm2_Chk = True
                            Case 3
                                .mblnchkNm3_Chk = True
                            Case 4
                                .mblnchkNm4_Chk = True
                            Case 5
                                .mblnchkNm5_Chk = True
                            Case 6
                                .mblnchkNm6_Chk = True
                            Case Else
                                .mblnchkNm6_Chk = True
                        End Select
                    End If
                End If
            End With
        End With
    End Sub
    ''' <summary>
    ''' Looks up a store name through the dialog, with item 1's flag set to 1 for the duration of
    ''' the call, then sets that flag to the value held in the module-level gudt項目Data(1).
    ''' </summary>
    Public Function FncTenpo_Nm_Get(ByVal intCd As Integer) As String

        FncTenpo_Nm_Get = ""

        With gFrmプリント範囲
            .gudt項目Data(1).mintFlag = 1
            FncTenpo_Nm_Get = .fncTenpo_Nm_Get(intCd)

            .gudt項目Data(1).mintFlag = gudt項目Data(1).mintFlag
        End With

    End Function
    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()


    End Sub
    ''' <summary>
    ''' Rebuilds this terminal's carry-forward rows. Old rows are deleted in one committed
    ''' transaction and new ones inserted in a second. The insert is skipped when the delete fails,
    ''' and the result is false if either step fails.
    ''' </summary>
    Private Function FncKAURKAN_SET() As Boolean

        FncKAURKAN_SET = True

        If FncKUURkanri_Delete() Then
            If Not FncKAURKAN_Set_前残() Then '繰越Table Insert
                FncKAURKAN_SET = False
            End If
        Else
            FncKAURKAN_SET = False
        End If
    End Function
    ''' <summary>
    ''' Deletes rows for the configured store and terminal in a transaction of its own, committing
    ''' on success and rolling back otherwise.
    ''' </summary>
    Private Function FncKUURkanri_Delete() As Boolean

        FncKUURkanri_Delete = True

        With gFrm買掛売掛明細
            .mtrnOracle = mcnnMate.BeginTransaction   'トランザクション設定
            .gintIni会社 = gintIni会社
            If .FncKAURkan_Delete(gintIni店舗, gintIni端末) Then

                gFrm買掛売掛明細.mtrnOracle.Commit()
            Else
                gFrm買掛売掛明細.mtrnOracle.Rollback()
                FncKUURkanri_Delete = False
            End If

        End With

    End Function
    ''' <summary>
    ''' Inserts one carry-forward row per customer in gdtbTokui, so the customer fetch must already
    ''' have run. Each row gets company, store, terminal, customer code and the gintDateFrom to
    ''' gintDateTo period.
    ''' </summary>
    Private Function FncKAURKAN_Set_前残() As Boolean

        Dim ROW As DataRow
        Dim i As Integer


        FncKAURKAN_Set_前残 = True

        With gFrm買掛売掛明細
            ' The connection is closed and reopened before this transaction begins.
            gobjCommDB.mcnnMate.Close()
            gobjCommDB.pfcDBOpen()

            .mtrnOracle = mcnnMate.BeginTransaction   'トランザクション設定
            .gintIni会社 = gintIni会社
            .gintURSyoriTenpo = gintSyoriTenpo

            ' The arrays are cleared and sized to the customer count; with no customers the loop
            ' below does nothing.
            .gintMax = gdtbTokui.Rows.Count
            .SubKAURKAN_配列_Clear()
            .SubKAURKAN_配列_Redim(.gintMax)

            For i = 0 To gdtbTokui.Rows.Count - 1
                ROW = gdtbTokui.Rows(i)
                .mintKAISYA(i) = gintIni会社
                .mintTENPO(i) = gintIni店舗
                .mintTNMTNO(i) = gintIni端末
                .mlngCD(i) = ROW("TOKUI")
                .mintSDATE(i) = gintDateFrom
                .mintEDATE(i) = gintDateTo

            Next

            FncKAURKAN_Set_前残 = .FncKAURKAN_配列_Insert

            ' After a successful insert, the stored date is updated to the month start for a
            ' monthly run and to the end date otherwise. A failure in either the insert or the
            ' update rolls back both.
            If FncKAURKAN_Set_前残 Then
                If gblnMonthly = True Then
                    FncKAURKAN_Set_前残 = .UpdateKaurkanDate(gintIni店舗, gintIni端末, gintDateFrom)
                Else
                    FncKAURKAN_Set_前残 = .UpdateKaurkanDate(gintIni店舗, gintIni端末, gintDateTo)
                End If

            End If

            If FncKAURKAN_Set_前残 Then
                .mtrnOracle.Commit()
            Else
                .mtrnOracle.Rollback()
            End If

        End With

    End Function


    '****************************************************************************************
    ' 機能      : ディフォルト画面の状態を設定
    '
    ' 返り      : なし
    '
    ' 機能説明  : 
    '
    ' 備考      : 
    '****************************************************************************************
    Private Sub subXml_画面定義_Read()

        '初期設定ファイルフルパス
        With gobjCommDB
            ' System type 1 looks under the system directory first and falls back to the startup
            ' path when the file is not there; any other type uses the startup path only.
            If .gintSYS_TYPE = 1 Then
                mstrXml画面定義_File = .mstrSYSTEM_DIR & mstr画面定義_File

                If File.Exists(mstrXml画面定義_File) = False Then
                    mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
                End If
            Else
                mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
            End If
        End With
        '初期設定ファイルチェック
        If File.Exists(mstrXml画面定義_File) Then

            ' The serializer reads the whole structure at once. On any exception, message 90 is
            ' shown when it can be fetched, the reader is closed and the form closes, so no
            ' definitions are converted.
            Dim sr As New StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                Me.mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)
                sr.Close()

                Call subXml_to_項目Data()      '項目定義

            Catch
                With gobjCommDB
                    If .FncGET_MSG(90, 90) Then
                        MsgBox(.mstrMsg_1)
                    End If

                End With
                sr.Close()
                Me.Close()
            End Try
        Else
            ' With no file present, the built-in defaults are saved to the resolved path and then
            ' converted exactly as a file read from disk would be.
            Call subXML_NoFile()
            Call subXml_to_項目Data()      '項目定義

        End If
    End Sub
    ''' <summary>
    ''' Fills every definition field with its built-in default and serializes the structure to the
    ''' resolved definition path in Shift_JIS, so later runs read it from disk.
    ''' </summary>
    Private Sub subXML_NoFile()

        ' Xml名称 is a header row naming each column; it is saved but never converted.
        mXml画面定義.Xml名称 = "Dummy,Name              ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        mXml画面定義.Xmlタイトル = "Use   ,             ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,売掛管理表     　                               ,                  ,"
        ' Example: for the store entry, index 1 is the caption, index 2 "0001" becomes flag 1, and
        ' indices 13 to 15 give an initial range of 0 to 99999 with a 5-byte limit.
        mXml画面定義.Xml店舗 = "Use   　　,店舗コード*: ,0001,001,0220,0124,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Use       ,基準年月*:   ,0001,002,0220,0176,0002,0001,0900,00000,0002,年月                  ,000000000,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Use       ,締め日付*:   ,0001,003,0220,0236,0004,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000099999999,0000000008,00000001,日付を設定してください。                                   ,                  ,"

        mXml画面定義.Xml大分類 = "Notuse  ,大分類*:     ,0000,004,0220,0232,0000,0001,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Notuse    ,分類*:       ,0000,005,0220,0232,0000,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"

        mXml画面定義.Xml部門 = "Notuse    ,部門*:       ,0000,006,0220,0282,0000,0001,0005,00001,0000,部門                  ,000000000,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml得意先 = "NotUse  ,得意先*:     ,0000,007,0220,0365,0000,0001,0008,00001,0000,得意先                ,000000001,0000000000000,0000000999999,0000000006,00000001,得意先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Notuse,メーカー*:   ,0000,008,0220,0382,0000,0001,0009,00001,0000,メーカー              ,000000000,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Notuse    ,商品*:       ,0000,009,0220,0332,0000,0001,0101,00001,0000,商品　　              ,000000000,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        ' Xml得意先 is assigned twice; this second value, with flag 1 and a range up to 9999999999999
        ' over 13 bytes, is the one saved.
        mXml画面定義.Xml得意先 = "Use     ,得意先*:     ,0001,010,0220,0365,0005,0001,0022,00001,0000,得意先　              ,000000001,0000000000000,9999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Notuse  ,担当者*:   　,0000,011,0220,0234,0000,0001,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Notuse  ,クラス*:   　,0000,012,0220,0432,0000,0001,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Notuse    ,委託   :     ,0000,013,0220,0554,0000,0001,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"
        ' The report entry becomes item 14, the closing-day field; its memo says 1 to 28 is a
        ' closing day and 99 is month end, matching the check in gFrmプリント範囲_TxtChg.
        mXml画面定義.Xmlレポート = "Use　 ,対象締日 :   ,0001,015,0220,0201,0003,0001,0999,00001,0000,00-基準日付 ??-締日基準 ,000000000,0000000000000,0000000009999,0000000002,00000001,締日を設定してください。　１～２８＝締日　９９＝月末,                  ,"

        mXml画面定義.Xmlレジ = "NotUse    ,レジ番号 :   ,0000,015,0220,0480,0000,0001,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"

        ' Checkbox 1 has block 1 flag 1, so its first option starts unticked. The first caption of
        ' checkbox 2 is the text written into the monthly heading row of the sheet.
        mXml画面定義.Xmlチェック1 = "Use     ,1,得意先指定　  ,220,300,590,062,1,152,024,指定する  ,0,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"
        mXml画面定義.Xmlチェック2 = "NotUse  ,0,明細プリント  ,220,430,590,062,1,152,024,明細行プリントする,0,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"

        mXml画面定義.Xmlラジオ1 = "　使用禁止,0,対象項目  　  ,020,114,190,180,1,040,040,部門別    ,1,040,080,商品別    ,1,040,120,メーカー別,0,040,150,クラス別  ,0,588,024,NotUse    ,0,588,024,NotUse  ,,,"
        mXml画面定義.Xmlラジオ2 = "　使用禁止,0,対象カレンダー,020,114,190,220,1,040,040,部　門    ,1,040,080,商　品    ,1,040,120,メーカー  ,0,040,160,４半期    ,0,040,200,年　次    ,1,040,240,期間指定,,,"
        mXml画面定義.Xmlラジオ3 = "　使用禁止,0,月範囲は      ,220,480,590,062,1,152,024,カレンダー,1,338,024,締日単位  ,0,040,110,NotUse    ,0,040,150,NotUse    ,0,040,190,NotUse    ,0,060,240,NotUse  ,,,"

        ' Header A supplies the five leading captions and the balance caption used by the sheet
        ' and the CSV. Headers B to D are placeholders here, and the first caption of header D is
        ' the default Excel target folder.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,得意先,得意先名,繰越残高,総売上,消費税,残高,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' An empty printer name leaves the dialog's printer slot unchanged.
        mXml画面定義.Xmlプリンター = ""

        ' The writer is opened without append, so an existing file at the path is overwritten.
        Dim sw As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(sw, mXml画面定義)
        sw.Close()
    End Sub
    ''' <summary>
    ''' Splits each definition string on commas and stores the result in its slot: items 0 to 15,
    ''' checkboxes 1 and 2, radios 1 to 3 and header rows 1 to 4. The command line is handled last.
    ''' </summary>
    Private Sub subXml_to_項目Data()
        Dim strData() As String
        gudt項目Data(0).mintHome = 14
        'タイトル
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)
        '店舗
        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, 1)
        ''年月
        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, 2)
        ''日付
        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, 3)

        ''大分類
        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, 4)
        ''分類
        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, 5)
        ''部門
        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, 6)
        ''得意先
        strData = Split(mXml画面定義.Xml得意先, ",")
        ' Slot 10 receives the customer definition here and again a few lines below.
        Call sub各項目定義変換処理(strData, 10)
        ''メーカー
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, 8)
        ''商品
        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, 9)

        ''得意先
        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, 10)
        ''担当者
        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, 11)
        'クラス
        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, 12)
        '委託
        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, 13)
        '　レポート
        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, 14)
        'レジ番号
        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, 15)

        'チェックボックス１
        strData = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(strData, 1)

        'チェックボックス２
        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, 2)


        'ラジオボックス１
        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, 1)

        'ラジオボックス２
        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, 2)

        'ラジオボックス３
        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, 3)


        '帳票ヘッダー
        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 3)
        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 4)

        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' Command-line arguments are parsed last. An empty command line still yields one empty
        ' argument, which lands in gudtCommandData(1).
        strData = Split(mstrCommand, ",")
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)


    End Sub

    ''' <summary>
    ''' Copies up to five comma-separated arguments: argument index 0 goes to gudtCommandData(1),
    ''' index 2 to gudtCommandData(3), and so on. Arguments beyond the fifth are ignored.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)

        Dim intI As Integer

        For intI = 0 To strData.GetUpperBound(0)

            Select Case intI
                Case 0 '年月日
                    gudtCommandData(1).mstrConnand = strData(0)
                Case 1 '表示形態
                    gudtCommandData(2).mstrConnand = strData(1)
                Case 2 '得意先範囲
                    gudtCommandData(3).mstrConnand = strData(2)
                Case 3 '買掛区分NO
                    gudtCommandData(4).mstrConnand = strData(3)
                Case 4 'レポートNo
                    gudtCommandData(5).mstrConnand = strData(4)

            End Select
        Next

    End Sub

    ''' <summary>
    ''' Copies captions 1 to 30 into one header slot; the split array must have at least 31
    ''' elements, which the default strings provide.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt帳票ヘッダー項目Data(intI)

            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)

        End With

    End Sub
    ''' <summary>
    ''' Loads one checkbox group. With Option Strict Off the numeric fields convert implicitly from
    ''' their text. A block flag of 2 also ticks that box, and several boxes can start ticked.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)

            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)

            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)

            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)

            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)

            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)

            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)

            ' Example: a block flag of "2" in index 7 ticks option 1 in addition to storing the
            ' flag.
            If CInt(strData(7)) = 2 Then .mblnchkNm1_Chk = True
            If CInt(strData(11)) = 2 Then .mblnchkNm2_Chk = True
            If CInt(strData(15)) = 2 Then .mblnchkNm3_Chk = True
            If CInt(strData(19)) = 2 Then .mblnchkNm4_Chk = True
            If CInt(strData(23)) = 2 Then .mblnchkNm5_Chk = True
            If CInt(strData(27)) = 2 Then .mblnchkNm6_Chk = True

        End With

    End Sub
    ''' <summary>
    ''' Same layout as the checkbox loader, but the tests form an ElseIf chain, so only the first
    ''' option with flag 2 is ticked and at most one radio starts selected.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)

            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)

            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)

            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)

            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)

            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)

            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)

            If CInt(strData(7)) = 2 Then
                .mblnchkNm1_Chk = True
            ElseIf CInt(strData(11)) = 2 Then
                .mblnchkNm2_Chk = True
            ElseIf CInt(strData(15)) = 2 Then
                .mblnchkNm3_Chk = True
            ElseIf CInt(strData(19)) = 2 Then
                .mblnchkNm4_Chk = True
            ElseIf CInt(strData(23)) = 2 Then
                .mblnchkNm5_Chk = True
            ElseIf CInt(strData(27)) = 2 Then
                .mblnchkNm6_Chk = True
            End If

        End With

    End Sub
    ''' <summary>
    ''' Copies fields 1 to 18 of an item definition into the global item slot. Field 0, the usage
    ''' label, is skipped, and text such as "0001" converts to 1 implicitly.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)

            .mstrName = strData(1)
            .mintFlag = strData(2)
            .mintKey = strData(3)
            .mintPosX = strData(4)
            .mintPosY = strData(5)
            .mintIndex = strData(6)
            .mintTabStop = strData(7)
            .mintHome = strData(8)
            .mintOrder = strData(9)
            .mintNoteFlag = strData(10)
            .mstrNoteContents = strData(11)
            .mintToTxtFlag = strData(12)
            .mlngInitFrom = strData(13)
            .mlngInitTo = strData(14)
            .mintNnsMaxByte = strData(15)
            .mintCopyFlag = strData(16)
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)

        End With

    End Sub
    ''' <summary>
    ''' Adds deposits (type 1) and then sales (type 2) into gdtbTokui. The type 2 pass does not run
    ''' when type 1 fails or is cancelled.
    ''' </summary>
    Private Function Fnc伝票合計取得() As Boolean

        Fnc伝票合計取得 = True

        If Fnc伝票合計取得_Sub(1) Then '売上
            If Not Fnc伝票合計取得_Sub(2) Then '仕入
                Fnc伝票合計取得 = False
                Exit Function
            End If
        Else

            Fnc伝票合計取得 = False

        End If

    End Function
    ''' <summary>
    ''' Prepares the shared detail dialog for one pass and shows it modally to fetch rows into
    ''' gudtOutTable_1, then feeds each row to Sub伝票合計取得_Set. Type 1 requests deposit amounts, type
    ''' 2 sales amounts and type 3 closing-date rows. Returns false when the dialog reports cancel.
    ''' </summary>
    Private Function Fnc伝票合計取得_Sub(ByVal intType As Integer) As Boolean

        Dim intMax As Integer
        Dim intI As Integer

        Dim ROW As DataRow

        Fnc伝票合計取得_Sub = True

        ' Type 3 does nothing in a monthly run and counts as success; Fnc問合せ実行処理 checks its row
        ' count only when the run is not monthly.
        If gblnMonthly AndAlso intType = 3 Then Exit Function

        With gFrm買掛売掛明細

            ' Parameters are reset at the start of every pass, so settings from an earlier pass do
            ' not carry into this one.
            .subPara_new()

            .gintDataTableNo = 1

            .gintBaraType = 0

            .gblnFrmDisp = True
            .gblnKAZanGetEDateIN = True
            ' The store filter is rebuilt after the reset, from the dialog's store range.
            sub買掛売掛明細_共通項目作成()
            .gintURSyoriTenpo = gintSyoriTenpo

            'グループ
            Select Case intType
                Case 1, 2
                    '①　前残、当残、　部門、商品、メーカーグループ
                    '③　当月　部門、商品、メーカー、得意先グループ

                    .gPara基本(1).intGroup = 0
                    .gPara基本(4).intGroup = 1
                    .gPara基本(5).intGroup = 2
                    .gblnKaurkanTenpoOff = True
                    .gPara取得(56).blnGetFlag = True

                Case 3
                    '②　仕入先、日付 グループ
                    .gPara基本(4).intGroup = 0
                    .gblnKaurkanTenpoOff = True
                    ' Type 3 starts its date parameter at the end date.
                    .gPara基本(1).lngFrom = gintEndDate
                    .gPara取得(57).blnGetFlag = True
            End Select


            ' gblnDkubn3_Dkubn0_Get is False for the deposit pass and True for the sales pass.
            Select Case intType
                Case 1
                    '①　前残、当残、　部門、商品、メーカーグループ
                    .gblnDkubn3_Dkubn0_Get = False
                    .gPara明細(9).blnGetFlag = True 'K2売上金額
                    .gPara明細(10).blnGetFlag = True 'K2売上粗利額
                    .gPara明細(11).blnGetFlag = True 'K3売上金額
                    .gPara明細(12).blnGetFlag = True 'K3売上粗利額
                    .gPara明細(13).blnGetFlag = True 'N2売上金額
                    .gPara明細(14).blnGetFlag = True '仕入金額
                    .gPara明細(15).blnGetFlag = True '値引金額
                    .gPara明細(18).blnGetFlag = True '消費税金額

                    .gPara明細(19).blnGetFlag = True 'K1返品金額
                    .gPara明細(20).blnGetFlag = True 'K1返品粗利額


                Case 2
                    .gblnDkubn3_Dkubn0_Get = True
                    .gPara明細(1).blnGetFlag = True
                    .gPara明細(2).blnGetFlag = True
                    .gPara明細(3).blnGetFlag = True
                    .gPara明細(4).blnGetFlag = True

                Case 3
                    .gPara明細(3).blnGetFlag = True '返品金額
            End Select
            ' The detail dialog produces its output while shown; its cancel flag and output table
            ' are read after it closes.
            .ShowDialog()

            If .gblnCancel = False Then
                intMax = gFrm買掛売掛明細.gudtOutTable_1.Rows.Count
                For intI = 0 To intMax - 1
                    ROW = .gudtOutTable_1.Rows(intI)
                    Call Sub伝票合計取得_Set(intType, ROW)
                Next

            Else
                Fnc伝票合計取得_Sub = False
                Exit Function
            End If

        End With

    End Function
    Private Sub Sub伝票合計取得_Set(ByVal intType As Integer, ByVal dROW As DataRow)

        Dim FreeKey(0) As Object
        Dim lngFreeKey As Long
        Dim ROW As DataRow

        ' GKAYKU of the detail row is the customer key looked up in gdtbTokui; detail rows for
        ' customers outside the target set are ignored.
        lngFreeKey = dROW("GKAYKU")
        FreeKey(0) = lngFreeKey
        ROW = gdtbTokui.Rows.Find(FreeKey)
        If ROW Is Nothing Then Exit Sub
        Call subMain_Update_伝票合計(intType, ROW, dROW)

    End Sub
    ''' <summary>
    ''' Adds one detail row into a customer's totals. Type 1 puts the ten deposit amounts into
    ''' NYU_01 to NYU_10 in column order; in a monthly run, a row dated before the month has their
    ''' sum subtracted from ZENZAN instead. Type 2 counts only rows with GKUBN 1 or 2.
    ''' </summary>
    Private Sub subMain_Update_伝票合計(ByVal IntType As Integer, ByVal RowT As DataRow, ByVal ROW As DataRow)

        Select Case IntType
            Case 1
                ' Example: in a monthly run, a row dated before gintDateFrom with 300 and 200 in
                ' two deposit columns lowers ZENZAN by 500 and leaves every NYU column unchanged.
                If gblnMonthly AndAlso CInt(ROW("GDATE")) < gintDateFrom Then
                    RowT("ZENZAN") = CDec(RowT("ZENZAN")) - _
                        (CDec(ROW("UR_URTZT_A_KOSU")) + _
                        CDec(ROW("UR_URTZT_A_GYO")) + _
                        CDec(ROW("UR_URTZT_A_BUMON")) + _
                        CDec(ROW("UR_URTZT_A_JAN")) + _
                        CDec(ROW("UR_URTZT_A_GSIIRE")) + _
                        CDec(ROW("UR_URTZT_A_GHENPIN")) + _
                        CDec(ROW("UR_URTZT_A_OUTDKEI")) + _
                        CDec(ROW("UR_URTZT_A_UKINS")) + _
                        CDec(ROW("UR_URTZT_A_SIIRECD")) + _
                        CDec(ROW("UR_URTZT_A_TAX")))
                Else

                    RowT("NYU_01") = CDec(RowT("NYU_01")) + CDec(ROW("UR_URTZT_A_KOSU"))
                    RowT("NYU_02") = CDec(RowT("NYU_02")) + CDec(ROW("UR_URTZT_A_GYO"))
                    RowT("NYU_03") = CDec(RowT("NYU_03")) + CDec(ROW("UR_URTZT_A_BUMON"))
                    RowT("NYU_04") = CDec(RowT("NYU_04")) + CDec(ROW("UR_URTZT_A_JAN"))
                    RowT("NYU_05") = CDec(RowT("NYU_05")) + CDec(ROW("UR_URTZT_A_GSIIRE"))
                    RowT("NYU_06") = CDec(RowT("NYU_06")) + CDec(ROW("UR_URTZT_A_GHENPIN"))
                    RowT("NYU_07") = CDec(RowT("NYU_07")) + CDec(ROW("UR_URTZT_A_OUTDKEI"))
                    RowT("NYU_08") = CDec(RowT("NYU_08")) + CDec(ROW("UR_URTZT_A_UKINS"))
                    RowT("NYU_09") = CDec(RowT("NYU_09")) + CDec(ROW("UR_URTZT_A_SIIRECD"))
                    RowT("NYU_10") = CDec(RowT("NYU_10")) + CDec(ROW("UR_URTZT_A_TAX"))

                End If


            '1:　買掛(仕入)　　返品・仕入・割戻金、物代等直送　売上　　
            '2:　掛売上 掛売上　売上・返品・直送

            Case 2
                If CInt(ROW("GKUBN")) = 1 OrElse CInt(ROW("GKUBN")) = 2 Then

                    ' In a monthly run, sales dated before the month add their three amounts plus
                    ' tax to ZENZAN; sales inside the month add the three amounts to URI and the
                    ' tax to TAX.
                    If gblnMonthly Then
                        If CInt(ROW("GDATE")) < gintDateFrom Then
                            RowT("ZENZAN") = CDec(RowT("ZENZAN")) + _
                            CDec(ROW("UR_URTZT_A_KURI")) + _
                            CDec(ROW("UR_URTZT_A_SIIRE")) + _
                            CDec(ROW("UR_URTZT_A_HENPIN")) + _
                            CDec(ROW("UR_URTZT_A_TAX"))
                        Else
                            RowT("URI") = CDec(RowT("URI")) + _
                                CDec(ROW("UR_URTZT_A_KURI")) + _
                                CDec(ROW("UR_URTZT_A_SIIRE")) + _
                                CDec(ROW("UR_URTZT_A_HENPIN"))
                            RowT("TAX") = CDec(RowT("TAX")) + _
                                CDec(ROW("UR_URTZT_A_TAX"))
                        End If

                    Else
                        ' Outside monthly runs URI grows by the three amounts; TAX receives only
                        ' what the type 3 pass adds.
                        RowT("URI") = CDec(RowT("URI")) + _
                            CDec(ROW("UR_URTZT_A_KURI")) + _
                            CDec(ROW("UR_URTZT_A_SIIRE")) + _
                            CDec(ROW("UR_URTZT_A_HENPIN"))
                    End If

                End If

            ' Type 3 changes nothing in a monthly run; otherwise it adds UR_URTZT_B_HENPIN to TAX.
            Case 3
                '仕入先
                If gblnMonthly Then


                Else

                    RowT("TAX") = CDec(RowT("TAX")) + _
                                CDec(ROW("UR_URTZT_B_HENPIN"))
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Wraps the opening-balance pass and returns false if that pass fails or is cancelled.
    ''' </summary>
    Private Function Fnc前残高取得_Main() As Boolean

        Fnc前残高取得_Main = True

        '-----------------------前残(繰越金額)------------------------
        If Fnc前残高取得() Then
        Else

            Fnc前残高取得_Main = False
            Exit Function
        End If

    End Function
    ''' <summary>
    ''' Queries opening balances through the detail dialog with gblnFrmDisp set to False, grouped as
    ''' in type 3, and adds each row's UR_ZAN_A_KURI to the matching customer's ZENZAN. Returns
    ''' false when the dialog reports cancel.
    ''' </summary>
    Private Function Fnc前残高取得() As Boolean

        Dim intMax As Integer
        Dim intI As Integer

        Dim ROW As DataRow

        Fnc前残高取得 = True

        With gFrm買掛売掛明細

            .subPara_new()
            .gintDataTableNo = 1
            .gintBaraType = 0
            .gblnFrmDisp = False
            sub買掛売掛明細_共通項目作成()
            ' グループ
            .gblnKaurkanTenpoOff = True
            .gintURSyoriTenpo = gintSyoriTenpo
            .gPara基本(4).intGroup = 0
            .gPara取得(55).blnGetFlag = True
            .gPara明細(1).blnGetFlag = True

            .ShowDialog()
            If .gblnCancel = False Then
                intMax = gFrm買掛売掛明細.gudtOutTable_1.Rows.Count
                For intI = 0 To intMax - 1
                    ROW = .gudtOutTable_1.Rows(intI)
                    Call Sub前残データ_Set(ROW)
                Next
            Else
                Fnc前残高取得 = False
                Exit Function
            End If

        End With

    End Function
    Private Sub Sub前残データ_Set(ByVal dROW As DataRow)

        Dim lngFreeKey As Long
        Dim FreeKey(0) As Object
        Dim ROW As DataRow

        lngFreeKey = dROW("GKAYKU")
        FreeKey(0) = lngFreeKey
        ROW = gdtbTokui.Rows.Find(FreeKey)
        If ROW Is Nothing Then Exit Sub
        Call subMain_Update_前残(ROW, dROW)


    End Sub
    ''' <summary>
    ''' ZENZAN accumulates, so several detail rows for one customer add up.
    ''' </summary>
    Private Sub subMain_Update_前残(ByVal rowT As DataRow, ByVal ROW As DataRow)

        rowT("ZENZAN") = CDec(rowT("ZENZAN")) + CDec(ROW("UR_ZAN_A_KURI"))

    End Sub

    ''' <summary>
    ''' Non-monthly customer fetch: reads customers in the glngKyaku_S to glngKyaku_E range for
    ''' closing day gintSimeDate through the customer-master helper and adds each new code to
    ''' gdtbTokui with EDATE set to the end date. No rows shows a message box, puts message 15 in
    ''' the status bar and returns false.
    ''' </summary>
    Private Function Fnc対象顧客取得() As Boolean

        Dim rc As Boolean

        Dim dtbTmp As DataTable = New DataTable
        Dim intRecCnt As Integer

        Dim FreeKey(0) As Object
        Dim Alt_ROW As DataRow
        Dim ROW_T As DataRow

        Fnc対象顧客取得 = True
        With gobjKMF
            .mintKaisya = gintIni会社
            ' The helper fills dtbTmp; when it returns false, this function returns false without
            ' a message of its own.
            rc = .Fnc顧客売掛範囲取得_H0910QF(dtbTmp, glngKyaku_S, glngKyaku_E, gintSimeDate)

            If rc Then

                If dtbTmp.Rows.Count = 0 Then
                    MsgBox("売掛対象得意先はありませんでした。")
                    Fnc対象顧客取得 = False
                    With gobjCommDB
                        If .FncGET_MSG(15, 15) Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                Else

                    For intRecCnt = 0 To dtbTmp.Rows.Count - 1

                        ROW_T = dtbTmp.Rows(intRecCnt)

                        ' Codes already in gdtbTokui are skipped, so a duplicate code keeps the
                        ' first name and parent code.
                        FreeKey(0) = ROW_T("TOKUI")
                        Alt_ROW = gdtbTokui.Rows.Find(FreeKey)

                        If Alt_ROW Is Nothing Then
                            Alt_ROW = gdtbTokui.NewRow

                            Alt_ROW("TOKUI") = ROW_T("TOKUI")
                            Alt_ROW("NM") = Trim(ROW_T("NM"))
                            Alt_ROW("OYACD") = ROW_T("OYACD")

                            Alt_ROW("EDATE") = gintEndDate

                            gdtbTokui.Rows.Add(Alt_ROW)
                        End If

                    Next

                End If

            Else
                Fnc対象顧客取得 = False
            End If
        End With

    End Function

    ''' <summary>
    ''' Asks for the Excel target through the common file routine and writes the workbook when the
    ''' status is 0. Status 1 shows message 21, status 2 a wrong-extension text, and any other
    ''' status message 20.
    ''' </summary>
    Private Sub SubExcel_syori_Main()

        Dim intStatus As Integer

        With gobjCommDB
            ' Full-width and half-width spaces are removed from the title for both the dialog
            ' title and the default name, which is title, "_", program id and ".xls".
            .mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "Execl書出し"
            ' The default folder is the first caption of header D, not the CSV folder setting.
            .mstrCSV_Write_Path = gudt帳票ヘッダー項目Data(4).mstrHeaderNm1
            .mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".xls"
            .mstrCSV_Write_Filter = "EXECLファイル(*.xls)|*.XLS"
            .mstrCSV_Write_Filter_Chk = ".XLS"

            .pfcCSV_Write_Main()

            intStatus = .mintCSV_Write_Status
        End With


        With gFrmプリント範囲
            If intStatus = 0 Then
                If FncExcel_syori_Go() Then
                    .CntFP.mcntFPstrMsg = "ＥＸＣＥＬ作成終了しました。"
                    .CntFP.cntsubFP_Disp(5)
                Else
                    .CntFP.mcntFPstrMsg = "ＥＸＣＥＬ作成できませんでした。"
                    .CntFP.cntsubFP_Disp(5)
                End If

            ElseIf intStatus = 1 Then
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then

                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1

                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            ElseIf intStatus = 2 Then
                .CntFP.mcntFPstrMsg = "拡張子が（．ＸＬＳ）ではありません。"
                .CntFP.cntsubFP_Disp(5)

            Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then

                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1

                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Builds a one-sheet workbook from gdtbMain: formats, then title and headings, then data rows,
    ''' then borders, and saves it. Returns false only when saving or copying over a file in use
    ''' throws.
    ''' </summary>
    Private Function FncExcel_syori_Go() As Boolean

        Dim strFile As String
        Dim strFile_Main As String

        FncExcel_syori_Go = True

        ExcelBook.Clear()
        ExcelBook.Sheets.AddNew()

        ''ブック作成
        With ExcelBook.Sheets(0)

            .Name = "売掛管理表"
            Call subSheet_基本設定()
            Call subSeheet_Title_set()
            Call subSeheet_Data_set()
            Call subSheet_罫線設定()

        End With

        ' System type 0 saves straight to the chosen file; an existing file is wrapped in Try, so
        ' a locked file produces a message instead of an exception.
        If gobjCommDB.gintSYS_TYPE = 0 Then
            '自環境
            If File.Exists(gobjCommDB.mstrCSV_Write_File_Name) Then
                Try
                    ExcelBook.Save(gobjCommDB.mstrCSV_Write_File_Name)
                Catch ex As Exception
                    MsgBox("書出ＥＸＣＥＬファイルは使用中です。")
                    FncExcel_syori_Go = False
                End Try

            Else
                ExcelBook.Save(gobjCommDB.mstrCSV_Write_File_Name)
            End If
        Else

            'レンタル
            strFile = gobjCommDB.mstrCSV_Write_File_Name
            ' Other system types build the file in the WORK folder under the system directory,
            ' copy it to the chosen path with overwrite, and delete the work file afterwards even
            ' when the copy failed.
            strFile_Main = gobjCommDB.mstrSYSTEM_DIR & "\WORK\" & Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".xls"
            If File.Exists(strFile_Main) Then
                File.Delete(strFile_Main)
                ExcelBook.Save(strFile_Main)
            Else
                ExcelBook.Save(strFile_Main)
            End If

            If File.Exists(strFile) Then
                Try
                    File.Copy(strFile_Main, strFile, True)
                Catch ex As Exception
                    MsgBox("書出ＥＸＣＥＬファイルは使用中です。")
                    FncExcel_syori_Go = False
                End Try

            Else
                File.Copy(strFile_Main, strFile)
            End If

            '自環境　Work 削除
            File.Delete(strFile_Main)

        End If

    End Function
    ''' <summary>
    ''' Formats row 0 as the title and rows 1 to count+6 over columns 0 to 17. Column 0 shows whole
    ''' numbers, left-aligned in heading rows 1 to 3 and right-aligned below; column 1 is
    ''' left-aligned text; the rest use "#,##0". With 3 customers, rows 1 to 9 are formatted,
    ''' covering data rows 6 to 8 and the total in row 9.
    ''' </summary>
    Private Sub subSheet_基本設定()

        Dim i As Integer
        Dim j As Integer

        With ExcelBook.Sheets(0)

            .Cell(0, 0).Alignment = Style.HorzAlignments.Left
            .Cell(0, 0).VertAlignment = Style.VertAlignments.Bottom

            .Cell(0, 0).FontSize = 16
            .Cell(0, 0).FontBold = False
            .Cell(0, 0).FontName = "MS UI Gothic"

            For i = 1 To gdtbMain.Rows.Count + 6
                For j = 0 To 17
                    .Cell(i, j).VertAlignment = Style.VertAlignments.Bottom

                    .Cell(i, j).FontSize = 11
                    .Cell(i, j).FontBold = False
                    .Cell(i, j).FontName = "MS UI Gothic"

                    Select Case j
                        Case 0
                            .Cell(i, j).NumberFormat = "0"

                            Select Case i
                                Case 1, 2, 3
                                    .Cell(i, 0).Alignment = Style.HorzAlignments.Left
                                Case Else
                                    .Cell(i, 0).Alignment = Style.HorzAlignments.Right
                            End Select

                        Case 1
                            .Cell(i, j).Alignment = Style.HorzAlignments.Left
                        Case Else
                            .Cell(i, j).NumberFormat = "#,##0"
                            .Cell(i, j).Alignment = Style.HorzAlignments.Right
                    End Select

                Next
            Next
        End With
    End Sub
    ''' <summary>
    ''' Writes the title in row 0, three condition lines in rows 1 to 3, and the column headings in
    ''' row 5.
    ''' </summary>
    Private Sub subSeheet_Title_set()

        Dim strCyoji_04 As String = ""
        Dim strUrkuri As String = ""
        Dim strURYMD_Main_E As String = ""
        Dim i As Integer

        With ExcelBook.Sheets(0)
            .Cell(0, 0).SetValue("( " & gHeaderTitle & " )")
            With gFrmプリント範囲

                ' Range texts pass through CLng and are shown as 13 digits, so "0" becomes
                ' "0000000000000".
                strCyoji_04 = "得意先範囲 : (" & _
                     Format(CLng(.txt得意先From.Text), "0000000000000") & ") ～ (" & _
                     Format(CLng(.txt得意先To.Text), "0000000000000") & ")"
                ' Monthly runs show the checkbox caption and the first-to-last-day range. Other
                ' runs show the closing day from the report field, for example "20日締め分" for 20,
                ' and only the end date.
                If gblnMonthly = True Then
                    strUrkuri = gudtチェックボックス項目Data(2).mstrchkNm1
                    strURYMD_Main_E = "集計年月 : " & gintDateFrom.ToString("0000年00月00日") & " ～ " & gintDateTo.ToString("0000年00月00日")
                Else

                    strUrkuri = "得意先締日 : " & Format(CInt(.txtレポートFrom.Text), "00") & "日締め分"
                    strURYMD_Main_E = "集計年月 :  ～ " & (gintDateTo.ToString("0000年00月00日"))
                End If
            End With
            .Cell(1, 0).SetValue(strCyoji_04)
            .Cell(2, 0).SetValue(strUrkuri)
            .Cell(3, 0).SetValue(strURYMD_Main_E)

            ' Headings: columns 0 to 4 take header captions 1 to 5, columns 5 to 14 the ten
            ' deposit names, column 15 the deposit total, and column 16 caption 6.
            With gudt帳票ヘッダー項目Data(1)
                '項目設定
                ExcelBook.Sheets(0).Cell(5, 0).SetValue(.mstrHeaderNm1)
                ExcelBook.Sheets(0).Cell(5, 1).SetValue(.mstrHeaderNm2)
                ExcelBook.Sheets(0).Cell(5, 2).SetValue(.mstrHeaderNm3)
                ExcelBook.Sheets(0).Cell(5, 3).SetValue(.mstrHeaderNm4)
                ExcelBook.Sheets(0).Cell(5, 4).SetValue(.mstrHeaderNm5)

                For i = 0 To 9
                    ExcelBook.Sheets(0).Cell(5, 5 + i).SetValue(gNyuukin(i).strName)
                Next

                ExcelBook.Sheets(0).Cell(5, 15).SetValue("入金合計")
                ExcelBook.Sheets(0).Cell(5, 16).SetValue(.mstrHeaderNm6)

            End With

        End With

    End Sub
    ''' <summary>
    ''' Writes one row per customer from row 6 on, with the deposit total in column 15 and the
    ''' balance in column 16, and sums every column into decTotal for the total row after the last
    ''' data row.
    ''' </summary>
    Private Sub subSeheet_Data_set()

        Dim i As Integer
        Dim decNyukin As Decimal = 0
        Dim intRecCnt As Integer
        Dim decTotal(15) As Decimal
        Dim ROW As DataRow

        With ExcelBook.Sheets(0)

            For intRecCnt = 0 To gdtbMain.Rows.Count - 1

                ROW = gdtbMain.Rows(intRecCnt)

                '入金合計
                decNyukin = CDec(ROW("NYU_01")) + CDec(ROW("NYU_02")) + CDec(ROW("NYU_03")) + CDec(ROW("NYU_04")) + _
                    CDec(ROW("NYU_05")) + CDec(ROW("NYU_06")) + CDec(ROW("NYU_07")) + CDec(ROW("NYU_08")) + CDec(ROW("NYU_09")) + CDec(ROW("NYU_10"))

                ' The deposit total of a row is the sum of NYU_01 to NYU_10, and it is also added
                ' into decTotal(14).
                decTotal(1) = decTotal(1) + CDec(ROW("ZENZAN"))
                decTotal(2) = decTotal(2) + CDec(ROW("URI"))
                decTotal(3) = decTotal(3) + CDec(ROW("TAX"))

                decTotal(4) = decTotal(4) + CDec(ROW("NYU_01"))
                decTotal(5) = decTotal(5) + CDec(ROW("NYU_02"))
                decTotal(6) = decTotal(6) + CDec(ROW("NYU_03"))
                decTotal(7) = decTotal(7) + CDec(ROW("NYU_04"))
                decTotal(8) = decTotal(8) + CDec(ROW("NYU_05"))
                decTotal(9) = decTotal(9) + CDec(ROW("NYU_06"))
                decTotal(10) = decTotal(10) + CDec(ROW("NYU_07"))
                decTotal(11) = decTotal(11) + CDec(ROW("NYU_08"))
                decTotal(12) = decTotal(12) + CDec(ROW("NYU_09"))
                decTotal(13) = decTotal(13) + CDec(ROW("NYU_10"))
                decTotal(14) = decTotal(14) + decNyukin
                decTotal(15) = decTotal(15) + CDec(ROW("ZAN"))

                .Cell(intRecCnt + 6, 0).SetValue(CDbl(ROW("KYAKUCD")))
                .Cell(intRecCnt + 6, 1).SetValue(CStr(ROW("KYAKUNM")))

                .Cell(intRecCnt + 6, 2).SetValue(System.Convert.ToDouble(ROW("ZENZAN")))
                .Cell(intRecCnt + 6, 3).SetValue(System.Convert.ToDouble(ROW("URI")))
                .Cell(intRecCnt + 6, 4).SetValue(System.Convert.ToDouble(ROW("TAX")))

                .Cell(intRecCnt + 6, 5).SetValue(System.Convert.ToDouble(ROW("NYU_01")))
                .Cell(intRecCnt + 6, 6).SetValue(System.Convert.ToDouble(ROW("NYU_02")))
                .Cell(intRecCnt + 6, 7).SetValue(System.Convert.ToDouble(ROW("NYU_03")))
                .Cell(intRecCnt + 6, 8).SetValue(System.Convert.ToDouble(ROW("NYU_04")))
                .Cell(intRecCnt + 6, 9).SetValue(System.Convert.ToDouble(ROW("NYU_05")))
                .Cell(intRecCnt + 6, 10).SetValue(System.Convert.ToDouble(ROW("NYU_06")))
                .Cell(intRecCnt + 6, 11).SetValue(System.Convert.ToDouble(ROW("NYU_07")))
                .Cell(intRecCnt + 6, 12).SetValue(System.Convert.ToDouble(ROW("NYU_08")))
                .Cell(intRecCnt + 6, 13).SetValue(System.Convert.ToDouble(ROW("NYU_09")))
                .Cell(intRecCnt + 6, 14).SetValue(System.Convert.ToDouble(ROW("NYU_10")))

                .Cell(intRecCnt + 6, 15).SetValue(System.Convert.ToDouble(decNyukin))
                .Cell(intRecCnt + 6, 16).SetValue(System.Convert.ToDouble(ROW("ZAN")))

            Next

            ' The total row sits directly after the data; with 3 customers it is row 9.
            intRecCnt = gdtbMain.Rows.Count + 6
            .Cell(intRecCnt, 1).SetValue("※※　合計　※※")

            ' decTotal(i) goes to column i+1: decTotal(1), the ZENZAN total, lands in column 2,
            ' and decTotal(15), the ZAN total, in column 16. Index 0 is unused.
            For i = 1 To 15
                .Cell(intRecCnt, i + 1).SetValue(System.Convert.ToDouble(decTotal(i)))
            Next


        End With

    End Sub
    ''' <summary>
    ''' Draws borders from heading row 5 through the total row over columns 0 to 16: medium lines
    ''' above and below the headings and below the total, thin lines elsewhere, and medium lines on
    ''' the outer left and right edges.
    ''' </summary>
    Private Sub subSheet_罫線設定()

        Dim i As Integer
        Dim j As Integer

        With ExcelBook.Sheets(0)

            For i = 5 To gdtbMain.Rows.Count + 6
                For j = 0 To 16
                    Select Case i
                        Case 5
                            .Cell(5, j).BorderTopStyle = Style.BorderLineStyle.Medium
                            .Cell(5, j).BorderBottomStyle = Style.BorderLineStyle.Medium
                        Case gdtbMain.Rows.Count + 6
                            .Cell(gdtbMain.Rows.Count + 6, j).BorderBottomStyle = Style.BorderLineStyle.Medium
                        Case Else
                            .Cell(i, j).BorderBottomStyle = Style.BorderLineStyle.Thin
                    End Select

                    Select Case j
                        Case 0
                            .Cell(i, 0).BorderLeftStyle = Style.BorderLineStyle.Medium
                            .Cell(i, 0).BorderRightStyle = Style.BorderLineStyle.Thin
                        Case 16
                            .Cell(i, 16).BorderRightStyle = Style.BorderLineStyle.Medium
                        Case Else
                            .Cell(i, j).BorderRightStyle = Style.BorderLineStyle.Thin
                    End Select

                Next
            Next
        End With
    End Sub

    ''' <summary>
    ''' CSV export. After the head, the column titles and all item rows succeed, message 27 is shown
    ''' and the folder is remembered for FormClosed. Status 1, 2 and any other status show messages
    ''' 21, 23 and 20.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()

        With gobjCommDB
            If .FncGET_MSG(26, 26) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ' Only full-width spaces are removed from the title here, unlike the Excel name, which
        ' also drops half-width spaces.
        gobjCommDB.mstrCSV_Write_Title = Replace(gHeaderTitle, "　", "") & "ＣＳＶ書出し"

        ' The folder defaults to the last used path when gintIniCSV_WRITE_Last is 1, otherwise to
        ' the configured path.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If

        gobjCommDB.mstrCSV_Write_Name = Replace(gHeaderTitle, "　", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        gobjCommDB.pfcCSV_Write_Main()

        Dim intStatus As Integer = gobjCommDB.mintCSV_Write_Status

        If intStatus = 0 Then
            If Me.fncCSV_Write_Head() Then
                If Me.fncCSV_Write_Item() Then
                    With gobjCommDB
                        If .FncGET_MSG(27, 27) Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path

                End If
            End If

        ElseIf intStatus = 1 Then
            With gobjCommDB
                If .FncGET_MSG(21, 21) Then

                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1

                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ElseIf intStatus = 2 Then
            With gobjCommDB
                If .FncGET_MSG(23, 23) Then

                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1

                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then

                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1

                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End If
    End Sub

    ''' <summary>
    ''' The first CSV line is the title with the program id in parentheses. The second argument is
    ''' False only for this first write and True for every later line.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean

        Dim strWork As String

        strWork = Replace(gHeaderTitle, "　", "") & "(" & gstrPGMID & ")" & vbNewLine
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strWork) Then
            If fncCSV_Write_Title() Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If
        Else

            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Head = False
        End If
    End Function

    ''' <summary>
    ''' Column titles: five header captions, the ten deposit names, then the balance caption. Unlike
    ''' the sheet there is no deposit-total column.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean

        'タイトル取得 
        Dim strHeaderTitle As String = ""
        Dim i As Integer
        With gudt帳票ヘッダー項目Data(1)
            strHeaderTitle = strHeaderTitle & .mstrHeaderNm1 & ","
            strHeaderTitle = strHeaderTitle & .mstrHeaderNm2 & ","
            strHeaderTitle = strHeaderTitle & .mstrHeaderNm3 & ","
            strHeaderTitle = strHeaderTitle & .mstrHeaderNm4 & ","
            strHeaderTitle = strHeaderTitle & .mstrHeaderNm5 & ","

            '入金
            For i = 0 To 9
                strHeaderTitle = strHeaderTitle & gNyuukin(i).strName & ","
            Next
            strHeaderTitle = strHeaderTitle & .mstrHeaderNm6

        End With

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strHeaderTitle) Then

            fncCSV_Write_Title = True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Title = False
        End If

    End Function

    ''' <summary>
    ''' Writes one line per gdtbMain row in the sheet's column order minus the deposit total, with
    ''' amounts formatted "0" and a trailing comma after ZAN. The first failed write shows message
    ''' 20, returns false and stops the loop.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean
        Dim intRecCnt As Integer
        Dim strW_Item As String
        Dim ROW As DataRow

        fncCSV_Write_Item = True
        With gobjCommDB
            For intRecCnt = 0 To gdtbMain.Rows.Count - 1

                ROW = gdtbMain.Rows(intRecCnt)

                strW_Item = ""
                strW_Item = strW_Item & Format(ROW("KYAKUCD"), "0") & ","
                strW_Item = strW_Item & CStr(ROW("KYAKUNM")) & ","
                strW_Item = strW_Item & Format(ROW("ZENZAN"), "0") & ","
                strW_Item = strW_Item & Format(ROW("URI"), "0") & ","
                strW_Item = strW_Item & Format(ROW("TAX"), "0") & ","

                strW_Item = strW_Item & Format(ROW("NYU_01"), "0") & ","
                strW_Item = strW_Item & Format(ROW("NYU_02"), "0") & ","
                strW_Item = strW_Item & Format(ROW("NYU_03"), "0") & ","
                strW_Item = strW_Item & Format(ROW("NYU_04"), "0") & ","
                strW_Item = strW_Item & Format(ROW("NYU_05"), "0") & ","
                strW_Item = strW_Item & Format(ROW("NYU_06"), "0") & ","
                strW_Item = strW_Item & Format(ROW("NYU_07"), "0") & ","
                strW_Item = strW_Item & Format(ROW("NYU_08"), "0") & ","
                strW_Item = strW_Item & Format(ROW("NYU_09"), "0") & ","
                strW_Item = strW_Item & Format(ROW("NYU_10"), "0") & ","
                strW_Item = strW_Item & Format(ROW("ZAN"), "0") & ","

                If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strW_Item) Then
                Else
                    If .FncGET_MSG(20, 20) Then
                        MsgBox(.mstrMsg_1)
                    End If
                    fncCSV_Write_Item = False
                    Exit For
                End If
            Next
        End With
    End Function

    ''' <summary>
    ''' Defines gdtbMain, the report table keyed by parent customer code KYAKUCD. Every amount
    ''' column defaults to 0, so rows created with NewRow start from zero.
    ''' </summary>
    Private Sub subMainDataTable_Set()

        Dim MainKey(0) As DataColumn

        gdtbMain.Clear()
        'データテーブル作成
        MainKey(0) = gdtbMain.Columns.Add("KYAKUCD", GetType(System.Int64))
        gdtbMain.Columns("KYAKUCD").DefaultValue = 0
        gdtbMain.PrimaryKey = MainKey

        gdtbMain.Columns.Add("KYAKUNM", GetType(System.String)).DefaultValue = ""
        ''前月残
        gdtbMain.Columns.Add("ZENZAN", GetType(System.Decimal)).DefaultValue = 0
        '売上金額
        gdtbMain.Columns.Add("URI", GetType(System.Decimal)).DefaultValue = 0
        '消費税
        gdtbMain.Columns.Add("TAX", GetType(System.Decimal)).DefaultValue = 0
        '入金合計
        gdtbMain.Columns.Add("NYU_01", GetType(System.Decimal)).DefaultValue = 0
        gdtbMain.Columns.Add("NYU_02", GetType(System.Decimal)).DefaultValue = 0
        gdtbMain.Columns.Add("NYU_03", GetType(System.Decimal)).DefaultValue = 0
        gdtbMain.Columns.Add("NYU_04", GetType(System.Decimal)).DefaultValue = 0
        gdtbMain.Columns.Add("NYU_05", GetType(System.Decimal)).DefaultValue = 0
        gdtbMain.Columns.Add("NYU_06", GetType(System.Decimal)).DefaultValue = 0
        gdtbMain.Columns.Add("NYU_07", GetType(System.Decimal)).DefaultValue = 0
        gdtbMain.Columns.Add("NYU_08", GetType(System.Decimal)).DefaultValue = 0
        gdtbMain.Columns.Add("NYU_09", GetType(System.Decimal)).DefaultValue = 0
        gdtbMain.Columns.Add("NYU_10", GetType(System.Decimal)).DefaultValue = 0
        '残高
        gdtbMain.Columns.Add("ZAN", GetType(System.Decimal)).DefaultValue = 0

    End Sub

    ''' <summary>
    ''' Defines gdtbTokui, the per-customer work table keyed by TOKUI; that key is what Rows.Find
    ''' uses in the lookups, and OYACD names the report row that subgdtbTokui_To_gdtbmain rolls it
    ''' into.
    ''' </summary>
    Private Sub subTokuiDataTable_Set()

        Dim TokuiKey(0) As DataColumn

        gdtbTokui.Clear()
        'データテーブル作成
        TokuiKey(0) = gdtbTokui.Columns.Add("TOKUI", GetType(System.Int64))
        gdtbTokui.Columns("TOKUI").DefaultValue = 0
        gdtbTokui.PrimaryKey = TokuiKey

        gdtbTokui.Columns.Add("OYACD", GetType(System.Int64)).DefaultValue = 0
        gdtbTokui.Columns.Add("NM", GetType(System.String)).DefaultValue = ""
        gdtbTokui.Columns.Add("ZENDATE", GetType(System.Int32)).DefaultValue = 0
        gdtbTokui.Columns.Add("SIMEDATE", GetType(System.Int32)).DefaultValue = 0

        gdtbTokui.Columns.Add("SDATE", GetType(System.Int32)).DefaultValue = 0
        gdtbTokui.Columns.Add("EDATE", GetType(System.Int32)).DefaultValue = 0

        ''前月残
        gdtbTokui.Columns.Add("ZENZAN", GetType(System.Decimal)).DefaultValue = 0
        '売上金額
        gdtbTokui.Columns.Add("URI", GetType(System.Decimal)).DefaultValue = 0
        '消費税
        gdtbTokui.Columns.Add("TAX", GetType(System.Decimal)).DefaultValue = 0
        '入金合計
        gdtbTokui.Columns.Add("NYU_01", GetType(System.Decimal)).DefaultValue = 0
        gdtbTokui.Columns.Add("NYU_02", GetType(System.Decimal)).DefaultValue = 0
        gdtbTokui.Columns.Add("NYU_03", GetType(System.Decimal)).DefaultValue = 0
        gdtbTokui.Columns.Add("NYU_04", GetType(System.Decimal)).DefaultValue = 0
        gdtbTokui.Columns.Add("NYU_05", GetType(System.Decimal)).DefaultValue = 0
        gdtbTokui.Columns.Add("NYU_06", GetType(System.Decimal)).DefaultValue = 0
        gdtbTokui.Columns.Add("NYU_07", GetType(System.Decimal)).DefaultValue = 0
        gdtbTokui.Columns.Add("NYU_08", GetType(System.Decimal)).DefaultValue = 0
        gdtbTokui.Columns.Add("NYU_09", GetType(System.Decimal)).DefaultValue = 0
        gdtbTokui.Columns.Add("NYU_10", GetType(System.Decimal)).DefaultValue = 0
        '残高
        gdtbTokui.Columns.Add("ZAN", GetType(System.Decimal)).DefaultValue = 0

    End Sub
    ''' <summary>
    ''' Runs the whole query and leaves the result in gdtbMain, advancing the progress step from 1
    ''' to 7 on the status panel. Returns false on an empty target set, any failed or cancelled
    ''' step, or an empty result, and resets the progress bar at the end.
    ''' </summary>
    Private Function Fnc問合せ実行処理() As Boolean

        Dim strSort As String = " KYAKUCD  "
        Dim dtmSyori As DateTime
        Dim blnFlag As Boolean
        Dim dtbWork As DataTable

        Dim dv_Main_Data As DataView
        Dim drv_Main_Data As DataRowView

        Fnc問合せ実行処理 = True

        With gFrmプリント範囲

            '--------------------------------------------------
            'メーセージ
            '--------------------------------------------------

            With gobjCommDB
                If .FncGET_MSG(37, 37) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            ' Index 0 of the progress array is set to 7, and index 1 is the step counter that
            ' advances through the run.
            .CntFP.mcntFPintPbar(0) = 7
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            ' Both tables are emptied, so each run starts from zero totals.
            gdtbMain.Clear()
            gdtbTokui.Clear()

            ' Criteria come from the dialog: customer range, closing day, end date with slashes
            ' removed, and the monthly checkbox.
            glngKyaku_S = CLng(.txt得意先From.Text)
            glngKyaku_E = CLng(.txt得意先To.Text)

            gintSimeDate = CInt(.txtレポートFrom.Text)

            gintEndDate = CInt(Replace(.txt日付From.Text, "/", ""))
            gblnMonthly = .chk2_1.Checked

            ' The end date is held as yyyyMMdd; the format mask inserts slashes so CDate can parse
            ' it.
            dtmSyori = CDate(gintEndDate.ToString("0000/00/00"))

            ' Monthly: the period runs from the first to the last day of the end date's month, for
            ' example 1 to 30 in a 30-day month. Otherwise closing day 99 starts on the first of
            ' the month, and any other closing day starts the day after the same date one month
            ' earlier, so an end date on the 20th starts on the 21st of the previous month; the
            ' period ends on the end date.
            If gblnMonthly Then
                gintDateFrom = (New Date(dtmSyori.Year, dtmSyori.Month, 1)).ToString("yyyyMMdd")
                gintDateTo = (New Date(dtmSyori.Year, dtmSyori.Month, System.DateTime.DaysInMonth(dtmSyori.Year, dtmSyori.Month))).ToString("yyyyMMdd")
            Else

                If gintSimeDate = 99 Then
                    gintDateFrom = (New Date(dtmSyori.Year, dtmSyori.Month, 1)).ToString("yyyyMMdd")
                Else

                    gintDateFrom = (dtmSyori.AddMonths(-1).AddDays(1)).ToString("yyyyMMdd")

                End If
                gintDateTo = gintEndDate
            End If

            ' Monthly runs fetch customers by SQL with parent and child codes; other runs use the
            ' customer-master helper filtered by closing day.
            If gblnMonthly Then
                blnFlag = Fnc対象顧客取得月次()
            Else
                blnFlag = Fnc対象顧客取得()
            End If

            ' On an empty or failed fetch the progress and message are cleared and focus returns
            ' to the store or date field.
            If Not blnFlag Then
                .CntFP.mcntFPintPbar(1) = 0
                .CntFP.cntsubFP_Disp(6)
                .CntFP.mcntFPstrMsg = ""
                .CntFP.cntsubFP_Disp(5)
                If .txt店舗From.Enabled Then
                    .txt店舗From.Focus()
                Else
                    .txt日付From.Focus()
                End If
                mdecRec_Cnt = 0

                Fnc問合せ実行処理 = False
                Exit Function
            End If

            ' Carry-forward rows are built from gdtbTokui, so this step has to follow the customer
            ' fetch.
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()

            '繰越作成
            If FncKAURKAN_SET() Then

                .CntFP.mcntFPintPbar(1) = 2
                .CntFP.cntsubFP_Disp(6)
                .CntFP.Refresh()

                ' Type 3 pass; in a non-monthly run an empty result means there is no closing-date
                ' data, and the run stops with gdtbMain cleared.
                blnFlag = Fnc伝票合計取得_Sub(3)
                If blnFlag = True Then

                    .CntFP.mcntFPintPbar(1) = 3
                    .CntFP.cntsubFP_Disp(6)
                    .CntFP.Refresh()

                    If Not gblnMonthly AndAlso gFrm買掛売掛明細.gudtOutTable_1.Rows.Count = 0 Then

                        MsgBox("締日データがありませんでした。")

                        gdtbMain.Clear()

                        .CntFP.mcntFPintPbar(1) = 0
                        .CntFP.cntsubFP_Disp(6)
                        .CntFP.mcntFPstrMsg = ""
                        .CntFP.cntsubFP_Disp(5)

                        mdecRec_Cnt = 0

                        Fnc問合せ実行処理 = False
                        Exit Function
                    End If

                    '前残高取得
                    blnFlag = Fnc前残高取得_Main()
                    ' Opening balances and then deposits and sales accumulate into gdtbTokui
                    ' before the roll-up.
                    If blnFlag Then
                        .CntFP.mcntFPintPbar(1) = 4
                        .CntFP.cntsubFP_Disp(6)
                        .CntFP.Refresh()

                        blnFlag = Fnc伝票合計取得()
                        If blnFlag Then
                            .CntFP.mcntFPintPbar(1) = 5
                            .CntFP.cntsubFP_Disp(6)
                            .CntFP.Refresh()

                            ' Roll-up by parent code, then removal of rows that are zero in every
                            ' amount.
                            subgdtbTokui_To_gdtbmain()

                            subgdtbMain_zero_Remove() 'ｾﾞﾛ行は削除
                        Else

                            Fnc問合せ実行処理 = False
                        End If
                    Else

                        Fnc問合せ実行処理 = False
                    End If
                Else
                    Fnc問合せ実行処理 = False
                End If

            Else

                Fnc問合せ実行処理 = False
            End If

            If Fnc問合せ実行処理 Then

                .CntFP.mcntFPintPbar(1) = 6
                .CntFP.cntsubFP_Disp(6)
                .CntFP.Refresh()

                'テーブルの指定に基づいて表示または検索操作を実行します
                dv_Main_Data = gdtbMain.DefaultView

                ' Rows are copied in KYAKUCD order into a clone, which keeps the schema and
                ' primary key, and the clone replaces gdtbMain; the report and exports read rows
                ' in that order.
                dtbWork = gdtbMain.Clone


                '列名を指定
                dv_Main_Data.Sort = strSort

                For Each drv_Main_Data In dv_Main_Data

                    dtbWork.ImportRow(drv_Main_Data.Row)

                Next

                gdtbMain.Clear()
                gdtbMain = dtbWork

            End If

            If Fnc問合せ実行処理 Then

                .CntFP.mcntFPintPbar(1) = 7
                .CntFP.cntsubFP_Disp(6)

                .CntFP.mcntFPstrMsg = ""
                .CntFP.cntsubFP_Disp(5)

                ' Record count of the final table; zero shows message 15, refocuses the store or
                ' date field and returns false, so no output is produced.
                mdecRec_Cnt = gdtbMain.Rows.Count

                If mdecRec_Cnt = 0 Then

                    '該当データがありませんでした。
                    With gobjCommDB
                        If .FncGET_MSG(15, 15) Then

                            MsgBox(.mstrMsg_1)

                        End If
                    End With

                    If .txt店舗From.Enabled Then
                        .txt店舗From.Focus()
                    Else
                        .txt日付From.Focus()
                    End If


                    Fnc問合せ実行処理 = False
                End If
            End If

            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

        End With
    End Function
    ''' <summary>
    ''' Asks the date helper for the start and end dates of one fiscal month, using the stored
    ''' fiscal start and closing day, and stores them as yyyy/MM/dd text in gdtmS_Date and
    ''' gdtmE_Date.
    ''' </summary>
    Private Sub subDate_get(ByVal intSouYyyyMm As Integer)

        With gobj日付管理
            .mint期首 = gint期首
            .mint締日 = gint締日
            .mintStart年月度 = intSouYyyyMm
            .mintEnd年月度 = intSouYyyyMm   '年月マニュアル入力
            .Fnc年月範囲取得()
            gdtmS_Date = Format(.mintStart月日付, "0000/00/00")
            gdtmE_Date = Format(.mintEnd月日付, "0000/00/00")

        End With
    End Sub
    Private Sub subErr_Syori()

    End Sub
    ''' <summary>
    ''' Rolls gdtbTokui up into gdtbMain by OYACD. The first child met creates the parent row with
    ''' copied amounts, later children are added to it, and ZAN is recomputed each time as ZENZAN +
    ''' URI + TAX minus the ten deposits; for example 1000 + 500 + 50 − 300 = 1250.
    ''' </summary>
    Private Sub subgdtbTokui_To_gdtbmain()

        Dim intI As Integer
        Dim FreeKey(0) As Object
        Dim selfData As DataRow
        Dim TokuiData As DataRow

        For intI = 0 To gdtbTokui.Rows.Count - 1

            TokuiData = gdtbTokui.Rows(intI)

            FreeKey(0) = CLng(TokuiData("OYACD"))
            selfData = gdtbMain.Rows.Find(FreeKey)

            If selfData Is Nothing Then
                selfData = gdtbMain.NewRow

                selfData("KYAKUCD") = CLng(TokuiData("OYACD"))
                selfData("KYAKUNM") = Trim(TokuiData("NM"))

                selfData("ZENZAN") = CDec(TokuiData("ZENZAN"))
                selfData("URI") = CDec(TokuiData("URI"))
                selfData("TAX") = CDec(TokuiData("TAX"))

                selfData("NYU_01") = CDec(TokuiData("NYU_01"))
                selfData("NYU_02") = CDec(TokuiData("NYU_02"))
                selfData("NYU_03") = CDec(TokuiData("NYU_03"))
                selfData("NYU_04") = CDec(TokuiData("NYU_04"))
                selfData("NYU_05") = CDec(TokuiData("NYU_05"))
                selfData("NYU_06") = CDec(TokuiData("NYU_06"))
                selfData("NYU_07") = CDec(TokuiData("NYU_07"))
                selfData("NYU_08") = CDec(TokuiData("NYU_08"))
                selfData("NYU_09") = CDec(TokuiData("NYU_09"))
                selfData("NYU_10") = CDec(TokuiData("NYU_10"))

                selfData("ZAN") = CDec(selfData("ZENZAN")) + CDec(selfData("URI")) + CDec(selfData("TAX")) _
                        - (CDec(selfData("NYU_01")) + CDec(selfData("NYU_02")) + CDec(selfData("NYU_03")) + CDec(selfData("NYU_04")) + CDec(selfData("NYU_05")) + _
                            CDec(selfData("NYU_06")) + CDec(selfData("NYU_07")) + CDec(selfData("NYU_08")) + CDec(selfData("NYU_09")) + CDec(selfData("NYU_10")))


                gdtbMain.Rows.Add(selfData)


            Else
                selfData("ZENZAN") = CDec(selfData("ZENZAN")) + CDec(TokuiData("ZENZAN"))
                selfData("URI") = CDec(selfData("URI")) + CDec(TokuiData("URI"))
                selfData("TAX") = CDec(selfData("TAX")) + CDec(TokuiData("TAX"))

                selfData("NYU_01") = CDec(selfData("NYU_01")) + CDec(TokuiData("NYU_01"))
                selfData("NYU_02") = CDec(selfData("NYU_02")) + CDec(TokuiData("NYU_02"))
                selfData("NYU_03") = CDec(selfData("NYU_03")) + CDec(TokuiData("NYU_03"))
                selfData("NYU_04") = CDec(selfData("NYU_04")) + CDec(TokuiData("NYU_04"))
                selfData("NYU_05") = CDec(selfData("NYU_05")) + CDec(TokuiData("NYU_05"))
                selfData("NYU_06") = CDec(selfData("NYU_06")) + CDec(TokuiData("NYU_06"))
                selfData("NYU_07") = CDec(selfData("NYU_07")) + CDec(TokuiData("NYU_07"))
                selfData("NYU_08") = CDec(selfData("NYU_08")) + CDec(TokuiData("NYU_08"))
                selfData("NYU_09") = CDec(selfData("NYU_09")) + CDec(TokuiData("NYU_09"))
                selfData("NYU_10") = CDec(selfData("NYU_10")) + CDec(TokuiData("NYU_10"))

                selfData("ZAN") = CDec(selfData("ZENZAN")) + CDec(selfData("URI")) + CDec(selfData("TAX")) _
                        - (CDec(selfData("NYU_01")) + CDec(selfData("NYU_02")) + CDec(selfData("NYU_03")) + CDec(selfData("NYU_04")) + CDec(selfData("NYU_05")) + _
                            CDec(selfData("NYU_06")) + CDec(selfData("NYU_07")) + CDec(selfData("NYU_08")) + CDec(selfData("NYU_09")) + CDec(selfData("NYU_10")))
            End If


            ' The name starts as that of the first child met and is replaced by the customer whose
            ' own code equals the parent code, whatever order they arrive in.
            If CLng(TokuiData("TOKUI")) = CLng(TokuiData("OYACD")) Then
                selfData("KYAKUNM") = Trim(TokuiData("NM"))
            End If

        Next

    End Sub
    ''' <summary>
    ''' Walks backwards, so removing a row does not shift rows still to be visited. A row is removed
    ''' when opening balance, sales, tax and all ten deposits are zero, which also makes its ZAN
    ''' zero.
    ''' </summary>
    Private Sub subgdtbMain_zero_Remove()

        Dim intI As Integer

        For intI = gdtbMain.Rows.Count - 1 To 0 Step -1

            Dim TokuiData As DataRow = gdtbMain.Rows(intI)

            If CDec(TokuiData("ZENZAN")) = 0 And
              CDec(TokuiData("URI")) = 0 And
              CDec(TokuiData("TAX")) = 0 And
              CDec(TokuiData("NYU_01")) = 0 And
              CDec(TokuiData("NYU_02")) = 0 And
              CDec(TokuiData("NYU_03")) = 0 And
              CDec(TokuiData("NYU_04")) = 0 And
              CDec(TokuiData("NYU_05")) = 0 And
              CDec(TokuiData("NYU_06")) = 0 And
              CDec(TokuiData("NYU_07")) = 0 And
              CDec(TokuiData("NYU_08")) = 0 And
              CDec(TokuiData("NYU_09")) = 0 And
              CDec(TokuiData("NYU_10")) = 0 Then

                gdtbMain.Rows.Remove(TokuiData)
            End If
        Next

    End Sub
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)

        Select Case e

        End Select

    End Sub
    ''' <summary>
    ''' Handles field-change notices from the dialog: code 3 refocuses the report field and refills
    ''' the dates; code 27 validates the closing day before refilling them. Ignored while setup is
    ''' in progress.
    ''' </summary>
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        Dim intDD As Integer

        With gFrmプリント範囲

            '---------------アクティブＦＲＭ チェック------------------
            If mblnFrmChg_Cancel Then Exit Sub

            Select Case e

                Case 3 'レポート

                    gFrmプリント範囲.txtレポートFrom.Focus()

                    Call Sub日付設定処理()

                Case 27 '日付from
                    intDD = CInt(.txtレポートFrom.Text)

                    ' And binds tighter than Or, so this reads as 1 to 28, or 99; 15 and 99 pass,
                    ' while 30 and 0 show the message and return focus to the field.
                    If intDD > 0 And intDD < 29 Or intDD = 99 Then

                        Call Sub日付設定処理()
                        .chk1_1.Checked = False
                        .txt日付To.Focus()

                    Else
                        MsgBox("締日は、１－２８＆９９(月末)で指定してください。")
                        .txtレポートFrom.Focus()
                    End If

            End Select
        End With

    End Sub
    ''' <summary>
    ''' Fills both date boxes from the year-month box and the closing day in the report field.
    ''' </summary>
    Private Sub Sub日付設定処理()
        Dim intDD As Integer

        With gFrmプリント範囲
            intDD = CInt(.txtレポートFrom.Text)

            Call subTxT日付to_Set(intDD)
        End With

    End Sub
    ''' <summary>
    ''' Builds yyyyMMdd from the year-month text: yyyyMM × 100 + 1 gives the first day, used only to
    ''' find the month's length. Closing day 99 puts the last day in both boxes (30 in a 30-day
    ''' month); any other day d gives yyyyMM × 100 + d, with no range check here.
    ''' </summary>
    Private Sub subTxT日付to_Set(ByVal intDD As Integer)
        Dim dtmW As DateTime
        Dim intYYYYMM As Integer
        Dim intEndDD As Integer
        intYYYYMM = CInt(Replace(gFrmプリント範囲.txt年月From.Text, "/", ""))

        dtmW = CDate(Format(intYYYYMM * 100 + 1, "0000/00/00"))
        intEndDD = DateTime.DaysInMonth(dtmW.Year, dtmW.Month)
        With gFrmプリント範囲
            If intDD = 99 Then
                .txt日付From.Text = Format(intYYYYMM * 100 + intEndDD, "0000/00/00")
                .txt日付To.Text = Format(intYYYYMM * 100 + intEndDD, "0000/00/00")
            Else
                .txt日付From.Text = Format(intYYYYMM * 100 + intDD, "0000/00/00")
                .txt日付To.Text = Format(intYYYYMM * 100 + intDD, "0000/00/00")
            End If
            .txt日付To.SelectAll()
        End With

    End Sub

    ''' <summary>
    ''' Radio and second-checkbox change notices are accepted, but no case acts on them.
    ''' </summary>
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)

        With gFrmプリント範囲
            '---------------アクティブＦＲＭ チェック------------------
            If mblnFrmChg_Cancel Then Exit Sub


            Select Case e
                Case 4


                Case 5

                Case 1

                Case 2

                Case 3

            End Select
        End With

    End Sub
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)

        With gFrmプリント範囲
            '---------------アクティブＦＲＭ チェック------------------
            If mblnFrmChg_Cancel Then Exit Sub


            Select Case e
                Case 4


                Case 5

                Case 1

                Case 2

                Case 3

            End Select
        End With

    End Sub
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)

        With gFrmプリント範囲
            '---------------アクティブＦＲＭ チェック------------------
            If mblnFrmChg_Cancel Then Exit Sub


            Select Case e
                Case 4


                Case 5

                Case 1

                Case 2

                Case 3

            End Select
        End With

    End Sub
    ''' <summary>
    ''' Checkbox 1, option 1 controls the customer range: unticked resets it to 0 through
    ''' 9999999999999 and locks both boxes; ticked unlocks them and focuses the start box.
    ''' </summary>
    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)

        With gFrmプリント範囲
            '---------------アクティブＦＲＭ チェック------------------
            If mblnFrmChg_Cancel Then Exit Sub


            Select Case e
                Case 4

                Case 5

                Case 1

                    If .chk1_1.Checked = False Then

                        .txt得意先From.Text = "0"
                        .txt得意先From.Enabled = False
                        .txt得意先To.Text = "9999999999999"
                        .txt得意先To.Enabled = False

                    Else
                        .txt得意先From.Enabled = True
                        .txt得意先To.Enabled = True
                        .txt得意先From.Focus()
                    End If


                Case 2

                Case 3

            End Select
        End With

    End Sub
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)
        With gFrmプリント範囲
            '---------------アクティブＦＲＭ チェック------------------
            If mblnFrmChg_Cancel Then Exit Sub


            Select Case e
                Case 4


                Case 5

                Case 1

                Case 2

                Case 3

            End Select
        End With
    End Sub

    ''' <summary>
    ''' Applies the store-mode layout only when gintIni処理店舗 is 99999. Mode 0 locks the store boxes,
    ''' 1 fixes them to this store, 2 allows any range, and 3 shows a single editable box preset to
    ''' this store. The date-from controls are hidden and the dates refilled. F3 calls this again to
    ''' reset the screen.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()

        With gFrmプリント範囲
            If gintIni処理店舗 = 99999 Then
                Select Case gintSyoriTenpo
                    Case 0 '使用しない
                        .txt店舗From.Enabled = False
                        .txt店舗To.Enabled = False
                        .cbo店舗From.Visible = False
                        .cbo店舗To.Visible = False

                    Case 1 '自店舗固定
                        .txt店舗From.Text = Format(gintIni店舗, "0")
                        .txt店舗To.Text = Format(gintIni店舗, "0")
                        .txt店舗From.Enabled = False
                        .txt店舗To.Enabled = False
                        .cbo店舗From.Visible = False
                        .cbo店舗To.Visible = False

                    Case 2 '自由に入力
                        .txt店舗From.Enabled = True
                        .txt店舗To.Enabled = True
                        .cbo店舗From.Visible = True
                        .cbo店舗To.Visible = True

                    Case 3
                        .txt店舗From.Text = Format(gintIni店舗, "0")
                        .txt店舗To.Text = Format(gintIni店舗, "0")

                        .txt店舗From.Enabled = True
                        .cbo店舗From.Visible = True
                        .lbl店舗から.Visible = False
                        .lbl店舗NmTo.Visible = False
                        .txt店舗To.Visible = False
                        .cbo店舗To.Visible = False
                        .txt店舗From.SelectAll()
                End Select
                .txt日付From.Visible = False
                .cbo日付From.Visible = False

                .txt日付To.Enabled = False
                .cbo日付To.Visible = False
                Call Sub日付設定処理()

            End If

        End With


    End Sub
    ''' <summary>
    ''' Dispatches function-key codes from the dialog. It clears the progress bar and message first
    ''' and, whichever key was pressed, clears both change-cancel flags at the end.
    ''' </summary>
    Public Sub gFrmプリント範囲_Out(ByVal e As Integer)
        Dim intStatus As Integer
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            Select Case e


                ' Code 17, the shifted F5, opens the settings form and redraws the key panel.
                Case 17 'F5設定
                    Dim frmH As New FrmH0932QF_設定
                    frmH.ShowDialog()
                    frmH = Nothing
                    .CntFP.cntsubFP_Disp(1)

                ' F1 copies the dialog's operator number back for FormClosed and closes both
                ' forms.
                Case 1

                    glngIni担当者 = .glngIni担当者

                    .Close()
                    Me.Close()

                Case 3

                    Call gFrmプリント範囲_ShownGo()

                ' F5, F6 and F7 validate, run the query and open the report form with print type
                ' 1, 2 or 3; F7 first asks for the PDF path and opens the report only when that
                ' status is 0.
                Case 5
                    If Fnc実行条件チェック() Then
                        If Fnc問合せ実行処理() Then

                            Dim frmRpt As New mFrmRptPrint
                            gintPrintType = 1
                            frmRpt.ShowDialog()

                            frmRpt = Nothing
                        End If

                    End If

                Case 6
                    If Fnc実行条件チェック() Then
                        If Fnc問合せ実行処理() Then

                            Dim frmRpt As New mFrmRptPrint
                            gintPrintType = 2

                            frmRpt.ShowDialog()

                            frmRpt = Nothing
                        End If

                    End If

                Case 7
                    If Fnc実行条件チェック() Then
                        If Fnc問合せ実行処理() Then

                            With gobjCommDB
                                If .FncGET_MSG(28, 28) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                            intStatus = Me.subPDFFile_Out
                            If intStatus = 0 Then
                                Dim frmRpt As New mFrmRptPrint
                                gintPrintType = 3
                                frmRpt.ShowDialog()

                                frmRpt = Nothing
                            End If
                        Else
                            With gobjCommDB
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)
                        End If

                    End If
                ' F8 and F9 write CSV or Excel from the same query result.
                Case 8

                    If Fnc実行条件チェック() Then
                        If Fnc問合せ実行処理() Then

                            Call subＣＳＶ書出処理()

                        Else
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        End If

                    End If

                Case 9
                    If Fnc実行条件チェック() Then

                        If Fnc問合せ実行処理() Then

                            Call SubExcel_syori_Main()

                        Else
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        End If

                    End If

            End Select

            .mblnChk_Cancel = False
            mblnFrmChg_Cancel = False
        End With

    End Sub
    ''' <summary>
    ''' Validates the store range and copies the matching stores into gdtbTenpoSub. Returns false
    ''' when the dialog has flagged an input error, or in mode 2 when this PC's store lies outside
    ''' the range.
    ''' </summary>
    Private Function Fnc実行条件チェック() As Boolean


        Dim intI As Integer

        Dim ROW As DataRow

        Dim strMSG As String

        Fnc実行条件チェック = True

        If gFrmプリント範囲.mblnERR_On Then
            Fnc実行条件チェック = False
            Exit Function
        End If

        With gFrmプリント範囲

            ' Modes 1 and 3 take both ends from the start box; a mode outside 0 to 3 leaves the
            ' previous range unchanged.
            Select Case gintSyoriTenpo
                Case 0
                    gintTenpo_S = .txt店舗From.Text
                    gintTenpo_E = .txt店舗To.Text
                Case 1
                    gintTenpo_S = .txt店舗From.Text
                    gintTenpo_E = .txt店舗From.Text
                Case 2 '自由に入力
                    gintTenpo_S = .txt店舗From.Text
                    gintTenpo_E = .txt店舗To.Text

                Case 3
                    gintTenpo_S = .txt店舗From.Text
                    gintTenpo_E = .txt店舗From.Text

            End Select

            ' Example: a range of 1 to 5 while this PC's store is 7 shows the warning and stops.
            If (gintTenpo_S > gintIni店舗 Or gintTenpo_E < gintIni店舗) _
                    And gintSyoriTenpo = 2 Then
                strMSG = ""
                strMSG = strMSG & "繰越店舗範囲は、" & Format(gintTenpo_S, "0") & " から " & Format(gintTenpo_E, "0") & " です。" & vbNewLine
                strMSG = strMSG & "繰越実行店舗(実行PC設定店舗)は、" & Format(gintIni店舗, "0") & " です。" & vbNewLine & vbNewLine

                strMSG = strMSG & "繰越実行店舗は、繰越店舗範囲の中に含まれてなければいけません。"
                MsgBox(strMSG, , "警告")
                Fnc実行条件チェック = False
                Exit Function
            End If

            ' Store rows whose CD lies inside the range are copied into a fresh clone of the
            ' dialog's store table.
            gdtbTenpoSub = .gdtbTenpo.Clone
            gdtbTenpoSub.Clear()
            For intI = 0 To .gdtbTenpo.Rows.Count - 1

                ROW = .gdtbTenpo.Rows(intI)

                If gintTenpo_S <= CInt(ROW("CD")) And CInt(ROW("CD")) <= gintTenpo_E Then

                    gdtbTenpoSub.ImportRow(ROW)

                End If

            Next
        End With
    End Function
    ''' <summary>
    ''' Adds optimizer hints and the store filter to the detail dialog's parameters, and runs after
    ''' subPara_new in each pass.
    ''' </summary>
    Private Sub sub買掛売掛明細_共通項目作成()
        With gFrm買掛売掛明細
            .gParaヒント(4).strHinto = " /*+ use_hash(A B Z) */ "
            .gParaヒント(5).strHinto = " /*+ use_hash(A Z) */ "


            If gudt項目Data(1).mintFlag = 1 Then
                If gintIni処理店舗 = 99999 Then
                    ' When the store item is enabled and gintIni処理店舗 is 99999, a range of 0 to
                    ' 99999 or wider means no store filter and any other range filters; a
                    ' different setting fixes the filter to gintIni処理店舗.
                    If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                        .gPara基本(2).blnWhereFlag = False
                    Else
                        .gPara基本(2).blnWhereFlag = True
                        .gPara基本(2).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                        .gPara基本(2).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                    End If
                Else
                    .gPara基本(2).blnWhereFlag = True
                    .gPara基本(2).lngFrom = gintIni処理店舗
                    .gPara基本(2).lngTo = gintIni処理店舗
                End If

            End If

        End With

    End Sub


    ''' <summary>
    ''' Monthly customer fetch by SQL. A is a customer whose CCD lies in the range with SIME1 above
    ''' 0, KAKFLG 0 and DELDATE 0; B is every customer whose parent code, or own code when it has
    ''' none, equals A.CD. OYACD is that parent code, so parents and their children come back
    ''' together.
    ''' </summary>
    Private Function Fnc対象顧客取得月次() As Boolean

        Dim tokuiList As List(Of Tokui)

        Dim dbh As cls共通.DbHelper

        Dim Sql_String As String


        Sql_String = " SELECT "
        Sql_String = Sql_String & "   NVL(B.CD, 0) AS TOKUI "
        Sql_String = Sql_String & "   , NVL(B.NM, ' ') AS NM "
        Sql_String = Sql_String & "   , NVL(B.NM2, ' ') AS NM2 "
        Sql_String = Sql_String & "   , DECODE(NVL(B.UOYACD, 0), 0, NVL(B.CD, 0), NVL(B.UOYACD, 0)) AS OYACD "
        Sql_String = Sql_String & "   , NVL(A.SIME1, 0) AS SIME1 "
        Sql_String = Sql_String & "   FROM KMF A "
        Sql_String = Sql_String & "   INNER JOIN KMF B "
        Sql_String = Sql_String & "     ON (B.KAISYA = A.KAISYA AND DECODE(NVL(B.UOYACD, 0), 0, B.CD, NVL(B.UOYACD, 0)) = A.CD) "
        Sql_String = Sql_String & " WHERE "
        Sql_String = Sql_String & "   A.KAISYA = {0} "
        Sql_String = Sql_String & "   AND A.CCD BETWEEN {1} AND {2} "
        Sql_String = Sql_String & "   AND A.SIME1 > 0 "
        Sql_String = Sql_String & "   AND A.KAKFLG = 0 "
        Sql_String = Sql_String & "   AND A.DELDATE = 0 "
        Sql_String = Sql_String & " ORDER BY TOKUI "

        dbh = New cls共通.DbHelper(gobjCommDB)
        ' Company and range are formatted into the text, and the result comes back as a list of
        ' Tokui, whose properties match the column aliases above.
        tokuiList = dbh.ExecuteQuery(Of Tokui)(String.Format(Sql_String, gintIni会社, glngKyaku_S, glngKyaku_E))

        Fnc対象顧客取得月次 = True

        If tokuiList.Count = 0 Then

            MsgBox("売掛対象得意先はありませんでした。")
            Fnc対象顧客取得月次 = False
            With gobjCommDB
                If .FncGET_MSG(15, 15) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        Else

            ' Codes already in gdtbTokui are skipped. Rows.Find with the Long code works because
            ' the table has a single-column key.
            For Each tokuiItem As Tokui In tokuiList

                Dim ALT_ROW As DataRow = gdtbTokui.Rows.Find(tokuiItem.TOKUI)

                If ALT_ROW Is Nothing Then
                    ALT_ROW = gdtbTokui.NewRow

                    ALT_ROW("TOKUI") = tokuiItem.TOKUI
                    ALT_ROW("NM") = tokuiItem.NM.Trim
                    ALT_ROW("OYACD") = tokuiItem.OYACD
                    ALT_ROW("EDATE") = gintEndDate

                    gdtbTokui.Rows.Add(ALT_ROW)
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Asks for the PDF target through the common file routine and returns its status. Status 0
    ''' sets message 29, 1 message 21, 2 message 22, and any other message 20; gFrmプリント範囲_Out opens
    ''' the report only for 0.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer

        With gobjCommDB
            .mstrCSV_Write_Title = Replace(gHeaderTitle, "　", "") & "ＰＤＦ書出し"
            .mstrCSV_Write_Path = gstrIniPDF_PATH
            .mstrCSV_Write_Name = Replace(gHeaderTitle, "　", "") & "_" & gstrPGMID & ".PDF"
            .mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
            .mstrCSV_Write_Filter_Chk = ".PDF"
            .pfcCSV_Write_Main()
        End With

        Dim intStatus As Integer = gobjCommDB.mintCSV_Write_Status

        If intStatus = 0 Then
            With gobjCommDB
                If .FncGET_MSG(29, 29) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)


        ElseIf intStatus = 1 Then
            With gobjCommDB
                If .FncGET_MSG(21, 21) Then

                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1

                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ElseIf intStatus = 2 Then
            With gobjCommDB
                If .FncGET_MSG(22, 22) Then

                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1

                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then

                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1

                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End If

        Return intStatus

    End Function

    ''' <summary>
    ''' Row type for the monthly customer query; its properties match the column aliases TOKUI, NM,
    ''' NM2, OYACD and SIME1.
    ''' </summary>
    Public Class Tokui
        Public Property TOKUI As Long
        Public Property NM As String
        Public Property NM2 As String
        Public Property OYACD As Long
        Public Property SIME1 As Integer
    End Class
End Class
