''' <summary>ヘッダーパネル：mcntHP_NAME(0-11) を mcntHP_Disp でラベルに表示する</summary>
Public Class CntHP
    Inherits UserControl

    ''' <summary>
    ''' Indexes 9 and 10 get zero-sized labels, so text put there is not visible.
    ''' </summary>
    Public mcntHP_NAME(11) As String       '0 タイトル 1 名称 2 Ver 3/4 店舗 5/6 端末 7/8 担当者 11 プリンター
    Private mlblName(11) As Label

    Public Sub New()
        '表示位置（X, Y, 幅）
        Dim intX() As Integer = {10, 12, 880, 560, 640, 700, 780, 830, 900, 0, 0, 560}
        Dim intY() As Integer = {4, 38, 38, 6, 6, 6, 6, 6, 6, 0, 0, 38}
        Dim intW() As Integer = {520, 500, 130, 80, 60, 80, 50, 70, 110, 0, 0, 310}
        Me.Height = 64
        Me.BackColor = Color.MidnightBlue
        Me.ForeColor = Color.White
        For intI As Integer = 0 To 11
            mlblName(intI) = New Label With {.AutoSize = False, .Location = New Point(intX(intI), intY(intI)),
                                             .Size = New Size(intW(intI), If(intI = 0, 34, 24))}
            Me.Controls.Add(mlblName(intI))
        Next
        mcntHP_Init()
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        ' Rebuilt on every font change, including a font inherited from the form, so the title
        ' stays 16-point bold in the new family.
        mlblName(0).Font = New Font(Me.Font.FontFamily, 16, FontStyle.Bold)    'タイトルは大きく
    End Sub

    Public Sub mcntHP_Init()
        For intI As Integer = 0 To 11
            mcntHP_NAME(intI) = ""
        Next
        mcntHP_Disp()
    End Sub

    ''' <summary>
    ''' The labels are not bound to the array, so this must be called after changing mcntHP_NAME.
    ''' </summary>
    Public Sub mcntHP_Disp()
        For intI As Integer = 0 To 11
            mlblName(intI).Text = mcntHP_NAME(intI)
        Next
    End Sub
End Class
