Option Strict Off
Option Explicit On
Imports System.Globalization
Imports MySqlConnector

'**********************************************************
'　　プリント範囲（印刷条件入力画面）
'　　画面定義（項目・チェック・ラジオ）から画面を作り、入力と
'　　ファンクションキーをイベントで呼出し元へ返す
'**********************************************************
Public Class Frmプリント範囲
    Inherits System.Windows.Forms.Form

    ' e = 項目 × 2 − 1（From）、項目 × 2（To）、キー番号、選択肢番号
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    ''' <summary>
    ''' TxtIn is raised when a box gets focus, with its e number; Txtchg is raised only after a
    ''' changed value passes the input check.
    ''' </summary>
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)
    Public Event Frmプリント範囲_ShownGo()

    ''' <summary>
    ''' Items use indexes 1-15; element 0 is not laid out, but its mintHome picks the item that gets
    ''' focus when the screen is shown.
    ''' </summary>
    Public gudt項目Data(15) As udt項目Data
    ''' <summary>
    ''' Only elements 1-2 of the check definitions and 1-3 of the radio definitions are read when
    ''' the screen is built.
    ''' </summary>
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudtCommandData(5) As udtCommandData
    ''' <summary>
    ''' Indexed 1-24 by key number; a key whose flag is False is ignored both from the keyboard and
    ''' from the panel buttons.
    ''' </summary>
    Public Fkey(24) As Boolean
    ''' <summary>
    ''' Set when the last input check failed and cleared when a changed value passes.
    ''' </summary>
    Public mblnERR_On As Boolean
    ''' <summary>
    ''' While True, fnc入力確定 accepts any text without checking or raising Txtchg; this form sets it
    ''' before raising Frmプリント範囲_Out and clears it itself only after Shift+F1.
    ''' </summary>
    Public mblnChk_Cancel As Boolean
    Public glngIni担当者 As Long
    Public mcnnMate As MySqlConnection
    Public gobjCommDB As cls共通
    Public mstr画面定義_File As String
    Public gdtbTenpo As New DataTable

    Public CntFP As New CntFP
    Public CntHP As New CntHP
    ''' <summary>
    ''' Named shortcuts to some of the generic item boxes, assigned in the constructor.
    ''' </summary>
    Public txt店舗From, txt店舗To, txt年月From, txt日付From, txt日付To, txt得意先From, txt得意先To, txtレポートFrom As NnsTextBox.NnsTextBox
    Public cbo店舗From, cbo店舗To, cbo日付From, cbo日付To As New ComboBox
    Public lbl店舗NmFrom, lbl店舗NmTo As New Label
    Public lbl店舗から, lbl得意先 As Label
    Public chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6 As New CheckBox
    Public chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6 As New CheckBox

    ''' <summary>
    ''' Index 1-15 matches the item number; element 0 is left unused.
    ''' </summary>
    Private mtxtFrom(15), mtxtTo(15) As NnsTextBox.NnsTextBox
    Private mlbl項目(15), mlblから(15) As Label
    Private mgbx(5) As GroupBox                   '1-2 チェック　3-5 ラジオ1-3
    ''' <summary>
    ''' First index is the group 1-5 of mgbx, second the choice 1-6.
    ''' </summary>
    Private mbtn選択(5, 6) As ButtonBase
    Private mstr入力前(31) As String                    '入力開始時の値（e 別）

    Public Sub New()
        MyBase.New()
        Me.Text = "売掛管理表"
        Me.ClientSize = New Size(840, 560)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.KeyPreview = True
        Me.MaximizeBox = False
        CntHP.Dock = DockStyle.Top
        CntFP.Dock = DockStyle.Bottom
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)
        AddHandler CntFP.FP_Click, AddressOf sub機能キー

        ' Each item gets e numbers by its position: item 3 has From e = 5 and To e = 6, which is
        ' the value carried by the box Tag and the events.
        For intI As Integer = 1 To 15
            mlbl項目(intI) = New Label With {.AutoSize = False, .Size = New Size(190, 20), .TextAlign = ContentAlignment.MiddleRight, .Visible = False}
            mlblから(intI) = New Label With {.Text = "～", .AutoSize = True, .Visible = False}
            mtxtFrom(intI) = fnc入力Box(intI * 2 - 1)
            mtxtTo(intI) = fnc入力Box(intI * 2)
            Me.Controls.AddRange({mlbl項目(intI), mlblから(intI), mtxtFrom(intI), mtxtTo(intI)})
        Next
        ' The shortcuts rely on fixed item numbers: 1 shop, 2 year-month, 3 date, 10 customer, 14
        ' report.
        txt店舗From = mtxtFrom(1) : txt店舗To = mtxtTo(1) : lbl店舗から = mlblから(1)
        txt年月From = mtxtFrom(2)
        txt日付From = mtxtFrom(3) : txt日付To = mtxtTo(3)
        txt得意先From = mtxtFrom(10) : txt得意先To = mtxtTo(10) : lbl得意先 = mlbl項目(10)
        txtレポートFrom = mtxtFrom(14)
        ' Keeps the shop-name label in step with the code typed; empty or non-numeric text gives
        ' Val 0, so the lookup runs for code 0.
        AddHandler txt店舗From.TextChanged, Sub() lbl店舗NmFrom.Text = fncTenpo_Nm_Get(Val(txt店舗From.Text))
        AddHandler txt店舗To.TextChanged, Sub() lbl店舗NmTo.Text = fncTenpo_Nm_Get(Val(txt店舗To.Text))
        ' The four combos start hidden and out of the tab order; Load shows the shop combos, while
        ' the date combos are only positioned.
        For Each cbo In {cbo店舗From, cbo店舗To, cbo日付From, cbo日付To}
            cbo.DropDownStyle = ComboBoxStyle.DropDownList
            cbo.Visible = False
            cbo.TabStop = False
            Me.Controls.Add(cbo)
        Next
        ' Picking a shop writes its code into the matching box, which also refreshes the name
        ' label through TextChanged.
        AddHandler cbo店舗From.SelectedIndexChanged, Sub() sub店舗選択(cbo店舗From, txt店舗From)
        AddHandler cbo店舗To.SelectedIndexChanged, Sub() sub店舗選択(cbo店舗To, txt店舗To)
        lbl店舗NmFrom.AutoSize = True : lbl店舗NmTo.AutoSize = True
        Me.Controls.AddRange({lbl店舗NmFrom, lbl店舗NmTo})

        ' The twelve public check boxes fill groups 1 and 2 in order (chk2_3 becomes group 2,
        ' choice 3); groups 3-5 get new radio buttons.
        Dim chkAll() As CheckBox = {chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6, chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6}
        For intG As Integer = 1 To 5
            mgbx(intG) = New GroupBox With {.Visible = False}
            For intK As Integer = 1 To 6
                If intG <= 2 Then
                    mbtn選択(intG, intK) = chkAll((intG - 1) * 6 + intK - 1)
                Else
                    mbtn選択(intG, intK) = New RadioButton
                End If
                ' Tag packs group and choice, e.g. group 4 choice 3 gives 43, which sub選択変更 splits
                ' back with \ 10 and Mod 10.
                mbtn選択(intG, intK).Tag = intG * 10 + intK
                mbtn選択(intG, intK).AutoSize = True
                mbtn選択(intG, intK).Visible = False
                If intG <= 2 Then
                    AddHandler CType(mbtn選択(intG, intK), CheckBox).CheckedChanged, AddressOf sub選択変更
                Else
                    AddHandler CType(mbtn選択(intG, intK), RadioButton).CheckedChanged, AddressOf sub選択変更
                End If
                mgbx(intG).Controls.Add(mbtn選択(intG, intK))
            Next
            Me.Controls.Add(mgbx(intG))
        Next
    End Sub

    Private Function fnc入力Box(ByVal intE As Integer) As NnsTextBox.NnsTextBox
        Dim txt As New NnsTextBox.NnsTextBox With {.Tag = intE, .Visible = False, .ImeMode = ImeMode.Disable}
        AddHandler txt.Enter, AddressOf sub入力Enter
        AddHandler txt.KeyDown, AddressOf sub入力KeyDown
        AddHandler txt.Validating, AddressOf sub入力Validating
        Return txt
    End Function

    '****************************************************************************************
    ' 機能      : 画面作成（画面定義から）
    '****************************************************************************************
    Private Sub Frmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        glngIni担当者 = ModGlobal.glngIni担当者
        'この画面の表示中に呼出し元（主画面）が閉じたらアプリケーションを終える
        If Application.OpenForms.Count > 0 AndAlso Application.OpenForms(0) IsNot Me Then
            AddHandler Application.OpenForms(0).FormClosed, Sub() Application.Exit()
        End If
        ' Shops are read before the items are filled, so the combos are populated and the
        ' TextChanged name lookups find rows when the initial values are set below.
        subTenpo_Get()
        For intI As Integer = 1 To 15
            With gudt項目Data(intI)
                Dim blnUse As Boolean = (.mintFlag = 1)
                mlbl項目(intI).Visible = blnUse
                mtxtFrom(intI).Visible = blnUse
                mtxtTo(intI).Visible = blnUse AndAlso .mintToTxtFlag = 1
                mlblから(intI).Visible = mtxtTo(intI).Visible
                If Not blnUse Then Continue For
                ' Box width grows with the allowed byte count: 8 bytes gives 8 * 9 + 16 = 88
                ' pixels, while 2 bytes gives 34 and is raised to the 40 minimum.
                Dim intW As Integer = Math.Max(40, .mintNnsMaxByte * 9 + 16)
                ' Item 1 leaves 130 extra pixels after its From box for the shop name: with PosX
                ' 300 and width 40 the "～" sits at 474 and the To box at 496.
                Dim intX As Integer = .mintPosX + intW + If(intI = 1, 130, 4)
                mlbl項目(intI).Text = Trim(.mstrName)
                mlbl項目(intI).Location = New Point(.mintPosX - 200, .mintPosY)
                mtxtFrom(intI).Bounds = New Rectangle(.mintPosX, .mintPosY, intW, 20)
                mlblから(intI).Location = New Point(intX, .mintPosY + 3)
                mtxtTo(intI).Bounds = New Rectangle(intX + 22, .mintPosY, intW, 20)
                ' TabIndex is mintIndex * 2 for From and + 1 for To, so tabbing follows the
                ' definition order and From always comes before To.
                mtxtFrom(intI).TabIndex = .mintIndex * 2
                mtxtTo(intI).TabIndex = .mintIndex * 2 + 1
                ' At least 10 characters are allowed, so a date in yyyy/MM/dd form always fits.
                mtxtFrom(intI).MaxLength = Math.Max(.mintNnsMaxByte, 10)
                mtxtTo(intI).MaxLength = mtxtFrom(intI).MaxLength
                mtxtFrom(intI).Text = fnc初期値(intI, .mlngInitFrom)
                mtxtTo(intI).Text = fnc初期値(intI, .mlngInitTo)
                ' Stores the initial text as the baseline, so leaving an untouched box raises no
                ' check and no Txtchg.
                mstr入力前(intI * 2 - 1) = mtxtFrom(intI).Text
                mstr入力前(intI * 2) = mtxtTo(intI).Text
            End With
        Next
        '店舗名・店舗選択
        lbl店舗NmFrom.Location = New Point(txt店舗From.Right + 4, txt店舗From.Top + 3)
        lbl店舗NmTo.Location = New Point(txt店舗To.Right + 4, txt店舗To.Top + 3)
        cbo店舗From.Bounds = New Rectangle(txt店舗From.Left, txt店舗From.Bottom + 2, 170, 20)
        cbo店舗To.Bounds = New Rectangle(txt店舗To.Left, txt店舗To.Bottom + 2, 170, 20)
        ' The From shop combo appears whenever item 1 is used; the To combo only when the To box
        ' is shown.
        cbo店舗From.Visible = gudt項目Data(1).mintFlag = 1
        cbo店舗To.Visible = txt店舗To.Visible
        cbo日付From.Bounds = New Rectangle(txt日付From.Left, txt日付From.Bottom + 2, txt日付From.Width, 20)
        cbo日付To.Bounds = New Rectangle(txt日付To.Left, txt日付To.Bottom + 2, txt日付To.Width, 20)

        'チェックボックス 1-2、ラジオボックス 1-3
        For intG As Integer = 1 To 5
            ' Definition fields are read by name through fnc定義, so each string built below must
            ' match a public field name of the structure exactly, or the lookup fails at run time.
            Dim objData As Object = If(intG <= 2, gudtチェックボックス項目Data(intG), gudtラジオボックス項目Data(intG - 2))
            mgbx(intG).Visible = (fnc定義(objData, "mintFlag") = 1)
            If Not mgbx(intG).Visible Then Continue For
            mgbx(intG).Text = Trim(fnc定義(objData, "mstrGbxNm"))
            mgbx(intG).Bounds = New Rectangle(fnc定義(objData, "mintLocationX"), fnc定義(objData, "mintLocationY"),
                fnc定義(objData, "mintSizeWidth"), fnc定義(objData, "mintSizeHeight"))
            For intK As Integer = 1 To 6
                Dim btn As Object = mbtn選択(intG, intK)
                ' Late-bound through Object with Option Strict Off, so the same code drives both
                ' CheckBox and RadioButton.
                btn.Visible = fnc定義(objData, "mblnchkNm" & intK & "Flag")
                btn.Text = Trim(fnc定義(objData, "mstrchkNm" & intK))
                btn.Location = New Point(fnc定義(objData, "mintchkNm" & intK & "_X"), fnc定義(objData, "mintchkNm" & intK & "_Y"))
                ' Only ever sets Checked to True; since the handlers are already attached, this
                ' raises the matching Chk/Rbn event during Load.
                If fnc定義(objData, "mblnchkNm" & intK & "_Chk") Then btn.Checked = True
            Next
        Next
    End Sub

    Private Sub Frmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' A home item outside 1-15 leaves focus where the form puts it by default.
        Dim intHome As Integer = gudt項目Data(0).mintHome
        If intHome >= 1 AndAlso intHome <= 15 Then mtxtFrom(intHome).Focus()
        RaiseEvent Frmプリント範囲_ShownGo()
    End Sub

    Private Shared Function fnc定義(ByVal objData As Object, ByVal strName As String) As Object
        ' Reads a public field by reflection and returns it boxed; callers convert it implicitly.
        Return objData.GetType().GetField(strName).GetValue(objData)
    End Function

    '年月・日付項目（mintNoteFlag 2）の 0 は本日
    Private Function fnc初期値(ByVal intI As Integer, ByVal lngValue As Long) As String
        ' Items with mintNoteFlag 2 show dates: item 2 as year-month, others as full date, e.g.
        ' 20240315 becomes "2024/03/15" and 202403 becomes "2024/03"; any other item shows the
        ' plain number.
        If gudt項目Data(intI).mintNoteFlag <> 2 Then Return Format(lngValue, "0")
        If intI = 2 Then Return If(lngValue = 0, Now.ToString("yyyy/MM"), Format(lngValue, "0000/00"))
        Return If(lngValue = 0, Now.ToString("yyyy/MM/dd"), Format(lngValue, "0000/00/00"))
    End Function

    '****************************************************************************************
    ' 機能      : 入力（Enter で次項目、確定時にチェックして Txtchg）
    '****************************************************************************************
    Private Sub sub入力Enter(ByVal sender As Object, ByVal e As EventArgs)
        ' The Tag holds the e number; (e + 1) \ 2 turns both 5 and 6 back into item 3 for the
        ' guide message below.
        Dim intE As Integer = sender.Tag
        ' Remembers the text at entry, so only a real change triggers the check and Txtchg.
        mstr入力前(intE) = sender.Text
        sender.SelectAll()
        CntFP.mcntFPstrMsg = Trim(gudt項目Data((intE + 1) \ 2).mstrMemo1)
        CntFP.cntsubFP_Disp(5)
        RaiseEvent Frmプリント範囲_TxtIn(intE)
    End Sub

    Private Sub sub入力KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode <> Keys.Enter Then Exit Sub
        ' The key is consumed here, so Enter neither beeps nor reaches the box as a character.
        e.SuppressKeyPress = True
        ' Moves on only when the value passed and no Txtchg handler moved focus elsewhere.
        If fnc入力確定(sender) AndAlso Me.ActiveControl Is sender Then
            ' Forward, tab stops only, not into nested containers, wrapping past the last box.
            Me.SelectNextControl(sender, True, True, False, True)
        End If
    End Sub

    Private Sub sub入力Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Cancelling keeps focus in the box until its value passes.
        If Not fnc入力確定(sender) Then e.Cancel = True
    End Sub

    Public Function fnc入力確定(ByVal txt As NnsTextBox.NnsTextBox) As Boolean
        ' Unchanged text passes at once, so leaving a box right after Enter already confirmed it
        ' neither rechecks nor raises Txtchg a second time.
        If mblnChk_Cancel OrElse txt.Text = mstr入力前(txt.Tag) Then Return True
        Dim strMsg As String = fnc入力チェック(txt)
        If strMsg <> "" Then
            mblnERR_On = True
            CntFP.mcntFPstrMsg = strMsg
            CntFP.cntsubFP_Disp(5)
            txt.SelectAll()
            Return False
        End If
        mblnERR_On = False
        ' The baseline is updated before raising the event, so a second call for the same text
        ' returns early.
        mstr入力前(txt.Tag) = txt.Text
        RaiseEvent Frmプリント範囲_Txtchg(txt.Tag)
        Return True
    End Function

    Private Function fnc入力チェック(ByVal txt As NnsTextBox.NnsTextBox) As String
        Dim intI As Integer = (txt.Tag + 1) \ 2
        Dim dtm As Date
        Dim strText As String = Trim(txt.Text)
        If gudt項目Data(intI).mintNoteFlag = 2 Then
            ' Both slashed and unslashed forms are accepted and rewritten to the slashed form,
            ' e.g. "20240315" becomes "2024/03/15".
            Dim strFmt() As String = If(intI = 2, {"yyyy/MM", "yyyyMM"}, {"yyyy/MM/dd", "yyyyMMdd"})
            If Not Date.TryParseExact(strText, strFmt, CultureInfo.InvariantCulture, DateTimeStyles.None, dtm) Then
                Return If(intI = 2, "年月は yyyy/MM で入力してください。", "日付は yyyy/MM/dd で入力してください。")
            End If
            txt.Text = dtm.ToString(strFmt(0), CultureInfo.InvariantCulture)
        ElseIf strText = "" OrElse strText Like "*[!0-9]*" Then
            Return "数字で入力してください。"
        End If
        ' Copying runs before the range test, so a From value copied into To always satisfies From
        ' ≦ To.
        subTo複写(txt)
        '範囲（From ≦ To）
        If gudt項目Data(intI).mintToTxtFlag = 1 AndAlso (Not Me.Visible OrElse mtxtTo(intI).Visible) AndAlso
            Val(Replace(mtxtFrom(intI).Text, "/", "")) > Val(Replace(mtxtTo(intI).Text, "/", "")) Then
            Return "範囲の指定が正しくありません。（開始が終了より大きい）"
        End If
        Return ""
    End Function

    'CopyFlag 1 の項目は、取った From の値を To へ写す
    Private Sub subTo複写(ByVal txt As NnsTextBox.NnsTextBox)
        Dim intI As Integer = (txt.Tag + 1) \ 2
        ' Only a From box is copied; input in a To box never touches From.
        If txt Is mtxtFrom(intI) AndAlso gudt項目Data(intI).mintCopyFlag = 1 Then mtxtTo(intI).Text = txt.Text
    End Sub

    Private Sub sub選択変更(ByVal sender As Object, ByVal e As EventArgs)
        Dim intG As Integer = sender.Tag \ 10, intK As Integer = sender.Tag Mod 10
        ' A radio switch fires CheckedChanged twice; only the newly checked button is reported,
        ' whereas check boxes report both checking and unchecking.
        If intG >= 3 AndAlso Not sender.Checked Then Exit Sub
        Select Case intG
            Case 1 : RaiseEvent Frmプリント範囲_Chk1Chg(intK)
            Case 2 : RaiseEvent Frmプリント範囲_Chk2chg(intK)
            Case 3 : RaiseEvent Frmプリント範囲_Rbn1Chg(intK)
            Case 4 : RaiseEvent Frmプリント範囲_Rbn2Chg(intK)
            Case 5 : RaiseEvent Frmプリント範囲_Rbn3Chg(intK)
        End Select
    End Sub

    '****************************************************************************************
    ' 機能      : ファンクションキー（F1-F12、Shift+F1-F12 = 13-24）
    '****************************************************************************************
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' F1-F12 map to 1-12 and Shift adds 12, e.g. Shift+F3 gives 15; the key is consumed even
        ' when it is disabled.
        Dim keyCode As Keys = keyData And Keys.KeyCode
        If keyCode >= Keys.F1 AndAlso keyCode <= Keys.F12 Then
            sub機能キー(keyCode - Keys.F1 + 1 + If((keyData And Keys.Shift) = Keys.Shift, 12, 0))
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' KeyPreview lets the form see every Shift press and release; the keys are repainted only when
    ''' the Shift state actually changes.
    ''' </summary>
    Private Sub Frmプリント範囲_KeyShift(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown, Me.KeyUp
        If CntFP.mblnShift <> e.Shift Then
            CntFP.mblnShift = e.Shift
            CntFP.cntsubFP_Disp(1)
        End If
    End Sub

    Private Sub sub機能キー(ByVal intKey As Integer)
        If Not Fkey(intKey) Then Exit Sub
        'カーソルのある項目は、離れる時と同じに確定してから
        If TypeOf Me.ActiveControl Is NnsTextBox.NnsTextBox Then fnc入力確定(Me.ActiveControl)
        'キー処理中は入力チェックしない（呼出し元が処理後に戻す）
        mblnChk_Cancel = True
        ' Key 13 (Shift+F1) is handled here and re-enables checks itself; every other key goes to
        ' the caller with checks still off.
        If intKey = 13 Then
            sub担当者入力()
            mblnChk_Cancel = False
        Else
            RaiseEvent Frmプリント範囲_Out(intKey)
        End If
        '別画面で離された Shift の表示を戻す
        Frmプリント範囲_KeyShift(Me, New KeyEventArgs(Control.ModifierKeys))
    End Sub

    Public Sub subFkey_Function()
        For intI As Integer = 1 To 24
            ' Copies all 24 enable flags to the panel before repainting, so disabled keys show as
            ' disabled buttons.
            CntFP.mcntFPintF_FUNC(intI) = Fkey(intI)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub

    '担当者（Shift+F1）
    Private Sub sub担当者入力()
        Dim strIn As String = InputBox("担当者番号を入力してください。", "担当者", Format(glngIni担当者, "0"))
        ' Cancelling the box returns "" and keeps the current number; the nine-digit limit keeps
        ' CLng in range.
        If strIn = "" OrElse strIn Like "*[!0-9]*" OrElse strIn.Length > 9 Then Exit Sub
        glngIni担当者 = CLng(strIn)
        ' Header slot 8 shows the number zero-padded, e.g. 42 as "00042".
        CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
        CntHP.mcntHP_Disp()
    End Sub

    '****************************************************************************************
    ' 機能      : 店舗
    '****************************************************************************************
    Private Sub subTenpo_Get()
        gdtbTenpo = New DataTable
        ' Shops are read in CD order for the signed-in company into gdtbTenpo, which both the
        ' combos and the name lookup use.
        Using cmd As New MySqlCommand("SELECT CD, NM FROM TENPO WHERE KAISYA = @KAISYA ORDER BY CD", mcnnMate)
            cmd.Parameters.AddWithValue("@KAISYA", gintIni会社)
            Using adp As New MySqlDataAdapter(cmd)
                adp.Fill(gdtbTenpo)
            End Using
        End Using
        For Each cbo In {cbo店舗From, cbo店舗To}
            cbo.Items.Clear()
            For Each row As DataRow In gdtbTenpo.Rows
                ' Items are added in row order, so a combo's SelectedIndex is also the row number
                ' in gdtbTenpo.
                cbo.Items.Add(row("CD") & " " & Trim(row("NM")))
            Next
        Next
    End Sub

    Private Sub sub店舗選択(ByVal cbo As ComboBox, ByVal txt As NnsTextBox.NnsTextBox)
        If cbo.SelectedIndex < 0 Then Exit Sub
        ' Sets the text directly, so the input baseline is not updated and Txtchg is not raised
        ' here.
        txt.Text = gdtbTenpo.Rows(cbo.SelectedIndex)("CD")
        subTo複写(txt)
    End Sub

    Public Function fncTenpo_Nm_Get(ByVal intCd As Integer) As String
        ' Returns no name while the shop item is unused, even if the code exists.
        If gudt項目Data(1).mintFlag <> 1 Then Return ""
        For Each row As DataRow In gdtbTenpo.Rows
            If CInt(row("CD")) = intCd Then Return Trim(row("NM"))
        Next
        Return ""
    End Function

End Class

'**********************************************************
'　　ファンクションキーパネル（メッセージ行・進捗バー付き）
'**********************************************************
Public Class CntFP
    Inherits UserControl

    ''' <summary>
    ''' Carries the key number 1-24, Shift bank included.
    ''' </summary>
    Public Event FP_Click(ByVal intKey As Integer)

    ''' <summary>
    ''' Per-key state arrays share key numbers 1-24; element 0 is only reset.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24), mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24), mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String = ""
    ''' <summary>
    ''' (0) is the maximum and (1) the current value shown by mode 6.
    ''' </summary>
    Public mcntFPintPbar(1) As Integer
    Public mblnShift As Boolean

    Private mbtnKey(12) As Button
    Private lblMsg As New Label With {.Bounds = New Rectangle(6, 4, 600, 20)}
    Private pbr As New ProgressBar With {.Bounds = New Rectangle(620, 4, 210, 18)}

    Public Sub New()
        MyBase.New()
        Me.Height = 80
        Me.Controls.AddRange({lblMsg, pbr})
        For intI As Integer = 1 To 12
            ' Buttons are 64 wide on a 67 pitch with an extra 8 pixels after every fourth, e.g.
            ' key 5 starts at 6 + 268 + 8 = 282.
            mbtnKey(intI) = New Button With {.Bounds = New Rectangle(6 + (intI - 1) * 67 + ((intI - 1) \ 4) * 8, 28, 64, 46),
                .Tag = intI, .TabStop = False}
            ' Shift is read at click time, so clicking button 3 with Shift shown sends 15.
            AddHandler mbtnKey(intI).Click, Sub(s, e) RaiseEvent FP_Click(s.Tag + If(mblnShift, 12, 0))
            Me.Controls.Add(mbtnKey(intI))
        Next
        mcntFP_Init()
    End Sub

    Public Sub mcntFP_Init()
        For intI As Integer = 0 To 24
            mcntFPintF_FUNC(intI) = False
            mcntFPstrL_NAME(intI) = ""
            mcntFPstrB_NAME(intI) = ""
            mcntFPcolBColor(intI) = SystemColors.Control
            mcntFPcolFColor(intI) = Color.Black
        Next
        mcntFPstrMsg = ""
        mcntFPintPbar(0) = 0
        mcntFPintPbar(1) = 0
    End Sub

    '1 キー　5 メッセージ　6 進捗バー
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Select Case intMode
            Case 1
                For intI As Integer = 1 To 12
                    ' While Shift is down, the twelve buttons show and enable the second bank,
                    ' 13-24.
                    Dim intK As Integer = intI + If(mblnShift, 12, 0)
                    mbtnKey(intI).Text = mcntFPstrL_NAME(intK) & vbCrLf & mcntFPstrB_NAME(intK)
                    mbtnKey(intI).BackColor = mcntFPcolBColor(intK)
                    mbtnKey(intI).ForeColor = mcntFPcolFColor(intK)
                    mbtnKey(intI).Enabled = mcntFPintF_FUNC(intK)
                Next
            Case 5
                lblMsg.Text = mcntFPstrMsg
                lblMsg.Refresh()
            Case 6
                ' Maximum is at least 1 and the value is clamped into 0..Maximum, so 0 or
                ' inconsistent counts never throw.
                pbr.Maximum = Math.Max(1, mcntFPintPbar(0))
                pbr.Value = Math.Min(Math.Max(0, mcntFPintPbar(1)), pbr.Maximum)
                pbr.Refresh()
        End Select
    End Sub
End Class

'**********************************************************
'　　ヘッダーパネル（0 タイトル 1 プログラムID 2 版 3-8 店舗・端末・担当者 11 プリンター）
'**********************************************************
Public Class CntHP
    Inherits UserControl

    ''' <summary>
    ''' Slot numbers follow the class heading; slots 9-10 are only joined into the info line.
    ''' </summary>
    Public mcntHP_NAME(11) As String
    Private lblTitle As New Label With {.Bounds = New Rectangle(8, 4, 600, 30), .Font = New Font(Control.DefaultFont.FontFamily, 16, FontStyle.Bold)}
    Private lblInfo As New Label With {.Bounds = New Rectangle(8, 40, 820, 20)}

    Public Sub New()
        MyBase.New()
        Me.Height = 66
        Me.BackColor = Color.MidnightBlue
        Me.ForeColor = Color.White
        Me.Controls.AddRange({lblTitle, lblInfo})
        mcntHP_Init()
    End Sub

    Public Sub mcntHP_Init()
        For intI As Integer = 0 To 11
            mcntHP_NAME(intI) = ""
        Next
    End Sub

    Public Sub mcntHP_Disp()
        lblTitle.Text = mcntHP_NAME(0)
        ' Slots are joined in pairs with fixed spacing; empty slots still leave their spaces.
        lblInfo.Text = mcntHP_NAME(1) & "  " & mcntHP_NAME(2) & "    " & mcntHP_NAME(3) & mcntHP_NAME(4) & "    " &
            mcntHP_NAME(5) & mcntHP_NAME(6) & "    " & mcntHP_NAME(7) & mcntHP_NAME(8) & "    " &
            mcntHP_NAME(9) & mcntHP_NAME(10) & "    " & mcntHP_NAME(11)
    End Sub
End Class
