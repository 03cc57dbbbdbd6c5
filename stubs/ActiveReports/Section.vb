' Stands in for the ActiveReports report engine (no product code recalled; written from the callers).
' Sections and their controls. A section renders as lines of fixed-width text: each control sits on
' its Row at column X, padded to Width (full-width characters count 2).

Namespace DataDynamics.ActiveReports

    Public Class Section
        Public Name As String
        Public DataField As String          'グループヘッダーのキー項目
        ''' <summary>
        ''' BackColor is stored here but never used when the section is turned into text, whereas
        ''' ActiveReports paints the section background in this colour.
        ''' </summary>
        Public BackColor As Color
        Public ReadOnly Property Controls As New List(Of ARControl)

        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)

        Friend Sub subRaiseFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub

        Friend Function fncLines(ByVal fncValue As Func(Of String, Object)) As List(Of String)
            Dim lst As New List(Of String)
            Dim intRows As Integer = 0
            For Each ctl As ARControl In Controls
                intRows = Math.Max(intRows, ctl.Row + 1)
            Next
            For intRow As Integer = 0 To intRows - 1
                Dim rowCtl As New List(Of ARControl)
                For Each ctl As ARControl In Controls
                    If ctl.Row = intRow Then rowCtl.Add(ctl)
                Next
                rowCtl.Sort(Function(a, b) a.X.CompareTo(b.X))
                Dim strLine As String = ""
                For Each ctl As ARControl In rowCtl
                    Dim intLen As Integer = fncWidth(strLine)
                    If intLen < ctl.X Then
                        strLine &= New String(" "c, ctl.X - intLen)
                    ElseIf intLen > 0 Then
                        strLine &= " "
                    End If
                    strLine &= ctl.fncCell(fncValue)
                Next
                lst.Add(strLine.TrimEnd())
            Next
            Return lst
        End Function

        Friend Shared Function fncWidth(ByVal s As String) As Integer
            Dim n As Integer = 0
            For Each c As Char In s
                Dim code As Integer = Convert.ToInt32(c)
                n += If(code > &HFF AndAlso Not (code >= &HFF61 AndAlso code <= &HFF9F), 2, 1)
            Next
            Return n
        End Function
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class GroupHeader
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section
    End Class

    Public Class GroupFooter
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    '部品の共通部分: Text または DataField (フィールドへのバインド)
    Public Class ARControl
        Public Name As String
        Public Text As String = ""
        Public DataField As String = ""
        Public Row As Integer
        Public X As Integer
        Public Width As Integer
        Public Align As String = ""         '"Right", "Center" または左寄せ

        Friend Overridable Function fncCell(ByVal fncValue As Func(Of String, Object)) As String
            Dim s As String = Text
            If DataField <> "" Then s = Convert.ToString(fncValue(DataField))
            If s Is Nothing Then s = ""
            Dim intPad As Integer = Width - Section.fncWidth(s)
            If intPad <= 0 Then Return s
            Select Case Align
                Case "Right" : Return New String(" "c, intPad) & s
                Case "Center" : Return New String(" "c, intPad \ 2) & s & New String(" "c, intPad - intPad \ 2)
                Case Else : Return s & New String(" "c, intPad)
            End Select
        End Function
    End Class

    Public Class TextBox
        Inherits ARControl
    End Class

    Public Class Label
        Inherits ARControl
    End Class

    Public Class Line
        Inherits ARControl

        Friend Overrides Function fncCell(ByVal fncValue As Func(Of String, Object)) As String
            ' A Line becomes Width hyphens of text here, whereas ActiveReports draws it as a
            ' graphic line.
            Return New String("-"c, Width)
        End Function
    End Class

End Namespace
