Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Reflection
Imports MySqlConnector

'**********************************************************
'　　共通処理（初期設定・データベース・メッセージ・ファイル書出し）
'**********************************************************
Public Class cls共通

    Private ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' One serializer serves both reading and writing. Dim fields of a Structure are Public, so
    ''' every XmlIniData field is written as an element.
    ''' </summary>
    Private ReadOnly serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlIniData))
    ''' <summary>
    ''' Only pfc共通開始 sets this, so it must run before subXML初期設定_WRITE or psb共通終了.
    ''' </summary>
    Private mstrIni_File As String

    '**********************************************************
    '　　初期設定XMLデータ定義体
    '**********************************************************
    Public Structure XmlIniData
        ''' <summary>
        ''' Every setting is text, and the reader converts numbers, as pfc共通開始 does for XmlSYS_TYPE
        ''' with Val.
        ''' </summary>
        Dim Xml会社, Xml店舗, Xml名称, Xml端末, Xml端末名称, Xml担当者, Xml複数起動, Xmlオラクル As String
        Dim XmlCSV_READ_PATH, XmlCSV_READ_PATHLast, XmlCSV_READ_Last As String
        Dim XmlCSV_WRITE_PATH, XmlCSV_WRITE_PATHLast, XmlCSV_WRITE_Last As String
        Dim XmlEXCEL_PATH, XmlPDF_PATH, XmlLOG_PATH, XmlLOG As String
        Dim Xml端末Level, Xml担当Level, XmlメンテMode, Xml実行チェック, XmlSuperPassWord, XmlPrintNo As String
        Dim Xml検索, Xml処理店舗, Xmlプリンター, Xml週開始曜日, XmlSYS_TYPE, XmlSYSTEM_DIR As String
    End Structure

    Public Xml初期設定 As New XmlIniData
    Public mstrPATH As String
    Public gintSYS_TYPE As Integer
    Public mstrSYSTEM_DIR As String = ""

    Public mcnnMate As MySqlConnection
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String = ""

    'ファイル書出し
    Public mstrCSV_Write_Title, mstrCSV_Write_Path, mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter, mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String = ""
    Public mintCSV_Write_Status As Integer

    '****************************************************************************************
    ' 機能      : 共通開始（初期設定XML読込み）
    ' 返り      : True 正常　False 初期設定ファイルなし・読込み不可
    '****************************************************************************************
    Public Function pfc共通開始(ByVal frm As Form) As Boolean
        mstrIni_File = mstrPATH & "\INI\初期設定.xml"
        ' The file read is mstrPATH followed by \INI\初期設定.xml, so mstrPATH must be set first. A
        ' missing file returns False without touching Xml初期設定, and malformed XML is caught below
        ' with the same result.
        If Not File.Exists(mstrIni_File) Then Return False
        Try
            Using sr As New StreamReader(mstrIni_File, Shift_JIS)
                Xml初期設定 = CType(serializer.Deserialize(sr), XmlIniData)
            End Using
            ' Val gives 0 for missing or non-numeric text. Concatenating with an empty string
            ' turns a missing directory element into an empty string.
            gintSYS_TYPE = Val(Xml初期設定.XmlSYS_TYPE)
            mstrSYSTEM_DIR = Xml初期設定.XmlSYSTEM_DIR & ""
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Sub subXML初期設定_WRITE()
        ' This overwrites the whole file with the current settings. No error is caught here, so a
        ' failure reaches the caller.
        Using sw As New StreamWriter(mstrIni_File, False, Shift_JIS)
            serializer.Serialize(sw, Xml初期設定)
        End Using
    End Sub

    '****************************************************************************************
    ' 機能      : 共通終了（初期設定XML書込み）
    '****************************************************************************************
    Public Sub psb共通終了()
        subXML初期設定_WRITE()
    End Sub

    '****************************************************************************************
    ' 機能      : データベース接続（同じ接続オブジェクトを開き直す）
    '****************************************************************************************
    Public Function pfcDBOpen() As Boolean
        Try
            If mcnnMate Is Nothing Then mcnnMate = New MySqlConnection
            ' ConnectionString may only change while the connection is closed, so an open one is
            ' closed first. Calling again therefore reconnects with the current Xmlオラクル text. Any
            ' failure gives False and the reason is discarded.
            If mcnnMate.State <> ConnectionState.Closed Then mcnnMate.Close()
            mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
            mcnnMate.Open()
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The time comes from the database server, not the local clock, and is split into two
    ''' integers. A leading zero is lost, so 09:05:03 is stored as 90503. No error is caught.
    ''' </summary>
    Public Sub pfcGetSysdate()
        Dim dtmNow As Date
        Using cmd As New MySqlCommand("SELECT SYSDATE FROM DUAL", mcnnMate)
            dtmNow = CDate(cmd.ExecuteScalar())
        End Using
        mintSYSDATE = dtmNow.ToString("yyyyMMdd")
        mintSYSDATE_Time = dtmNow.ToString("HHmmss")
    End Sub

    '****************************************************************************************
    ' 機能      : メッセージ取得（MSGNO from～to の最初の文言を mstrMsg_1 へ）
    '****************************************************************************************
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        Try
            ' ExecuteScalar returns the first column of the first row, so with ORDER BY it gets
            ' the lowest MSGNO in range. An empty range or NULL text returns False and leaves
            ' mstrMsg_1 unchanged.
            Using cmd As New MySqlCommand("SELECT MSG1 FROM MSG WHERE MSGNO BETWEEN @FROM AND @TO ORDER BY MSGNO", mcnnMate)
                cmd.Parameters.AddWithValue("@FROM", intFrom)
                cmd.Parameters.AddWithValue("@TO", intTo)
                Dim objMsg As Object = cmd.ExecuteScalar()
                If objMsg Is Nothing OrElse IsDBNull(objMsg) Then Return False
                mstrMsg_1 = CStr(objMsg)
                Return True
            End Using
        Catch
            Return False
        End Try
    End Function

    '****************************************************************************************
    ' 機能      : 書出しファイル選択
    ' 備考      : mintCSV_Write_Status 0 選択　1 中止　2 拡張子違い　9 エラー
    '****************************************************************************************
    Public Sub pfcCSV_Write_Main()
        Try
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = mstrCSV_Write_Path
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                ' An existing file is accepted silently, and pfcCSV_Write_Item with blnAppend
                ' False then replaces it.
                dlg.OverwritePrompt = False
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                ElseIf Not dlg.FileName.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
                    mintCSV_Write_Status = 2
                Else
                    mstrCSV_Write_File_Name = dlg.FileName
                    mstrCSV_Write_Path = Path.GetDirectoryName(dlg.FileName)
                    mintCSV_Write_Status = 0
                End If
            End Using
        Catch
            mintCSV_Write_Status = 9
        End Try
    End Sub

    'strText に行末を付けて書く（行末で終わる時は付け足さない）
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strText As String) As Boolean
        Try
            ' Each call opens and closes the file. A first call with blnAppend False truncates it,
            ' and later calls with True add lines, all in Shift_JIS. A null strText throws inside
            ' the Try and gives False.
            Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                sw.Write(If(strText.EndsWith(vbNewLine), strText, strText & vbNewLine))
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    '**********************************************************
    '　　問合せ結果を列名と同じ名前のプロパティへ
    '**********************************************************
    Public Class DbHelper
        Private ReadOnly mobjCommDB As cls共通

        Public Sub New(ByVal objCommDB As cls共通)
            mobjCommDB = objCommDB
        End Sub

        Public Function ExecuteQuery(Of T As New)(ByVal strSQL As String) As List(Of T)
            Dim lstResult As New List(Of T)
            ' strSQL runs as given, without parameters, on the connection of the cls共通 passed to
            ' the constructor, which must already be open.
            Using cmd As New MySqlCommand(strSQL, mobjCommDB.mcnnMate)
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        ' Holding the item as Object keeps one boxed instance, so SetValue changes
                        ' it even when T is a Structure. CType unboxes it when it is added to the
                        ' list.
                        Dim objItem As Object = New T
                        For intI As Integer = 0 To rdr.FieldCount - 1
                            ' GetProperty matches the column name case-sensitively, and unmatched
                            ' columns are skipped. NULLs leave the property at its default, and
                            ' the property type must be one Convert.ChangeType can produce.
                            Dim prp As PropertyInfo = GetType(T).GetProperty(rdr.GetName(intI))
                            If prp IsNot Nothing AndAlso Not rdr.IsDBNull(intI) Then
                                prp.SetValue(objItem, Convert.ChangeType(rdr.GetValue(intI), prp.PropertyType))
                            End If
                        Next
                        lstResult.Add(CType(objItem, T))
                    End While
                End Using
            End Using
            Return lstResult
        End Function
    End Class

End Class
