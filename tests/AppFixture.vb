Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Reflection
Imports MySqlConnector

' Starts the program the way Sub Main does, up to the point where Shown opens the dialog: Load
' (settings, database, names, screen definition) and the hand-over of the definition and the
' dialog's events. The tests then drive the form's own handlers on the dialog that is not shown.
Public Class AppFixture
    Public Form As ReceivablesReportForm
    Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory

    Public Sub New()
        File.Delete(Path.Combine(Dir, "INI", "H0932QF_売掛管理表.xml"))
        Start()
    End Sub

    Public Sub Start()
        If gobjCommDB Is Nothing Then
            gobjCommDB = New cls共通
            gFrmプリント範囲 = New Frmプリント範囲
            gFrm買掛売掛明細 = New Frm買掛売掛明細
            gobjKMF = New clsKMF
            gobjSname = New clsSname
            gobjSystm = New clsSystm
            gobjTenpo = New clsMaster : gobjBumon = New clsMaster : gobjSyohn = New clsMaster : gobjTaxMF = New clsMaster
            gobjURTZ = New clsMaster : gobjURTZ配列 = New clsMaster : gobjKMF配列 = New clsMaster : gFrmMs_Get = New clsMaster
            gdtbMain = New DataTable
            gdtbTokui = New DataTable
        End If
        Form = New ReceivablesReportForm
        CallPrivate(Form, "mFrmH0932QF_Load", Nothing, EventArgs.Empty)
        With gFrmプリント範囲
            AddHandler .Frmプリント範囲_Txtchg, AddressOf Form.gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf Form.gFrmプリント範囲_Chk1Chg
            .gudtCommandData = gudtCommandData
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            .gudt項目Data = gudt項目Data
            .mstr画面定義_File = Form.GetType().GetField("mstr画面定義_File", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Form)
            gHeaderTitle = RTrim(gudt項目Data(0).mstrMemo1)
            CallPrivate(gFrmプリント範囲, "subTenpo_Get")
        End With
    End Sub

    Public Shared Function CallPrivate(ByVal obj As Object, ByVal strName As String, ByVal ParamArray objArgs() As Object) As Object
        Return obj.GetType().GetMethod(strName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(obj, objArgs)
    End Function

    ' Runs SQL statements on the program's own connection.
    Public Shared Sub Exec(ByVal ParamArray strSQL() As String)
        For Each strOne In strSQL
            Using cmd As New MySqlCommand(strOne, gobjCommDB.mcnnMate)
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ' Runs act and closes every message box it shows, returning their texts.
    Public Shared Function MessagesOf(ByVal act As Action) As List(Of String)
        Dim lstMsg As New List(Of String)
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     For Each frm As Form In New ArrayList(Application.OpenForms)
                                         If frm.GetType().Name = "MessageBoxForm" Then
                                             lstMsg.Add(frm.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm))
                                             frm.Close()
                                         End If
                                     Next
                                 End Sub
            tmr.Start()
            act()
        End Using
        Return lstMsg
    End Function
End Class

<CollectionDefinition("App")>
Public Class AppCollection
    Implements ICollectionFixture(Of AppFixture)
End Class
