Option Strict Off
Option Explicit On
Imports MySqlConnector

'**********************************************************
'　　売掛管理表（H0932QF）共通変数
'**********************************************************
Public Module ModGlobal

    '**********************************************************
    '　　構造体
    '**********************************************************
    Public Structure udt項目Data
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    'チェックボックス・ラジオボックス共通
    Public Structure udtボックス項目Data
        ''' <summary>
        ''' Each group has room for six entries, each with a flag, an X/Y position, a caption and a
        ''' checked state. The report prints mstrchkNm1 of check-box element 2 as its monthly
        ''' condition line.
        ''' </summary>
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag, mblnchkNm2Flag, mblnchkNm3Flag, mblnchkNm4Flag, mblnchkNm5Flag, mblnchkNm6Flag As Boolean
        Public mintchkNm1_X, mintchkNm2_X, mintchkNm3_X, mintchkNm4_X, mintchkNm5_X, mintchkNm6_X As Integer
        Public mintchkNm1_Y, mintchkNm2_Y, mintchkNm3_Y, mintchkNm4_Y, mintchkNm5_Y, mintchkNm6_Y As Integer
        Public mstrchkNm1, mstrchkNm2, mstrchkNm3, mstrchkNm4, mstrchkNm5, mstrchkNm6 As String
        Public mblnchkNm1_Chk, mblnchkNm2_Chk, mblnchkNm3_Chk, mblnchkNm4_Chk, mblnchkNm5_Chk, mblnchkNm6_Chk As Boolean
    End Structure

    Public Structure udt帳票ヘッダー項目Data
        ''' <summary>
        ''' The type at the end of each comma list applies to every name on it, so all thirty are
        ''' String. The report reads only mstrHeaderNm1 to mstrHeaderNm6 of element 1.
        ''' </summary>
        Public mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
        Public mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Public mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
        Public mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Public mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
        Public mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure

    Public Structure udtCommandData
        Public mstrConnand As String
    End Structure

    Public Structure udtNyuukin
        Public blnFlag As Boolean
        Public strName As String
    End Structure

    ''' <summary>
    ''' A VB array bound is the last index, so (15) holds 16 elements, 0 to 15; the same holds for
    ''' every array below.
    ''' </summary>
    Public gudt項目Data(15) As udt項目Data
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    Public gudtCommandData(5) As udtCommandData
    ''' <summary>
    ''' Ten entries, 0 to 9: the report uses strName of entry i as the heading of the column filled
    ''' from NYU_(i+1), so the order here must match those data columns.
    ''' </summary>
    Public gNyuukin(9) As udtNyuukin

    '**********************************************************
    '　　初期設定値
    '**********************************************************
    Public gintIni会社, gintIni店舗, gintIni端末, gintIniCSV_READ_Last, gintIniCSV_WRITE_Last As Integer
    Public gintIni端末Level, gintIni担当Level, gintIniメンテMode, gintIniSuperPassWord, gintIniPrintNo As Integer
    Public gintIni検索, gintIni処理店舗, gintIni週開始曜日, gintInt複数起動 As Integer
    Public glngIni担当者 As Long
    Public gblnIni実行chk As Boolean
    Public gstrIni名称, gstrIni端末名称, gstrIniオラクル, gstrIniプリンター As String
    Public gstrIniCSV_READ_PATH, gstrIniCSV_READ_PATHLast, gstrIniCSV_WRITE_PATH, gstrIniCSV_WRITE_PATHLast As String
    Public gstrIniEXCEL_PATH, gstrIniPDF_PATH, gstrIniLOG_PATH, gstrIniLOG As String

    '**********************************************************
    '　　処理変数
    '**********************************************************
    Public gstrPGMID As String = "H0932QF"
    ''' <summary>
    ''' gHeaderTitle is both the report window caption and the bracketed page title. When printing
    ''' directly, a non-blank gstrPrinterNm takes priority over gstrIniプリンター.
    ''' </summary>
    Public gstrVER, gstrAPL_PATH, gstrPrinterNm, gHeaderTitle As String
    Public gintSyoriTenpo, gintini店舗_Back, gint期首, gint締日 As Integer
    Public gintSTART_Date, gintSTART_Time, gintDateFrom, gintDateTo, gintEndDate, gintSimeDate As Integer
    ''' <summary>
    ''' The report form reads gintPrintType once in Load to choose preview, print or PDF. Any other
    ''' value leaves the form empty.
    ''' </summary>
    Public gintTenpo_S, gintTenpo_E, gintPrintType As Integer
    Public glngKyaku_S, glngKyaku_E As Long
    ''' <summary>
    ''' True prints the check-box caption and a From-To period. False prints the customer closing
    ''' day and only the To date.
    ''' </summary>
    Public gblnMonthly As Boolean
    Public mblnFrmChg_Cancel As Boolean
    Public gdtmS_Date, gdtmE_Date As Date
    ''' <summary>
    ''' The row count of gdtbMain sets the report's page count. Each row must carry KYAKUCD,
    ''' KYAKUNM, ZENZAN, URI, TAX, NYU_01 to NYU_10 and ZAN, with no NULL in the amount columns.
    ''' </summary>
    Public gdtbMain As New DataTable
    Public gdtbTokui As New DataTable
    Public gdtbTenpoSub As New DataTable

    'ファンクションキー色
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Plum
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.PaleGoldenrod
    Public gcolFＣＳＶ As Color = Color.Black

    '**********************************************************
    '　　共通オブジェクト
    '**********************************************************
    Public mcnnMate As New MySqlConnection
    ''' <summary>
    ''' PDF output writes to this object's mstrCSV_Write_File_Name, so the save dialog must have
    ''' ended with status 0 first.
    ''' </summary>
    Public gobjCommDB As New cls共通
    Public gFrmプリント範囲 As New Frmプリント範囲
    Public gFrm買掛売掛明細 As New Frm買掛売掛明細
    Public gobjKMF As New clsKMF
    Public gobjSname As New clsSname
    Public gobjSystm As New clsSystm
    Public gobj日付管理 As New cls日付管理
    ''' <summary>
    ''' With several names and As New on one line, each variable gets its own new clsMaster, not a
    ''' shared one.
    ''' </summary>
    Public gobjTenpo, gobjBumon, gobjSyohn, gobjTaxMF, gobjURTZ, gobjURTZ配列, gobjKMF配列, gFrmMs_Get As New clsMaster
    Public ExcelBook As New GrapeCity.SpreadBuilder.Workbook

End Module
