''' <summary>
''' 設定画面（Shift+F5）：画面定義ファイルのプリンターを選んで書き戻す。
''' </summary>
Public Class FrmLD1090_設定
    Inherits Form

    ''' <summary>
    ''' DropDown style lets the user type a printer name that is not in the installed list.
    ''' </summary>
    Private cmbプリンター As New ComboBox With {.Name = "cmbプリンター", .DropDownStyle = ComboBoxStyle.DropDown,
                                               .Location = New Point(110, 20), .Width = 300}
    Private btnOK As New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(230, 66), .Height = 30}
    Private btnCancel As New Button With {.Name = "btnCancel", .Text = "キャンセル", .Location = New Point(320, 66), .Height = 30,
                                          .DialogResult = DialogResult.Cancel}
    Private mstrFile As String
    Private mXml画面定義 As mFrmLD1090.XmlData
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmLD1090.XmlData))
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    Public Sub New()
        Me.Text = gstrPGMID & " 設定"
        Me.Font = New Font("Noto Sans CJK JP", 10)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ClientSize = New Size(430, 110)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        ' The installed printers are read once, when the form is built.
        For Each strPrinter As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cmbプリンター.Items.Add(strPrinter)
        Next
        Me.Controls.AddRange(New Control() {New Label With {.Text = "プリンター", .Location = New Point(12, 23), .AutoSize = True},
                                            cmbプリンター, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        AddHandler btnOK.Click, AddressOf btnOK_Click
    End Sub

    Private Sub FrmLD1090_設定_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The global application path and the screen's definition file name are joined by plain
        ' concatenation.
        mstrFile = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        Try
            Using sr As New System.IO.StreamReader(mstrFile, Shift_JIS)
                mXml画面定義 = CType(serializer.Deserialize(sr), mFrmLD1090.XmlData)
            End Using
        Catch ex As Exception
            ' On a read error, message 90 is shown if it exists and the form closes. Exit Sub
            ' keeps the combo box from being filled.
            If gobjCommDB.FncGET_MSG(90, 90) Then MsgBox(gobjCommDB.mstrMsg_1) 'ファイルの読み込みエラー
            Me.Close()
            Exit Sub
        End Try
        ' If() turns a Nothing printer into "" before Trim.
        cmbプリンター.Text = If(mXml画面定義.Xmlプリンター, "").Trim
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The whole definition read at Load is written back; only the printer value changes.
        mXml画面定義.Xmlプリンター = cmbプリンター.Text.Trim
        ' Overwrites the file. A write error is not caught here.
        Using sw As New System.IO.StreamWriter(mstrFile, False, Shift_JIS)
            serializer.Serialize(sw, mXml画面定義)
        End Using
        ' The global value and header slot 11 are updated too, so the screen shows the new printer
        ' without reloading.
        gstrPrinterNm = mXml画面定義.Xmlプリンター
        gFrmプリント範囲.CntHP.mcntHP_NAME(11) = gstrPrinterNm
        gFrmプリント範囲.CntHP.mcntHP_Disp()
        Me.Close()
    End Sub
End Class
