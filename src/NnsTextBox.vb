Namespace NnsTextBox
    ''' <summary>NNSテキストボックス（範囲入力用。MaxLength はフォームが設定する）</summary>
    Public Class NnsTextBox
        Inherits TextBox
    End Class
End Namespace
