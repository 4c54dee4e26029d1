Option Strict Off
Option Explicit On
Imports MySqlConnector

'**********************************************************
'　　買掛売掛明細（売掛集計問合せ）と作業表 KAURKAN
'　　ShowDialog 一回で一つの問合せを実行し gudtOutTable_1 に返す
'**********************************************************
Public Class Frm買掛売掛明細
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Indexed by axis number; intGroup -1 leaves the axis out of grouping, while 0 or more gives
    ''' its position in SELECT and GROUP BY.
    ''' </summary>
    Public Structure udtPara基本
        Public blnWhereFlag As Boolean
        Public lngFrom As Long
        Public lngTo As Long
        Public intGroup As Integer
    End Structure
    Public Structure udtPara取得
        Public blnGetFlag As Boolean
    End Structure
    Public Structure udtParaヒント
        Public strHinto As String
    End Structure

    Public gcnnMate As MySqlConnection
    Public mtrnOracle As MySqlTransaction
    ''' <summary>
    ''' gintMax is the number of array rows FncKAURKAN_配列_Insert writes.
    ''' </summary>
    Public gintIni会社, gintURSyoriTenpo, gintMax, gintDataTableNo, gintBaraType As Integer
    Public gblnFrmDisp, gblnKAZanGetEDateIN, gblnKaurkanTenpoOff, gblnDkubn3_Dkubn0_Get As Boolean
    Public gblnCancel As Boolean
    Public gPara基本(9) As udtPara基本
    ''' <summary>
    ''' Only flags 55, 56 and 57 choose which of the three queries run.
    ''' </summary>
    Public gPara取得(59) As udtPara取得
    ''' <summary>
    ''' Flags 1-4 select the sales columns; 9-15 and 18-20 select the payment columns through
    ''' mint入金明細.
    ''' </summary>
    Public gPara明細(29) As udtPara取得
    ''' <summary>
    ''' Text placed right after SELECT as given: element 4 in the slip query, element 5 in the
    ''' balance queries.
    ''' </summary>
    Public gParaヒント(9) As udtParaヒント
    Public gudtOutTable_1 As New DataTable

    '作業表配列
    Public mintKAISYA(), mintTENPO(), mintTNMTNO(), mintSDATE(), mintEDATE() As Integer
    Public mlngCD() As Long

    '集計軸 gPara基本 番号 → 伝票(B)の列・締め残高(Z)の列
    Private ReadOnly mstr軸列名() As String = {"", "GDATE", "TENPO", "", "GKAYKU", "GKUBN"}
    Private ReadOnly mstr軸B() As String = {"", "B.GDATE", "B.TENPO", "", "B.GKAYKU", "B.GKUBN"}
    Private ReadOnly mstr軸Z() As String = {"", "Z.SIMEDATE", "0", "", "Z.GKAYKU", "0"}

    '入金種別 0-9 の明細番号と列名（フォームの NYU_01～NYU_10 の順）
    Private ReadOnly mint入金明細() As Integer = {9, 10, 11, 12, 13, 14, 15, 18, 19, 20}
    Private ReadOnly mstr入金列() As String = {"KOSU", "GYO", "BUMON", "JAN", "GSIIRE", "GHENPIN", "OUTDKEI", "UKINS", "SIIRECD", "TAX"}

    Public Sub New()
        MyBase.New()
        Me.Text = "集計中"
        Me.Controls.Add(New Label With {.Text = "集計中です。", .AutoSize = True, .Location = New Point(12, 12)})
        Me.ClientSize = New Size(240, 40)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        subPara_new()
    End Sub

    Public Sub subPara_new()
        ' ReDim clears every flag and hint; each intGroup is then set to -1 so no axis is grouped
        ' until a caller sets it.
        ReDim gPara基本(9), gPara取得(59), gPara明細(29), gParaヒント(9)
        For intI As Integer = 0 To gPara基本.Length - 1
            gPara基本(intI).intGroup = -1
        Next
    End Sub

    '****************************************************************************************
    ' 機能      : 問合せ実行（gblnFrmDisp False の時は画面を出さずに実行）
    '****************************************************************************************
    Public Shadows Function ShowDialog() As DialogResult
        ' The form is shown modelessly while the queries run on this thread, then hidden; nothing
        ' waits for user input.
        If gblnFrmDisp Then
            Me.Show()
            Me.Refresh()
        End If
        sub問合せ実行()
        Me.Hide()
        Return If(gblnCancel, DialogResult.Cancel, DialogResult.OK)
    End Function

    Private Sub sub問合せ実行()
        ' A new table each run, filled by up to three queries in turn, so their rows are appended
        ' into one table whose columns are the union of theirs.
        gudtOutTable_1 = New DataTable
        gblnCancel = False
        Try
            If gPara取得(55).blnGetFlag Then subFill(fnc残高SQL(55))
            If gPara取得(56).blnGetFlag Then subFill(fnc伝票SQL())
            If gPara取得(57).blnGetFlag Then subFill(fnc残高SQL(57))
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "買掛売掛明細")
            gblnCancel = True
        End Try
    End Sub

    Private Sub subFill(ByVal cmd As MySqlCommand)
        cmd.Connection = gcnnMate
        ' Company, shop and terminal pick the work-table rows prepared for this run, and are added
        ' to every query.
        cmd.Parameters.AddWithValue("@KAISYA", gintIni会社)
        cmd.Parameters.AddWithValue("@TENPO", gintIni店舗)
        cmd.Parameters.AddWithValue("@TNMTNO", gintIni端末)
        Using adp As New MySqlDataAdapter(cmd)
            adp.Fill(gudtOutTable_1)
        End Using
    End Sub

    '集計軸（intGroup 順）の SELECT 列と GROUP BY 列
    Private Sub sub集計軸(ByVal str軸() As String, ByRef strSelect As String, ByRef strGroup As String)
        Dim lstNo As New List(Of Integer)
        For intI As Integer = 1 To mstr軸列名.Length - 1
            If mstr軸列名(intI) <> "" AndAlso gPara基本(intI).intGroup >= 0 Then lstNo.Add(intI)
        Next
        ' Axes are ordered by intGroup: shop 0 and date 1 give "B.TENPO AS TENPO, B.GDATE AS
        ' GDATE, " and " GROUP BY B.TENPO, B.GDATE".
        lstNo.Sort(Function(a, b) gPara基本(a).intGroup.CompareTo(gPara基本(b).intGroup))
        strSelect = ""
        strGroup = ""
        For Each intNo In lstNo
            ' Each column ends with ", " so the aggregate that the caller appends follows
            ' directly.
            strSelect &= str軸(intNo) & " AS " & mstr軸列名(intNo) & ", "
            strGroup &= If(strGroup = "", " GROUP BY ", ", ") & str軸(intNo)
        Next
    End Sub

    '55 前回締めの残高　57 指定締日の消費税
    Private Function fnc残高SQL(ByVal intSource As Integer) As MySqlCommand
        Dim strSelect As String = "", strGroup As String = ""
        Dim cmd As New MySqlCommand
        sub集計軸(mstr軸Z, strSelect, strGroup)
        If intSource = 55 Then
            ' Balance as of each customer's previous closing date (ZENDATE), set beforehand by
            ' UpdateKaurkanDate.
            cmd.CommandText = "SELECT " & gParaヒント(5).strHinto & strSelect & " SUM(Z.ZAN) AS UR_ZAN_A_KURI " &
                " FROM KAURKAN A INNER JOIN URZAN Z ON (Z.KAISYA = A.KAISYA AND Z.GKAYKU = A.CD AND Z.SIMEDATE = A.ZENDATE) "
        Else
            cmd.CommandText = "SELECT " & gParaヒント(5).strHinto & strSelect & " SUM(Z.TAX) AS UR_URTZT_B_HENPIN " &
                " FROM KAURKAN A INNER JOIN URZAN Z ON (Z.KAISYA = A.KAISYA AND Z.GKAYKU = A.CD AND Z.SIMEDATE = @SIMEDATE) "
            ' The closing date is taken from axis 1's From value.
            cmd.Parameters.AddWithValue("@SIMEDATE", gPara基本(1).lngFrom)
        End If
        cmd.CommandText &= " WHERE A.KAISYA = @KAISYA AND A.TENPO = @TENPO AND A.TNMTNO = @TNMTNO " & strGroup
        Return cmd
    End Function

    '56 前回締め後から終了日までの伝票（売上側または入金）
    Private Function fnc伝票SQL() As MySqlCommand
        Dim strSelect As String = "", strGroup As String = ""
        Dim strItems As String = ""
        Dim cmd As New MySqlCommand
        sub集計軸(mstr軸B, strSelect, strGroup)
        If gblnDkubn3_Dkubn0_Get Then
            ' Flags 1-3 sum KINGAKU for DKUBN 0, 3 and 1 into columns KURI, SIIRE and HENPIN; flag
            ' 4 adds the TAX total.
            Dim str売上() As String = {"", "B.DKUBN = 0", "B.DKUBN = 3", "B.DKUBN = 1"}
            Dim str売上列() As String = {"", "KURI", "SIIRE", "HENPIN"}
            For intI As Integer = 1 To 3
                If gPara明細(intI).blnGetFlag Then strItems &= ", SUM(CASE WHEN " & str売上(intI) & " THEN B.KINGAKU ELSE 0 END) AS UR_URTZT_A_" & str売上列(intI)
            Next
            If gPara明細(4).blnGetFlag Then strItems &= ", SUM(B.TAX) AS UR_URTZT_A_TAX"
        Else
            For intI As Integer = 0 To 9
                If gPara明細(mint入金明細(intI)).blnGetFlag Then strItems &= ", SUM(CASE WHEN B.NKUBN = " & intI & " THEN B.KINGAKU ELSE 0 END) AS UR_URTZT_A_" & mstr入金列(intI)
            Next
        End If
        ' Slips dated after ZENDATE and before EDATE, or up to and including EDATE when
        ' gblnKAZanGetEDateIN is set; UR_CNT counts the matched slips.
        cmd.CommandText = "SELECT " & gParaヒント(4).strHinto & strSelect & " COUNT(*) AS UR_CNT" & strItems &
            " FROM KAURKAN A INNER JOIN URTZ B ON (B.KAISYA = A.KAISYA AND B.GKAYKU = A.CD AND B.GDATE > A.ZENDATE AND B.GDATE " &
            If(gblnKAZanGetEDateIN, "<=", "<") & " A.EDATE) " &
            " WHERE A.KAISYA = @KAISYA AND A.TENPO = @TENPO AND A.TNMTNO = @TNMTNO AND B.DKUBN " &
            If(gblnDkubn3_Dkubn0_Get, "IN (0, 1, 3)", "= 9")
        ' The shop range only narrows the slip query; the balance queries are not filtered by
        ' shop.
        If gPara基本(2).blnWhereFlag Then
            cmd.CommandText &= " AND B.TENPO BETWEEN @TENPO_FROM AND @TENPO_TO "
            cmd.Parameters.AddWithValue("@TENPO_FROM", gPara基本(2).lngFrom)
            cmd.Parameters.AddWithValue("@TENPO_TO", gPara基本(2).lngTo)
        End If
        cmd.CommandText &= strGroup
        Return cmd
    End Function

    '**********************************************************
    '　　作業表 KAURKAN
    '**********************************************************
    Private Function fnc作業表実行(ByVal strSQL As String, ByVal ParamArray objPara() As Object) As Boolean
        Try
            Using cmd As New MySqlCommand(strSQL, gcnnMate, mtrnOracle)
                ' Arguments come in name/value pairs: element 0 is the first name, element 1 its
                ' value, and so on.
                For intI As Integer = 0 To objPara.Length - 1 Step 2
                    cmd.Parameters.AddWithValue(objPara(intI), objPara(intI + 1))
                Next
                cmd.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "KAURKAN")
            Return False
        End Try
    End Function

    Public Function FncKAURkan_Delete(ByVal intTenpo As Integer, ByVal intTnmtno As Integer) As Boolean
        Return fnc作業表実行("DELETE FROM KAURKAN WHERE KAISYA = @KAISYA AND TENPO = @TENPO AND TNMTNO = @TNMTNO",
            "@KAISYA", gintIni会社, "@TENPO", intTenpo, "@TNMTNO", intTnmtno)
    End Function

    Public Sub SubKAURKAN_配列_Clear()
        ' Erase sets each array to Nothing, so SubKAURKAN_配列_Redim must run before the arrays are
        ' filled again.
        Erase mintKAISYA, mintTENPO, mintTNMTNO, mlngCD, mintSDATE, mintEDATE
    End Sub

    Public Sub SubKAURKAN_配列_Redim(ByVal intMax As Integer)
        ' ReDim intMax gives intMax + 1 elements, so gintMax must not exceed intMax + 1 when
        ' inserting.
        ReDim mintKAISYA(intMax), mintTENPO(intMax), mintTNMTNO(intMax), mlngCD(intMax), mintSDATE(intMax), mintEDATE(intMax)
    End Sub

    Public Function FncKAURKAN_配列_Insert() As Boolean
        For intI As Integer = 0 To gintMax - 1
            ' Stops at the first failed row; rows already inserted remain within mtrnOracle for
            ' the caller to handle.
            If Not fnc作業表実行("INSERT INTO KAURKAN (KAISYA, TENPO, TNMTNO, CD, SDATE, EDATE, ZENDATE) VALUES (@KAISYA, @TENPO, @TNMTNO, @CD, @SDATE, @EDATE, 0)",
                "@KAISYA", mintKAISYA(intI), "@TENPO", mintTENPO(intI), "@TNMTNO", mintTNMTNO(intI),
                "@CD", mlngCD(intI), "@SDATE", mintSDATE(intI), "@EDATE", mintEDATE(intI)) Then Return False
        Next
        Return True
    End Function

    '前回締日 = 指定日より前の最新の締日（なければ 0）
    Public Function UpdateKaurkanDate(ByVal intTenpo As Integer, ByVal intTnmtno As Integer, ByVal intDate As Integer) As Boolean
        ' ZENDATE becomes each customer's latest closing date before @SDATE, or 0 when none
        ' exists.
        Return fnc作業表実行("UPDATE KAURKAN A SET ZENDATE = NVL((SELECT MAX(Z.SIMEDATE) FROM URZAN Z " &
            " WHERE Z.KAISYA = A.KAISYA AND Z.GKAYKU = A.CD AND Z.SIMEDATE < @SDATE), 0) " &
            " WHERE A.KAISYA = @KAISYA AND A.TENPO = @TENPO AND A.TNMTNO = @TNMTNO",
            "@SDATE", intDate, "@KAISYA", gintIni会社, "@TENPO", intTenpo, "@TNMTNO", intTnmtno)
    End Function

End Class
