Option Strict Off
Option Explicit On
Imports System.Drawing.Printing
Imports System.IO

'**********************************************************
'　　売掛管理表 設定（帳票のプリンター）
'　　選んだプリンターを画面定義ファイルの Xmlプリンター に保存する
'**********************************************************
Public Class FrmH0932QF_設定
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filled in the constructor with the printers installed on this machine; the row selected when
    ''' 保存 is pressed is the one written to the definition file.
    ''' </summary>
    Private lstPrinter As New ListBox With {.Bounds = New Rectangle(12, 12, 376, 200)}
    Private btnOK As New Button With {.Text = "保存", .Bounds = New Rectangle(196, 224, 90, 30)}
    Private btnCancel As New Button With {.Text = "中止", .Bounds = New Rectangle(298, 224, 90, 30)}

    Public Sub New()
        MyBase.New()
        Me.Text = "設定　帳票のプリンター"
        Me.ClientSize = New Size(400, 266)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Controls.AddRange({lstPrinter, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        For Each strPrinter As String In PrinterSettings.InstalledPrinters
            lstPrinter.Items.Add(strPrinter)
        Next
        ' Preselects the printer currently in use; when that name is not among the installed
        ' printers, no row is selected.
        lstPrinter.SelectedItem = gstrPrinterNm
        AddHandler btnOK.Click, Sub()
                                    ' With no row selected nothing is written; the dialog closes
                                    ' in both cases.
                                    If lstPrinter.SelectedIndex >= 0 Then subプリンター保存(lstPrinter.SelectedItem)
                                    Me.Close()
                                End Sub
        AddHandler btnCancel.Click, Sub() Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the whole screen definition, changes only its printer field and writes it back in the
    ''' same Shift_JIS encoding, so every other setting in the file is kept.
    ''' </summary>
    Private Sub subプリンター保存(ByVal strPrinter As String)
        Dim Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(ReceivablesReportForm.XmlData))
        Dim strFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        ' With system type 1 and a copy of the definition in the system folder, that copy is both
        ' read and rewritten instead of the one under the application path.
        If gobjCommDB.gintSYS_TYPE = 1 AndAlso File.Exists(gobjCommDB.mstrSYSTEM_DIR & gFrmプリント範囲.mstr画面定義_File) Then
            strFile = gobjCommDB.mstrSYSTEM_DIR & gFrmプリント範囲.mstr画面定義_File
        End If
        Dim udtXml As ReceivablesReportForm.XmlData
        Using sr As New StreamReader(strFile, Shift_JIS)
            udtXml = serializer.Deserialize(sr)
        End Using
        udtXml.Xmlプリンター = strPrinter
        ' False overwrites the file rather than appending, so the new serialized content replaces
        ' the old.
        Using sw As New StreamWriter(strFile, False, Shift_JIS)
            serializer.Serialize(sw, udtXml)
        End Using
        ' Updates the in-memory name and header slot 11 as well, so the running screen shows the
        ' new printer without reloading the file.
        gstrPrinterNm = strPrinter
        gFrmプリント範囲.CntHP.mcntHP_NAME(11) = strPrinter
        gFrmプリント範囲.CntHP.mcntHP_Disp()
    End Sub

End Class
