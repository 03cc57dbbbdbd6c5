' Stands in for the ActiveReports report engine (no product code recalled; written from the callers).
' The finished document (pages as text), its "printer" (a spool file), its "PDF" export (a text
' file) and the viewer (a read-only multiline TextBox).

Namespace DataDynamics.ActiveReports.Document

    Public Class Document
        Public ReadOnly Property Pages As New List(Of String)

        'ページを改ページ (FF) で区切った全文
        Public ReadOnly Property Text As String
            Get
                Return String.Join(vbFormFeed, Pages)
            End Get
        End Property

        '印刷: 環境変数 LD1090_PRINTER_SPOOL のファイル、なければ exe の隣の spool\<プリンター名>.txt に追記
        Public Sub Print(ByVal printerName As String)
            Dim strFile As String = Environment.GetEnvironmentVariable("LD1090_PRINTER_SPOOL")
            If String.IsNullOrEmpty(strFile) Then
                Dim strName As String = If(String.IsNullOrEmpty(printerName), "default", printerName)
                For Each c As Char In Path.GetInvalidFileNameChars()
                    strName = strName.Replace(c, "_"c)
                Next
                strFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "spool", strName & ".txt")
            End If
            Dim strDir As String = Path.GetDirectoryName(Path.GetFullPath(strFile))
            Directory.CreateDirectory(strDir)
            File.AppendAllText(strFile, Text & vbFormFeed)
        End Sub

        'PDF 書出し: ページをテキストでそのファイルに書く
        Public Sub Export(ByVal fileName As String)
            File.WriteAllText(fileName, Text)
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports

    Public Class Viewer
        Inherits System.Windows.Forms.TextBox

        Private mdoc As Global.DataDynamics.ActiveReports.Document.Document

        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            WordWrap = False
            ScrollBars = ScrollBars.Both
            Font = New Font("Noto Sans Mono CJK JP", 10)        '全角が半角 2 文字分の等幅
            If Font.Name <> "Noto Sans Mono CJK JP" Then Font = New Font(FontFamily.GenericMonospace, 10)
        End Sub

        Public Property Document As Global.DataDynamics.ActiveReports.Document.Document
            Get
                Return mdoc
            End Get
            Set(ByVal value As Global.DataDynamics.ActiveReports.Document.Document)
                mdoc = value
                MyBase.Text = String.Join(vbCrLf & New String("="c, 40) & vbCrLf, value.Pages)
            End Set
        End Property
    End Class

End Namespace
