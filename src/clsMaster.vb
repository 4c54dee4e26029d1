Option Strict Off
Option Explicit On
Imports MySqlConnector

'**********************************************************
'　　マスタ共通（接続と共通オブジェクトを受け取るだけのもの）
'**********************************************************
Public Class clsMaster
    ''' <summary>
    ''' This field is not assigned in this file, yet every query in the derived classes runs on it,
    ''' so the caller must set it to an open connection first.
    ''' </summary>
    Public mcnnMate As MySqlConnection
    Public mobjcommDB As cls共通
End Class

'**********************************************************
'　　その他名称マスタ（SNAME）
'**********************************************************
Public Class clsSname
    Inherits clsMaster

    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mstrNM As String
        Public mdecVALUE1 As Decimal
    End Structure

    ''' <summary>
    ''' Element 0 of this one-element array is both the lookup key (KAISYA, MAIN, SUB) and the slot
    ''' that receives NM and VALUE1.
    ''' </summary>
    Public mudtSNAME(0) As udtSNAME

    ''' <summary>
    ''' Only the first matching row is read. With no row the method returns False and NM and VALUE1
    ''' keep their old values.
    ''' </summary>
    Public Function fncその他名_get() As Boolean
        Using cmd As New MySqlCommand("SELECT NM, VALUE1 FROM SNAME WHERE KAISYA = @KAISYA AND MAIN = @MAIN AND SUB = @SUB", mcnnMate)
            cmd.Parameters.AddWithValue("@KAISYA", mudtSNAME(0).mintKAISYA)
            cmd.Parameters.AddWithValue("@MAIN", mudtSNAME(0).mintMAIN)
            cmd.Parameters.AddWithValue("@SUB", mudtSNAME(0).mlngSUB)
            Using rdr = cmd.ExecuteReader()
                If Not rdr.Read() Then Return False
                ' Concatenating with an empty string turns a NULL name into an empty string.
                ' VALUE1 has no such guard, so a NULL there makes the conversion throw.
                mudtSNAME(0).mstrNM = Trim(rdr("NM") & "")
                mudtSNAME(0).mdecVALUE1 = rdr("VALUE1")
                Return True
            End Using
        End Using
    End Function
End Class

'**********************************************************
'　　システムマスタ（SYSTM）期首月・締日
'**********************************************************
Public Class clsSystm
    Inherits clsMaster

    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHAJIME As Integer
        Public mintSIME As Integer
    End Structure

    Public mudtSYSTM(0) As udtSYSTM

    ''' <summary>
    ''' ReDim gives a fresh array, so KAISYA also falls back to 0 and must be set again before
    ''' fncシステム_get.
    ''' </summary>
    Public Sub subシステム_Clear_All()
        ReDim mudtSYSTM(0)
    End Sub

    ''' <summary>
    ''' This follows the SNAME pattern: the key KAISYA is read from element 0 and HAJIME and SIME
    ''' are written back into it. With no row the method returns False and the old values stay.
    ''' </summary>
    Public Function fncシステム_get() As Boolean
        Using cmd As New MySqlCommand("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = @KAISYA", mcnnMate)
            cmd.Parameters.AddWithValue("@KAISYA", mudtSYSTM(0).mintKAISYA)
            Using rdr = cmd.ExecuteReader()
                If Not rdr.Read() Then Return False
                mudtSYSTM(0).mintHAJIME = rdr("HAJIME")
                mudtSYSTM(0).mintSIME = rdr("SIME")
                Return True
            End Using
        End Using
    End Function
End Class

'**********************************************************
'　　顧客マスタ（KMF）
'**********************************************************
Public Class clsKMF
    Inherits clsMaster

    Public mintKaisya As Integer

    '****************************************************************************************
    ' 機能      : 締日指定の売掛対象得意先（親の範囲・締日で、その親の全得意先）
    '****************************************************************************************
    Public Function Fnc顧客売掛範囲取得_H0910QF(ByVal dtb As DataTable, ByVal lngFrom As Long, ByVal lngTo As Long, ByVal intSime As Integer) As Boolean
        ' A is the parent customer, chosen by CCD range and closing day SIME1, with KAKFLG 0 and
        ' DELDATE 0. B is every customer whose parent code equals A.CD, where a NULL or 0 UOYACD
        ' counts as the customer's own CD. A parent therefore also returns itself. For example, B
        ' with CD 120 and UOYACD 100 gives TOKUI 120 and OYACD 100.
        Dim strSQL As String = " SELECT NVL(B.CD, 0) AS TOKUI, NVL(B.NM, ' ') AS NM " &
            "   , DECODE(NVL(B.UOYACD, 0), 0, NVL(B.CD, 0), NVL(B.UOYACD, 0)) AS OYACD " &
            "   FROM KMF A INNER JOIN KMF B " &
            "     ON (B.KAISYA = A.KAISYA AND DECODE(NVL(B.UOYACD, 0), 0, B.CD, NVL(B.UOYACD, 0)) = A.CD) " &
            " WHERE A.KAISYA = @KAISYA AND A.CCD BETWEEN @FROM AND @TO AND A.SIME1 = @SIME " &
            "   AND A.KAKFLG = 0 AND A.DELDATE = 0 ORDER BY TOKUI "
        Try
            Using cmd As New MySqlCommand(strSQL, mcnnMate)
                cmd.Parameters.AddWithValue("@KAISYA", mintKaisya)
                cmd.Parameters.AddWithValue("@FROM", lngFrom)
                cmd.Parameters.AddWithValue("@TO", lngTo)
                cmd.Parameters.AddWithValue("@SIME", intSime)
                Using adp As New MySqlDataAdapter(cmd)
                    ' Fill adds to any rows already in dtb, so the caller clears it first for a
                    ' fresh result.
                    adp.Fill(dtb)
                End Using
            End Using
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function
End Class

'**********************************************************
'　　日付管理（締日による年月度の範囲）
'**********************************************************
Public Class cls日付管理
    Public mint期首, mint締日, mintStart年月度, mintEnd年月度 As Integer
    Public mintStart月日付, mintEnd月日付 As Integer

    Public Function Fnc年月範囲取得() As Boolean
        ' With closing day 20, the range runs from the 21st of the month before the start month to
        ' the 20th of the end month. The start month's first day goes back one month, plus 20
        ' days. With 0 or 29 to 31, the range runs from the 1st of the start month to the last day
        ' of the end month.
        Dim dtmStart As Date = DateSerial(mintStart年月度 \ 100, mintStart年月度 Mod 100, 1)
        Dim dtmEnd As Date = DateSerial(mintEnd年月度 \ 100, mintEnd年月度 Mod 100, 1)
        If mint締日 < 1 OrElse mint締日 > 28 Then
            '月末締め
            dtmEnd = dtmEnd.AddMonths(1).AddDays(-1)
        Else
            dtmStart = dtmStart.AddMonths(-1).AddDays(mint締日)
            dtmEnd = dtmEnd.AddDays(mint締日 - 1)
        End If
        ' The yyyyMMdd strings become Integers through Option Strict Off conversion, and eight
        ' digits stay below the Integer maximum.
        mintStart月日付 = dtmStart.ToString("yyyyMMdd")
        mintEnd月日付 = dtmEnd.ToString("yyyyMMdd")
        Return True
    End Function
End Class
