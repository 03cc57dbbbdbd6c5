''' <summary>
''' ファンクションキーパネル：メッセージ行・プログレスバーと12個のキーボタン。
''' Shift を押している間はキー13-24（Shift+F1-F12）を表示する。
''' </summary>
Public Class CntFP
    Inherits UserControl

    ''' <summary>
    ''' The arrays run from 0 to 24. Entries 1-12 are F1-F12 and 13-24 are Shift+F1-F12; entry 0 is
    ''' never displayed.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean          'キー有効
    Public mcntFPstrL_NAME(24) As String           'キー表示（F1 など）
    Public mcntFPstrB_NAME(24) As String           'キー名称
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String = ""              'メッセージ行
    ''' <summary>
    ''' cntsubFP_Disp(6) reads these values; nothing moves the bar until it is called.
    ''' </summary>
    Public mcntFPintPbar(1) As Integer              '0 最大 1 位置
    Public Event FP_Click(ByVal intKey As Integer)  'キーボタンのクリック（キー番号 1-24）

    ''' <summary>
    ''' The same twelve buttons show both tiers; cntsubFP_Disp(1) fills them from entries 1-12 or
    ''' 13-24.
    ''' </summary>
    Private mbtnKey(11) As Button
    Private mlblMsg As New Label
    Private mpbrBar As New ProgressBar
    Private mintShift As Integer                    '表示中の段（0 または 12）

    Public Sub New()
        Me.Height = 88
        mlblMsg.AutoSize = False
        mlblMsg.Location = New Point(4, 4)
        mlblMsg.Size = New Size(700, 22)
        mlblMsg.ForeColor = Color.Red
        mpbrBar.Location = New Point(716, 4)
        mpbrBar.Size = New Size(296, 20)
        Me.Controls.Add(mlblMsg)
        Me.Controls.Add(mpbrBar)
        For intI As Integer = 0 To 11
            ' A 12-pixel gap follows every four keys: index 4 (F5) sits at 4 + 4*82 + 1*12 = 344.
            mbtnKey(intI) = New Button With {.Location = New Point(4 + intI * 82 + (intI \ 4) * 12, 30),
                                             .Size = New Size(78, 54), .TabStop = False, .Tag = intI + 1}
            AddHandler mbtnKey(intI).Click, AddressOf subKey_Click
            Me.Controls.Add(mbtnKey(intI))
        Next
        mcntFP_Init()
    End Sub

    Public Sub mcntFP_Init()
        For intI As Integer = 0 To 24
            mcntFPintF_FUNC(intI) = False
            ' (intI + 11) Mod 12 + 1 maps 1 to F1, 12 to F12, 13 back to F1 and 24 to F12; entry 0
            ' gets F12.
            mcntFPstrL_NAME(intI) = "F" & ((intI + 11) Mod 12 + 1)
            mcntFPstrB_NAME(intI) = ""
            mcntFPcolBColor(intI) = Color.Gainsboro
            mcntFPcolFColor(intI) = Color.Black
        Next
        mcntFPstrMsg = ""
        mcntFPintPbar(0) = 0
        mcntFPintPbar(1) = 0
        cntsubFP_Disp(1)
    End Sub

    ''' <summary>1 キー表示　5 メッセージ表示　6 プログレスバー表示</summary>
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Select Case intMode
            Case 1
                ' Shift is read only at display time, so Disp(1) must run again whenever Shift
                ' changes; the form does this on KeyDown and KeyUp.
                mintShift = If((Control.ModifierKeys And Keys.Shift) = Keys.Shift, 12, 0)
                For intI As Integer = 0 To 11
                    Dim intK As Integer = intI + 1 + mintShift
                    With mbtnKey(intI)
                        .Text = mcntFPstrL_NAME(intK).Trim & vbCrLf & mcntFPstrB_NAME(intK)
                        .BackColor = mcntFPcolBColor(intK)
                        .ForeColor = mcntFPcolFColor(intK)
                        ' A disabled button raises no Click, so FP_Click comes only for enabled
                        ' keys.
                        .Enabled = mcntFPintF_FUNC(intK)
                    End With
                Next
            Case 5
                mlblMsg.Text = mcntFPstrMsg
                mlblMsg.Refresh()
            Case 6
                ' The maximum is kept at least 1 and the value is clamped into 0..maximum: maximum
                ' 0 with position 5 shows 1 of 1.
                mpbrBar.Maximum = Math.Max(1, mcntFPintPbar(0))
                mpbrBar.Value = Math.Min(Math.Max(0, mcntFPintPbar(1)), mpbrBar.Maximum)
                mpbrBar.Refresh()
        End Select
    End Sub

    Private Sub subKey_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The tag (1-12) plus the tier from the last Disp(1) gives 1-24. The tier is the displayed
        ' one, not the current Shift state.
        RaiseEvent FP_Click(CInt(CType(sender, Button).Tag) + mintShift)
    End Sub
End Class
