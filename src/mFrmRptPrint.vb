''' <summary>
''' 印刷画面: 表示されてから RptLD1090_Out を作って実行する (集計で gdtbMain が埋まった後)。
''' gintPrintType 1 プレビュー (F1 か閉じるボタンで閉じる)、2 即印刷、3 PDF 書出し。
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    Private mviewer As New DataDynamics.ActiveReports.Viewer
    Private WithEvents mbtn閉じる As New Button

    Public Sub New()
        ' KeyPreview hands keys to the form before the focused control, so F1 closes the form even
        ' while the viewer has focus.
        Me.KeyPreview = True
        Me.Size = New Size(1100, 750)
        Me.StartPosition = FormStartPosition.CenterScreen
        mviewer.Dock = DockStyle.Fill
        mbtn閉じる.Text = "F1 閉じる"
        mbtn閉じる.Dock = DockStyle.Bottom
        mbtn閉じる.Height = 32
        Me.Controls.Add(mviewer)
        ' The viewer is added first, so it sits at the front of the z-order. WinForms docks from
        ' the back, so the button takes the bottom strip before the viewer fills what is left.
        Me.Controls.Add(mbtn閉じる)
    End Sub

    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Me.Text = gFrmプリント範囲.Text
        Me.Refresh()
        Dim rpt As New RptLD1090_Out
        ' Run is called before the mode is chosen, so printing, export and preview all use the
        ' same finished document.
        rpt.Run()
        Select Case gintPrintType
            Case 2
                Dim strPrinter As String = gstrPrinterNm
                If String.IsNullOrEmpty(strPrinter) Then strPrinter = gstrIniプリンター
                rpt.Document.Print(strPrinter)
                Me.Close()
            Case 3
                rpt.Document.Export(gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
            Case Else
                mviewer.Document = rpt.Document
                mbtn閉じる.Focus()
        End Select
    End Sub

    Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then Me.Close()
    End Sub

    Private Sub mbtn閉じる_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtn閉じる.Click
        Me.Close()
    End Sub

End Class
