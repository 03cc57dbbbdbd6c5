' Stands in for the ActiveReports report engine (no product code recalled; written from the callers).
' The report: layout from an embedded .rpx, fields, data events and Run, which lays the sections
' out as lines of text on fixed-size pages.

Namespace DataDynamics.ActiveReports

    Public Class ActiveReport

        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean = True
        End Class

        Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Public ReadOnly Property Sections As New Dictionary(Of String, Section)
        Public ReadOnly Property Fields As New FieldCollection
        Public ReadOnly Property Document As New Global.DataDynamics.ActiveReports.Document.Document

        Private mintPageLines As Integer = 60
        Private mlstLines As List(Of String)
        Private mintPage As Integer

        'レイアウト読込 (<Report PageLines="60"><PageHeader Name=".."><TextBox .../>...</PageHeader>...)
        Public Sub LoadLayout(ByVal type As Type, ByVal resourceName As String)
            Dim xml As New XmlDocument
            Using st As Stream = type.Assembly.GetManifestResourceStream(resourceName)
                xml.Load(st)
            End Using
            If xml.DocumentElement.HasAttribute("PageLines") Then mintPageLines = CInt(xml.DocumentElement.GetAttribute("PageLines"))
            Sections.Clear()
            For Each xs As XmlElement In xml.DocumentElement.SelectNodes("*")
                Dim sec As Section
                Select Case xs.LocalName
                    Case "PageHeader" : sec = New PageHeader
                    Case "GroupHeader" : sec = New GroupHeader
                    Case "Detail" : sec = New Detail
                    Case "GroupFooter" : sec = New GroupFooter
                    Case "PageFooter" : sec = New PageFooter
                    Case Else : Throw New InvalidDataException("unknown section " & xs.LocalName)
                End Select
                sec.Name = xs.GetAttribute("Name")
                sec.DataField = xs.GetAttribute("DataField")
                For Each xc As XmlElement In xs.SelectNodes("*")
                    Dim ctl As ARControl
                    Select Case xc.LocalName
                        Case "TextBox" : ctl = New TextBox
                        Case "Label" : ctl = New Label
                        Case "Line" : ctl = New Line
                        Case Else : Throw New InvalidDataException("unknown control " & xc.LocalName)
                    End Select
                    ctl.Name = xc.GetAttribute("Name")
                    ctl.Text = xc.GetAttribute("Text")
                    ctl.DataField = xc.GetAttribute("DataField")
                    ctl.Align = xc.GetAttribute("Align")
                    If xc.HasAttribute("Row") Then ctl.Row = CInt(xc.GetAttribute("Row"))
                    If xc.HasAttribute("X") Then ctl.X = CInt(xc.GetAttribute("X"))
                    If xc.HasAttribute("Width") Then ctl.Width = CInt(xc.GetAttribute("Width"))
                    sec.Controls.Add(ctl)
                Next
                Sections.Add(sec.Name, sec)
            Next
        End Sub

        'レポート実行: DataInitialize, FetchData を EOF まで、グループの切替でヘッダー・フッター
        Public Sub Run()
            Dim grpH As Section = fncSection(GetType(GroupHeader))
            Dim grpF As Section = fncSection(GetType(GroupFooter))
            Dim blnFirst As Boolean = True
            Dim objLast As Object = Nothing
            Document.Pages.Clear()
            mlstLines = Nothing
            mintPage = 0
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            subNewPage()
            Do
                Dim e As New FetchEventArgs
                RaiseEvent FetchData(Me, e)
                If e.EOF Then Exit Do
                If grpH IsNot Nothing Then
                    Dim objKey As Object = fncValue(grpH.DataField)
                    If blnFirst OrElse Not Object.Equals(objKey, objLast) Then
                        If Not blnFirst Then subFormat(grpF)
                        subFormat(grpH)
                        objLast = objKey
                        blnFirst = False
                    End If
                End If
                subFormat(fncSection(GetType(Detail)))
            Loop
            If Not blnFirst Then subFormat(grpF)
            ' The page footer is formatted only once, after the last record, so it appears only at
            ' the end of the last page. ActiveReports itself prints the page footer on every page.
            subFormat(fncSection(GetType(PageFooter)))
            Document.Pages.Add(String.Join(vbCrLf, mlstLines) & vbCrLf)
        End Sub

        Private Function fncSection(ByVal t As Type) As Section
            For Each sec As Section In Sections.Values
                If sec.GetType() Is t Then Return sec
            Next
            Return Nothing
        End Function

        Private Sub subNewPage()
            If mlstLines IsNot Nothing Then Document.Pages.Add(String.Join(vbCrLf, mlstLines) & vbCrLf)
            mlstLines = New List(Of String)
            mintPage += 1
            Dim sec As Section = fncSection(GetType(PageHeader))
            If sec IsNot Nothing Then
                sec.subRaiseFormat()
                mlstLines.AddRange(sec.fncLines(AddressOf fncValue))
            End If
        End Sub

        Private Sub subFormat(ByVal sec As Section)
            If sec Is Nothing Then Exit Sub
            sec.subRaiseFormat()
            Dim lst As List(Of String) = sec.fncLines(AddressOf fncValue)
            'セクションは分割しない: 残り行に入らなければ改ページ
            If mlstLines.Count + lst.Count > mintPageLines Then subNewPage()
            mlstLines.AddRange(lst)
        End Sub

        'バインド先の値 ("PageNumber" はページ番号)
        Private Function fncValue(ByVal strField As String) As Object
            If strField = "PageNumber" Then Return mintPage
            If Fields.ContainsKey(strField) Then Return Fields(strField).Value
            Return Nothing
        End Function

    End Class

    Public Class Field
        Public Value As Object
    End Class

    Public Class FieldCollection
        Inherits Dictionary(Of String, Field)

        '同じ名前の 2 回目の Add は何もしない
        Public Overloads Sub Add(ByVal name As String)
            If Not ContainsKey(name) Then MyBase.Add(name, New Field)
        End Sub
    End Class

End Namespace
