Imports System.Data.OracleClient

Namespace Frmプリント範囲
    ''' <summary>
    ''' プリント範囲画面。mFrmLD1090 から渡された項目定義の配列で Load 時に画面を組み立て、
    ''' ファンクションキー（F1-F12、Shift+F1-F12 は 13-24）を Frmプリント範囲_Out で知らせる。
    ''' Shift+F1（13 担当者）だけはこの画面で処理する。
    ''' </summary>
    Public Class mFrmプリント範囲
        Inherits Form

        ''' <summary>
        ''' Carries the key number 1-24. Key 13 is handled inside the form and never raised.
        ''' </summary>
        Public Event Frmプリント範囲_Out(ByVal e As Integer)
        ''' <summary>
        ''' Raised when the form is first shown, before visibility is recomputed and the store is
        ''' fixed, so the handler can fill dates and change item flags first.
        ''' </summary>
        Public Event Frmプリント範囲_ShownGo()

        Public mcnnMate As OracleConnection
        Public gobjCommDB As ClsCommDB
        Public mstr画面定義_File As String
        ''' <summary>
        ''' These definition arrays must be set before Show. Load indexes gudt項目Data by item numbers
        ''' 1, 3, 10, 11 and 15, and the box arrays by 1.
        ''' </summary>
        Public gudtCommandData() As CommandData
        Public gudtチェックボックス項目Data() As ボックス項目Data
        Public gudtラジオボックス項目Data() As ボックス項目Data
        Public gudt項目Data() As 項目Data
        Public CntHP As New Global.LD1090.CntHP
        Public CntFP As New Global.LD1090.CntFP
        ''' <summary>
        ''' Enables keys 1-24. subFkey_Go ignores a key whose entry is False, and subFkey_Function
        ''' copies the entries to the buttons.
        ''' </summary>
        Public Fkey(24) As Boolean
        ''' <summary>
        ''' Set True when F3 is pressed, just before F3 is raised.
        ''' </summary>
        Public mblnChk_Cancel As Boolean
        ''' <summary>
        ''' Holds the result of the latest fnc入力チェック; True means an error is shown.
        ''' </summary>
        Public mblnERR_On As Boolean
        ''' <summary>
        ''' Copied from the module at Load, and changed only by Shift+F1.
        ''' </summary>
        Public glngIni担当者 As Long

        Public txt店舗From As New NnsTextBox.NnsTextBox, txt店舗To As New NnsTextBox.NnsTextBox
        Public txt日付From As New NnsTextBox.NnsTextBox, txt日付To As New NnsTextBox.NnsTextBox
        Public txt得意先From As New NnsTextBox.NnsTextBox, txt得意先To As New NnsTextBox.NnsTextBox
        Public txt担当者From As New NnsTextBox.NnsTextBox, txt担当者To As New NnsTextBox.NnsTextBox
        Public txtレジFrom As New NnsTextBox.NnsTextBox, txtレジTo As New NnsTextBox.NnsTextBox
        Public chk1_1 As New CheckBox, chk1_2 As New CheckBox
        Public rbn1_1 As New RadioButton, rbn1_2 As New RadioButton, rbn1_3 As New RadioButton, rbn1_4 As New RadioButton

        ''' <summary>
        ''' The date item is entered as yyyy/MM/dd and compared as yyyyMMdd.
        ''' </summary>
        Const C_日付 As Integer = 3
        ''' <summary>
        ''' These item numbers also index mtxtFrom, mtxtTo and gudt項目Data.
        ''' </summary>
        Private ReadOnly mint項目() As Integer = {1, 3, 10, 11, 15}     '店舗 日付 得意先 担当者 レジ
        ''' <summary>
        ''' Sparse arrays: only the five item slots are filled, and other slots stay Nothing.
        ''' </summary>
        Private mtxtFrom(15) As NnsTextBox.NnsTextBox
        Private mtxtTo(15) As NnsTextBox.NnsTextBox
        Private mgbxChk As New GroupBox, mgbxRbn As New GroupBox

        Public Sub New()
            Me.Font = New Font("Noto Sans CJK JP", 10)
            Me.ClientSize = New Size(1024, 700)
            Me.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.ControlBox = False
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.KeyPreview = True
            CntHP.Dock = DockStyle.Top
            CntFP.Dock = DockStyle.Bottom
            Me.Controls.Add(CntHP)
            Me.Controls.Add(CntFP)
            ' Button clicks go through the same path as function keys on the keyboard.
            AddHandler CntFP.FP_Click, AddressOf subFkey_Go
            mtxtFrom(1) = txt店舗From : mtxtTo(1) = txt店舗To
            mtxtFrom(3) = txt日付From : mtxtTo(3) = txt日付To
            mtxtFrom(10) = txt得意先From : mtxtTo(10) = txt得意先To
            mtxtFrom(11) = txt担当者From : mtxtTo(11) = txt担当者To
            mtxtFrom(15) = txtレジFrom : mtxtTo(15) = txtレジTo
            For Each intI As Integer In mint項目
                ' Leaving any of the ten boxes rechecks every displayed item, not just the one
                ' left.
                AddHandler mtxtFrom(intI).Validated, AddressOf subTxt_Validated
                AddHandler mtxtTo(intI).Validated, AddressOf subTxt_Validated
                Me.Controls.Add(mtxtFrom(intI))
                Me.Controls.Add(mtxtTo(intI))
            Next
            mgbxChk.Controls.AddRange(New Control() {chk1_1, chk1_2})
            mgbxRbn.Controls.AddRange(New Control() {rbn1_1, rbn1_2, rbn1_3, rbn1_4})
            Me.Controls.Add(mgbxChk)
            Me.Controls.Add(mgbxRbn)
        End Sub

        Private Sub mFrmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            glngIni担当者 = modLD1090.glngIni担当者
            For Each intI As Integer In mint項目
                Dim udt As 項目Data = gudt項目Data(intI)
                ' Width is max(60, MaxByte*10 + 12): MaxByte 8 gives 92, and MaxByte 3 gives 42,
                ' raised to 60.
                Dim intW As Integer = Math.Max(60, udt.mintNnsMaxByte * 10 + 12)
                Dim lblKara As New Label With {.Text = "～", .AutoSize = False, .Size = New Size(26, 24),
                                               .Location = New Point(udt.mintPosX + 140 + intW, udt.mintPosY + 3)}
                ' The name label is shown only for Flag 1. subTxt_Visible never revisits it, so
                ' later flag changes leave it as set here.
                Me.Controls.Add(New Label With {.Text = udt.mstrName.Trim, .AutoSize = False, .Size = New Size(130, 24),
                                                .Location = New Point(udt.mintPosX, udt.mintPosY + 3), .Visible = udt.mintFlag = 1})
                Me.Controls.Add(lblKara)
                ' From's Tag holds its "～" label, so subTxt_Visible can show and hide it together
                ' with To.
                mtxtFrom(intI).Tag = lblKara
                mtxtFrom(intI).Location = New Point(udt.mintPosX + 134, udt.mintPosY)
                mtxtTo(intI).Location = New Point(udt.mintPosX + 170 + intW, udt.mintPosY)
                For Each txt As NnsTextBox.NnsTextBox In New NnsTextBox.NnsTextBox() {mtxtFrom(intI), mtxtTo(intI)}
                    txt.Width = intW
                    txt.MaxLength = udt.mintNnsMaxByte
                    txt.TabStop = udt.mintTabStop = 1
                Next
                ' From gets mintIndex*2 and To gets mintIndex*2+1, so each From comes just before
                ' its To and items follow mintIndex order.
                mtxtFrom(intI).TabIndex = udt.mintIndex * 2
                mtxtTo(intI).TabIndex = udt.mintIndex * 2 + 1
                If intI <> C_日付 Then          '日付は ShownGo で設定される
                    ' The initial From and To values are shown as plain numbers.
                    mtxtFrom(intI).Text = CStr(udt.mlngInitFrom)
                    mtxtTo(intI).Text = CStr(udt.mlngInitTo)
                End If
            Next
            subBox_Set(mgbxChk, gudtチェックボックス項目Data(1), New ButtonBase() {chk1_1, chk1_2})
            subBox_Set(mgbxRbn, gudtラジオボックス項目Data(1), New ButtonBase() {rbn1_1, rbn1_2, rbn1_3, rbn1_4})
            subTxt_Visible()
        End Sub

        Private Sub mFrmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            RaiseEvent Frmプリント範囲_ShownGo()
            subTxt_Visible()                '自店舗は ShownGo で店舗の To が無しになる
            If gintIni処理店舗 <> 99999 Then   '自店舗：店舗は自店舗に固定
                txt店舗From.Text = CStr(gintIni処理店舗)
                txt店舗From.Enabled = False
            End If
            ' Focus moves to the first tab-stop control after the header, searching forward
            ' through nested controls and wrapping.
            Me.SelectNextControl(CntHP, True, True, False, True)
        End Sub

        ''' <summary>
        ''' Forms and message boxes shown over this one keep it as their owner. Under Mono their
        ''' finalizers run at the end of the process, maybe after the fonts', and lay this form out.
        ''' </summary>
        Private Sub mFrmプリント範囲_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
            Me.SuspendLayout()
        End Sub

        ''' <summary>項目の表示（Flag=1）と To の表示（ToTxtFlag=1）</summary>
        Private Sub subTxt_Visible()
            For Each intI As Integer In mint項目
                With gudt項目Data(intI)
                    mtxtFrom(intI).Visible = .mintFlag = 1
                    ' To is shown only when both Flag and ToTxtFlag are 1.
                    mtxtTo(intI).Visible = .mintFlag = 1 And .mintToTxtFlag = 1
                    ' The "～" label follows To's visibility.
                    CType(mtxtFrom(intI).Tag, Label).Visible = mtxtTo(intI).Visible
                End With
            Next
        End Sub

        ''' <summary>チェックボックス・ラジオボタンのグループを定義どおりに置く</summary>
        Private Sub subBox_Set(ByVal gbx As GroupBox, ByVal udt As ボックス項目Data, ByVal btn() As ButtonBase)
            ' Each definition has four entries. The check-box group passes two buttons, so only
            ' its first two are used.
            Dim strNm() As String = {udt.mstrchkNm1, udt.mstrchkNm2, udt.mstrchkNm3, udt.mstrchkNm4}
            Dim blnFlag() As Boolean = {udt.mblnchkNm1Flag, udt.mblnchkNm2Flag, udt.mblnchkNm3Flag, udt.mblnchkNm4Flag}
            Dim blnChk() As Boolean = {udt.mblnchkNm1_Chk, udt.mblnchkNm2_Chk, udt.mblnchkNm3_Chk, udt.mblnchkNm4_Chk}
            Dim intX() As Integer = {udt.mintchkNm1_X, udt.mintchkNm2_X, udt.mintchkNm3_X, udt.mintchkNm4_X}
            Dim intY() As Integer = {udt.mintchkNm1_Y, udt.mintchkNm2_Y, udt.mintchkNm3_Y, udt.mintchkNm4_Y}
            gbx.Text = Trim(udt.mstrGbxNm)
            gbx.Location = New Point(udt.mintLocationX, udt.mintLocationY)
            gbx.Size = New Size(udt.mintSizeWidth, udt.mintSizeHeight)
            gbx.Visible = udt.mintFlag = 1
            ' 100 plus the Y position orders the groups top to bottom and keeps them after the
            ' text boxes while item indexes stay below 50.
            gbx.TabIndex = 100 + udt.mintLocationY
            For intI As Integer = 0 To btn.Length - 1
                btn(intI).Text = Trim(strNm(intI))
                btn(intI).Location = New Point(intX(intI), intY(intI))
                btn(intI).AutoSize = True
                btn(intI).Visible = blnFlag(intI)
                ' Check boxes are set both ways. A radio button is only ever turned on, so an
                ' all-False definition leaves the current choice. Turning one on clears the others
                ' in the same group box, so the last True entry wins.
                If TypeOf btn(intI) Is CheckBox Then
                    CType(btn(intI), CheckBox).Checked = blnChk(intI)
                ElseIf blnChk(intI) Then
                    CType(btn(intI), RadioButton).Checked = True
                End If
            Next
        End Sub

        ''' <summary>Fkey(n) をキーボタンの有効に反映して再表示する</summary>
        Public Sub subFkey_Function()
            ' Entry 0 is not copied.
            For intI As Integer = 1 To 24
                CntFP.mcntFPintF_FUNC(intI) = Fkey(intI)
            Next
            CntFP.cntsubFP_Disp(1)
        End Sub

        Private Sub mFrmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
            ' KeyPreview lets the form see Shift first, so the key panel switches to 13-24 while
            ' Shift is held.
            If e.KeyCode = Keys.ShiftKey Then
                CntFP.cntsubFP_Disp(1)
            ElseIf e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
                e.Handled = True
                ' F1-F12 are consecutive key codes, giving 1-12; Shift adds 12, so Shift+F5
                ' becomes 17.
                subFkey_Go(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
            End If
        End Sub

        Private Sub mFrmプリント範囲_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
            If e.KeyCode = Keys.ShiftKey Then CntFP.cntsubFP_Disp(1)
        End Sub

        ''' <summary>キー n の処理（キーボード・キーボタン共通）</summary>
        Private Sub subFkey_Go(ByVal intKey As Integer)
            ' Or binds tighter than OrElse, so Fkey(intKey) is read only when intKey is within
            ' 1-24.
            If intKey < 1 Or intKey > 24 OrElse Not Fkey(intKey) Then Exit Sub
            Select Case intKey
                Case 13
                    sub担当者入力()
                    Exit Sub
                Case 3
                    mblnChk_Cancel = True
                ' F5-F8 run the full check first, so mblnERR_On is current when the handler gets
                ' the key. The key is raised even when an error is found.
                Case 5 To 8
                    fnc入力チェック()
            End Select
            RaiseEvent Frmプリント範囲_Out(intKey)
        End Sub

        Private Sub subTxt_Validated(ByVal sender As Object, ByVal e As EventArgs)
            fnc入力チェック()
        End Sub

        ''' <summary>
        ''' 表示中の項目すべてを調べる：数値（日付は yyyy/MM/dd）で InitFrom-InitTo の範囲、From &lt;= To。
        ''' 誤りがあれば mblnERR_On を True にしてメッセージ行に項目名を出す。
        ''' </summary>
        Private Function fnc入力チェック() As Boolean
            ' The previous state is kept so the message line is cleared only when an error goes
            ' away.
            Dim blnErrOld As Boolean = mblnERR_On
            Dim lngFrom, lngTo As Long
            mblnERR_On = False
            For Each intI As Integer In mint項目
                If gudt項目Data(intI).mintFlag <> 1 Then Continue For
                ' From must parse and lie in range. To is checked only when visible, and must also
                ' not be below From: with range 1-999, From "5" and To "3" is an error.
                If Not fnc値取得(intI, mtxtFrom(intI).Text, lngFrom) OrElse
                   (mtxtTo(intI).Visible AndAlso (Not fnc値取得(intI, mtxtTo(intI).Text, lngTo) OrElse lngFrom > lngTo)) Then
                    mblnERR_On = True
                    CntFP.mcntFPstrMsg = gudt項目Data(intI).mstrNoteContents.Trim & " 入力エラー　" & gudt項目Data(intI).mstrMemo1.Trim
                    CntFP.cntsubFP_Disp(5)
                    ' Stops at the first error, so the message names the first failing item in
                    ' mint項目 order.
                    Exit For
                End If
            Next
            ' The line is cleared only on the change from error to no error. Other messages, such
            ' as the 担当者 input error, stay when there was no error before.
            If blnErrOld And Not mblnERR_On Then
                CntFP.mcntFPstrMsg = ""
                CntFP.cntsubFP_Disp(5)
            End If
            Return Not mblnERR_On
        End Function

        Private Function fnc値取得(ByVal intI As Integer, ByVal strText As String, ByRef lngValue As Long) As Boolean
            ' With the invariant culture, "/" in the format matches a literal slash whatever the
            ' machine's culture is.
            Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Dim dtmDate As Date
            If intI = C_日付 Then
                If Not Date.TryParseExact(strText.Trim, "yyyy/MM/dd", inv, Globalization.DateTimeStyles.None, dtmDate) Then Return False
                ' The date becomes a yyyyMMdd number so it can be range-checked like the other
                ' items.
                lngValue = CLng(dtmDate.ToString("yyyyMMdd", inv))
            ElseIf Not Long.TryParse(strText.Trim, Globalization.NumberStyles.None, inv, lngValue) Then
                Return False
            End If
            ' Both bounds are inclusive; for the date item they are yyyyMMdd numbers.
            Return lngValue >= gudt項目Data(intI).mlngInitFrom And lngValue <= gudt項目Data(intI).mlngInitTo
        End Function

        ''' <summary>担当者入力（Shift+F1）：0-99999 なら glngIni担当者 とヘッダーを変える</summary>
        Private Sub sub担当者入力()
            Dim frm As New Form With {.Text = "担当者", .Font = Me.Font, .FormBorderStyle = FormBorderStyle.FixedDialog,
                                      .ClientSize = New Size(300, 90), .StartPosition = FormStartPosition.CenterParent,
                                      .MaximizeBox = False, .MinimizeBox = False, .ShowInTaskbar = False}
            Dim lbl As New Label With {.Text = "担当者コード", .Location = New Point(12, 17), .AutoSize = True}
            Dim txt As New NnsTextBox.NnsTextBox With {.Name = "txt担当者入力", .MaxLength = 5, .Width = 90,
                                                       .Location = New Point(130, 14), .Text = Format(glngIni担当者, "00000")}
            Dim btnOK As New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(110, 50), .Height = 30, .DialogResult = DialogResult.OK}
            Dim btnCancel As New Button With {.Name = "btnCancel", .Text = "キャンセル", .Location = New Point(200, 50), .Height = 30,
                                              .DialogResult = DialogResult.Cancel}
            Dim lngTanto As Long
            frm.Controls.AddRange(New Control() {lbl, txt, btnOK, btnCancel})
            frm.AcceptButton = btnOK
            frm.CancelButton = btnCancel
            If frm.ShowDialog(Me) = DialogResult.OK Then
                ' NumberStyles.None rejects a sign, so together with <= 99999 the accepted range
                ' is 0-99999.
                If Long.TryParse(txt.Text.Trim, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, lngTanto) _
                   AndAlso lngTanto <= 99999 Then
                    glngIni担当者 = lngTanto
                    CntHP.mcntHP_NAME(8) = Format(lngTanto, "00000")
                    CntHP.mcntHP_Disp()
                Else
                    ' On bad input, the error goes to the message line and the previous 担当者 is
                    ' kept.
                    CntFP.mcntFPstrMsg = "担当者 入力エラー"
                    CntFP.cntsubFP_Disp(5)
                End If
            End If
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            frm.Dispose()
            CntFP.cntsubFP_Disp(1)          'Shift を離したのはダイアログ側なので段を戻す
        End Sub
    End Class
End Namespace
