' Builds a printed listing, grouped by customer, from the global table gdtbMain, using
' ActiveReports in unbound mode. The constructor loads an embedded layout and binds sections and
' controls by position. DataInitialize then registers the fields, fills the header and date-range
' labels, and sets the progress maximum. FetchData hands over one gdtbMain row per call and maps
' its DATA columns into D1 to D7 by transaction type. The group header looks up name and points in
' gdtbKyaku using the code that FetchData last wrote. The row cursor, line counter and row count
' are instance fields shared by these handlers, so gdtbMain must be filled before construction.
Imports System.Data.OracleClient
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Public Class RptLD1090_Out
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Zero-based cursor into gdtbMain, advanced once per FetchData call. Nothing in this class
    ''' resets it, so each instance walks the table once.
    ''' </summary>
    Dim mintI As Integer = 0
    ''' <summary>
    ''' Parity counter for the alternating detail background. DataInitialize sets it back to 0
    ''' before any detail formats.
    ''' </summary>
    Dim mintLineCnt As Integer = 1
    Dim mintDataMax As Integer
    ''' <summary>
    ''' Field initializers run during construction, so the row count is taken then. Rows added to
    ''' gdtbMain afterwards are not printed.
    ''' </summary>
    Dim mintDetailMax As Integer = gdtbMain.Rows.Count()
    ''' <summary>
    ''' Declared WithEvents so that assigning these fields in InitializeReport hooks the Handles
    ''' clauses of the Format handlers below. While a field is still Nothing, its handler never
    ''' fires.
    ''' </summary>
    Public WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader
    Private WithEvents GrpHKYAKU As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail
    Private WithEvents GrpFKYAKU As DataDynamics.ActiveReports.GroupFooter
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter

    Private txtHead As DataDynamics.ActiveReports.TextBox
    Private Label1 As DataDynamics.ActiveReports.Label
    Private Label3 As DataDynamics.ActiveReports.Label
    Private Label4 As DataDynamics.ActiveReports.Label
    Private txtPGMID As DataDynamics.ActiveReports.TextBox
    Private txtVer As DataDynamics.ActiveReports.TextBox
    Private txtSEQ As DataDynamics.ActiveReports.TextBox
    Private lblDATE As DataDynamics.ActiveReports.Label
    Private txtPage As DataDynamics.ActiveReports.TextBox
    Private Label6 As DataDynamics.ActiveReports.Label
    Private Label17 As DataDynamics.ActiveReports.Label
    Private lblKyakuCD As DataDynamics.ActiveReports.Label
    Private lblKyakuNm As DataDynamics.ActiveReports.Label
    Private Label18 As DataDynamics.ActiveReports.Label
    Private lblPoint As DataDynamics.ActiveReports.Label
    Private Label5 As DataDynamics.ActiveReports.Label
    Private Label19 As DataDynamics.ActiveReports.Label
    Private Label20 As DataDynamics.ActiveReports.Label
    Private Label21 As DataDynamics.ActiveReports.Label
    Private Label22 As DataDynamics.ActiveReports.Label
    Private Label23 As DataDynamics.ActiveReports.Label
    Private Label24 As DataDynamics.ActiveReports.Label
    Private Label25 As DataDynamics.ActiveReports.Label
    Private Label26 As DataDynamics.ActiveReports.Label
    Private Label27 As DataDynamics.ActiveReports.Label
    Private Label28 As DataDynamics.ActiveReports.Label
    Private Label29 As DataDynamics.ActiveReports.Label
    Private Line As DataDynamics.ActiveReports.Line
    Private Line1 As DataDynamics.ActiveReports.Line
    Private Label30 As DataDynamics.ActiveReports.Label
    Private lblDateS As DataDynamics.ActiveReports.Label
    Private Label31 As DataDynamics.ActiveReports.Label
    Private lblDateE As DataDynamics.ActiveReports.Label
    Private Label As DataDynamics.ActiveReports.Label
    Private Label2 As DataDynamics.ActiveReports.Label
    Private Label7 As DataDynamics.ActiveReports.Label
    Private Label8 As DataDynamics.ActiveReports.Label
    Private Label9 As DataDynamics.ActiveReports.Label
    Private Label10 As DataDynamics.ActiveReports.Label
    Private Label11 As DataDynamics.ActiveReports.Label
    Private Label12 As DataDynamics.ActiveReports.Label
    Private Label13 As DataDynamics.ActiveReports.Label
    Private Label14 As DataDynamics.ActiveReports.Label
    Private Label15 As DataDynamics.ActiveReports.Label
    Private Label16 As DataDynamics.ActiveReports.Label

    Public Sub New()
        MyBase.New()
        InitializeReport()
    End Sub

    Public Sub InitializeReport()
        ' The layout is read from an embedded resource, and each control is then taken by its
        ' index within its section. If the layout's control order changes, these casts bind the
        ' wrong control or throw InvalidCastException.
        Me.LoadLayout(Me.GetType(), "LD1090.RptLD1090_Out.rpx")
        Me.PageHeader = CType(Me.Sections("PageHeader"), DataDynamics.ActiveReports.PageHeader)
        Me.GrpHKYAKU = CType(Me.Sections("GrpHKYAKU"), DataDynamics.ActiveReports.GroupHeader)
        Me.Detail = CType(Me.Sections("Detail"), DataDynamics.ActiveReports.Detail)
        Me.GrpFKYAKU = CType(Me.Sections("GrpFKYAKU"), DataDynamics.ActiveReports.GroupFooter)
        Me.PageFooter = CType(Me.Sections("PageFooter"), DataDynamics.ActiveReports.PageFooter)
        Me.txtHead = CType(Me.PageHeader.Controls(0), DataDynamics.ActiveReports.TextBox)
        Me.Label1 = CType(Me.PageHeader.Controls(1), DataDynamics.ActiveReports.Label)
        Me.Label3 = CType(Me.PageHeader.Controls(2), DataDynamics.ActiveReports.Label)
        Me.Label4 = CType(Me.PageHeader.Controls(3), DataDynamics.ActiveReports.Label)
        Me.txtPGMID = CType(Me.PageHeader.Controls(4), DataDynamics.ActiveReports.TextBox)
        Me.txtVer = CType(Me.PageHeader.Controls(5), DataDynamics.ActiveReports.TextBox)
        Me.txtSEQ = CType(Me.PageHeader.Controls(6), DataDynamics.ActiveReports.TextBox)
        Me.lblDATE = CType(Me.PageHeader.Controls(7), DataDynamics.ActiveReports.Label)
        Me.txtPage = CType(Me.PageHeader.Controls(8), DataDynamics.ActiveReports.TextBox)
        Me.Label6 = CType(Me.PageHeader.Controls(9), DataDynamics.ActiveReports.Label)
        Me.Label17 = CType(Me.GrpHKYAKU.Controls(0), DataDynamics.ActiveReports.Label)
        Me.lblKyakuCD = CType(Me.GrpHKYAKU.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblKyakuNm = CType(Me.GrpHKYAKU.Controls(2), DataDynamics.ActiveReports.Label)
        Me.Label18 = CType(Me.GrpHKYAKU.Controls(3), DataDynamics.ActiveReports.Label)
        Me.lblPoint = CType(Me.GrpHKYAKU.Controls(4), DataDynamics.ActiveReports.Label)
        Me.Label5 = CType(Me.GrpHKYAKU.Controls(5), DataDynamics.ActiveReports.Label)
        Me.Label19 = CType(Me.GrpHKYAKU.Controls(6), DataDynamics.ActiveReports.Label)
        Me.Label20 = CType(Me.GrpHKYAKU.Controls(7), DataDynamics.ActiveReports.Label)
        Me.Label21 = CType(Me.GrpHKYAKU.Controls(8), DataDynamics.ActiveReports.Label)
        Me.Label22 = CType(Me.GrpHKYAKU.Controls(9), DataDynamics.ActiveReports.Label)
        Me.Label23 = CType(Me.GrpHKYAKU.Controls(10), DataDynamics.ActiveReports.Label)
        Me.Label24 = CType(Me.GrpHKYAKU.Controls(11), DataDynamics.ActiveReports.Label)
        Me.Label25 = CType(Me.GrpHKYAKU.Controls(12), DataDynamics.ActiveReports.Label)
        Me.Label26 = CType(Me.GrpHKYAKU.Controls(13), DataDynamics.ActiveReports.Label)
        Me.Label27 = CType(Me.GrpHKYAKU.Controls(14), DataDynamics.ActiveReports.Label)
        Me.Label28 = CType(Me.GrpHKYAKU.Controls(15), DataDynamics.ActiveReports.Label)
        Me.Label29 = CType(Me.GrpHKYAKU.Controls(16), DataDynamics.ActiveReports.Label)
        Me.Line = CType(Me.GrpHKYAKU.Controls(17), DataDynamics.ActiveReports.Line)
        Me.Line1 = CType(Me.GrpHKYAKU.Controls(18), DataDynamics.ActiveReports.Line)
        Me.Label30 = CType(Me.GrpHKYAKU.Controls(19), DataDynamics.ActiveReports.Label)
        Me.lblDateS = CType(Me.GrpHKYAKU.Controls(20), DataDynamics.ActiveReports.Label)
        Me.Label31 = CType(Me.GrpHKYAKU.Controls(21), DataDynamics.ActiveReports.Label)
        Me.lblDateE = CType(Me.GrpHKYAKU.Controls(22), DataDynamics.ActiveReports.Label)
        Me.Label = CType(Me.Detail.Controls(0), DataDynamics.ActiveReports.Label)
        Me.Label2 = CType(Me.Detail.Controls(1), DataDynamics.ActiveReports.Label)
        Me.Label7 = CType(Me.Detail.Controls(2), DataDynamics.ActiveReports.Label)
        Me.Label8 = CType(Me.Detail.Controls(3), DataDynamics.ActiveReports.Label)
        Me.Label9 = CType(Me.Detail.Controls(4), DataDynamics.ActiveReports.Label)
        Me.Label10 = CType(Me.Detail.Controls(5), DataDynamics.ActiveReports.Label)
        Me.Label11 = CType(Me.Detail.Controls(6), DataDynamics.ActiveReports.Label)
        Me.Label12 = CType(Me.Detail.Controls(7), DataDynamics.ActiveReports.Label)
        Me.Label13 = CType(Me.Detail.Controls(8), DataDynamics.ActiveReports.Label)
        Me.Label14 = CType(Me.Detail.Controls(9), DataDynamics.ActiveReports.Label)
        Me.Label15 = CType(Me.Detail.Controls(10), DataDynamics.ActiveReports.Label)
        Me.Label16 = CType(Me.Detail.Controls(11), DataDynamics.ActiveReports.Label)
    End Sub
#Region "ActiveReports Designer で生成されたコード"
#End Region

    'レポート定義体を初期化します
    Private Sub RptLD1090_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize
        ' Registers the unbound fields that DataInitialize and FetchData fill by name. Every
        ' string used with Me.Fields below must appear in this list.
        Me.Fields.Add("PGMID")
        Me.Fields.Add("VER")
        Me.Fields.Add("SEQ")
        Me.Fields.Add("DATE")

        Me.Fields.Add("TITLE")

        Me.Fields.Add("KYAKU")

        Me.Fields.Add("NO")
        Me.Fields.Add("DATE")
        Me.Fields.Add("TENPO")
        Me.Fields.Add("KINGAKU")
        Me.Fields.Add("TNAME")
        Me.Fields.Add("D1")
        Me.Fields.Add("D2")
        Me.Fields.Add("D3")
        Me.Fields.Add("D4")
        Me.Fields.Add("D5")
        Me.Fields.Add("D6")
        Me.Fields.Add("D7")

        '---------------------------------------------------------------------
        '   サブタイトル設定
        '---------------------------------------------------------------------
        Call sub検索条件設定処理()

        '---------------------------------------------------------------------
        'ヘッダー設定
        '---------------------------------------------------------------------
        Call subヘッダー項目設定処理()

        ' Restarting at 0 makes the first detail row use the even branch in Detail_Format, so it
        ' gets WhiteSmoke.
        mintLineCnt = 0

        Me.Fields("PGMID").Value = gstrPGMID
        Me.Fields("VER").Value = gstrVER
        ' The "#######0" pattern prints the sequence number with no grouping or padding, so 42
        ' becomes "42" and 0 becomes "0".
        Me.Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")     'SEQ番号
        ' Set once when data initializes, so every page shows the same print time rather than the
        ' time each page formats.
        Me.lblDATE.Text = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")           '現在日時取得

        Me.Fields("TITLE").Value = gHeaderTitle             'タイトル名

        ' Slot 0 holds the progress maximum. FetchData writes the running count into slot 1
        ' against it.
        gcntFP.mcntFPintPbar(0) = mintDetailMax             'プログレスバー最大カウント設定
    End Sub

    'レポートのデータ取得
    Private Sub RptLD1090_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData

        Dim objRow As DataRow           'データロー設定用オブジェクト

        ' With an empty gdtbMain this ends the data on the first call, and no detail or group
        ' sections print.
        If mintI >= mintDetailMax Then
            eArgs.EOF = True
            Exit Sub
        End If

        objRow = gdtbMain.Rows(mintI)

        ' The code is written to the header label as well as the field because GrpHKYAKU_Format
        ' parses this label text back into a lookup key. A DBNull KYAKU throws
        ' InvalidCastException here.
        lblKyakuCD.Text = Format(CType(objRow.Item("KYAKU"), Long), "0")
        Fields("KYAKU").Value = CType(objRow.Item("KYAKU"), Long)

        Me.Fields("NO").Value = CType(objRow.Item("NO"), Integer)
        ' The date is stored as an integer and split by the literal slashes in the pattern, so
        ' 12345678 prints as "1234/56/78".
        Me.Fields("DATE").Value = Format(CType(objRow.Item("DATE"), Integer), "0000/00/00")
        ' Only the integer code is passed, and whatever gFnc店舗名称取得 returns is shown in place of
        ' the code.
        Me.Fields("TENPO").Value = gFnc店舗名称取得(CType(objRow.Item("TENPO"), Integer))
        ' Thousands separators are added, so 1234567 prints as "1,234,567" and -500 as "-500".
        Me.Fields("KINGAKU").Value = Format(CType(objRow.Item("KINGAKU"), Integer), "#,##0")
        Me.Fields("TNAME").Value = CType(objRow.Item("TNAME"), String)

        ' The transaction type decides which DATA columns fill D1 to D7. Type 7, and any type not
        ' listed, assigns no D field in this fetch, so they start blank for each row.
        For Each strD As String In New String() {"D1", "D2", "D3", "D4", "D5", "D6", "D7"}
            Me.Fields(strD).Value = ""
        Next
        ' Each case below reads a different subset of DATA columns. Every column a case reads must
        ' be non-null for that type, otherwise the Integer conversion throws.
        Select Case CType(objRow.Item("TYPE"), Integer)

            ' D1 to D4 come from DATA1, DATA2, DATA4 and DATA5, so DATA3 is skipped. The last
            ' three columns stay blank.
            Case 1, 6, 9
                Me.Fields("D1").Value = Format(CType(objRow.Item("DATA1"), Integer), "#,##0")
                Me.Fields("D2").Value = Format(CType(objRow.Item("DATA2"), Integer), "#,##0")
                Me.Fields("D3").Value = Format(CType(objRow.Item("DATA4"), Integer), "#,##0")
                Me.Fields("D4").Value = Format(CType(objRow.Item("DATA5"), Integer), "#,##0")
                Me.Fields("D5").Value = ""
                Me.Fields("D6").Value = ""
                Me.Fields("D7").Value = ""

            ' Like types 1, 6 and 9 for D1 to D4, but D5 is the literal "0" and D6 and D7 show
            ' DATA8 and DATA9.
            Case 4
                Me.Fields("D1").Value = Format(CType(objRow.Item("DATA1"), Integer), "#,##0")
                Me.Fields("D2").Value = Format(CType(objRow.Item("DATA2"), Integer), "#,##0")
                Me.Fields("D3").Value = Format(CType(objRow.Item("DATA4"), Integer), "#,##0")
                Me.Fields("D4").Value = Format(CType(objRow.Item("DATA5"), Integer), "#,##0")
                Me.Fields("D5").Value = "0"
                Me.Fields("D6").Value = Format(CType(objRow.Item("DATA8"), Integer), "#,##0")
                Me.Fields("D7").Value = Format(CType(objRow.Item("DATA9"), Integer), "#,##0")

            ' D5 is DATA8 with its sign flipped and D6 is DATA8 as stored. For DATA8 = 300, D5
            ' prints "-300" and D6 prints "300". Negating Integer.MinValue overflows and throws
            ' OverflowException.
            Case 5
                Me.Fields("D1").Value = Format(CType(objRow.Item("DATA1"), Integer), "#,##0")
                Me.Fields("D2").Value = Format(CType(objRow.Item("DATA2"), Integer), "#,##0")
                Me.Fields("D3").Value = Format(CType(objRow.Item("DATA4"), Integer), "#,##0")
                Me.Fields("D4").Value = Format(CType(objRow.Item("DATA5"), Integer), "#,##0")
                Me.Fields("D5").Value = Format(CType(objRow.Item("DATA8"), Integer) * (-1), "#,##0")
                Me.Fields("D6").Value = Format(CType(objRow.Item("DATA8"), Integer), "#,##0")
                Me.Fields("D7").Value = "0"

            Case 7

            ' Same as type 4 except that D7 is "0" instead of DATA9.
            Case 8
                Me.Fields("D1").Value = Format(CType(objRow.Item("DATA1"), Integer), "#,##0")
                Me.Fields("D2").Value = Format(CType(objRow.Item("DATA2"), Integer), "#,##0")
                Me.Fields("D3").Value = Format(CType(objRow.Item("DATA4"), Integer), "#,##0")
                Me.Fields("D4").Value = Format(CType(objRow.Item("DATA5"), Integer), "#,##0")
                Me.Fields("D5").Value = "0"
                Me.Fields("D6").Value = Format(CType(objRow.Item("DATA8"), Integer), "#,##0")
                Me.Fields("D7").Value = "0"

            ' D2 comes from DATA7 rather than DATA2. D3, D5, D6 and D7 are blank and only D4 uses
            ' DATA5.
            Case 10
                Me.Fields("D1").Value = Format(CType(objRow.Item("DATA1"), Integer), "#,##0")
                Me.Fields("D2").Value = Format(CType(objRow.Item("DATA7"), Integer), "#,##0")
                Me.Fields("D3").Value = ""
                Me.Fields("D4").Value = Format(CType(objRow.Item("DATA5"), Integer), "#,##0")
                Me.Fields("D5").Value = ""
                Me.Fields("D6").Value = ""
                Me.Fields("D7").Value = ""
            ' D6 and D7 both show DATA8, while D5 stays blank.
            Case 61
                Me.Fields("D1").Value = Format(CType(objRow.Item("DATA1"), Integer), "#,##0")
                Me.Fields("D2").Value = Format(CType(objRow.Item("DATA2"), Integer), "#,##0")
                Me.Fields("D3").Value = Format(CType(objRow.Item("DATA4"), Integer), "#,##0")
                Me.Fields("D4").Value = Format(CType(objRow.Item("DATA5"), Integer), "#,##0")
                Me.Fields("D5").Value = ""
                Me.Fields("D6").Value = Format(CType(objRow.Item("DATA8"), Integer), "#,##0")
                Me.Fields("D7").Value = Format(CType(objRow.Item("DATA8"), Integer), "#,##0")

            ' Matches type 5 for D1 to D6, including the negated D5, but leaves D7 blank.
            Case 62
                Me.Fields("D1").Value = Format(CType(objRow.Item("DATA1"), Integer), "#,##0")
                Me.Fields("D2").Value = Format(CType(objRow.Item("DATA2"), Integer), "#,##0")
                Me.Fields("D3").Value = Format(CType(objRow.Item("DATA4"), Integer), "#,##0")
                Me.Fields("D4").Value = Format(CType(objRow.Item("DATA5"), Integer), "#,##0")
                Me.Fields("D5").Value = Format(CType(objRow.Item("DATA8"), Integer) * (-1), "#,##0")
                Me.Fields("D6").Value = Format(CType(objRow.Item("DATA8"), Integer), "#,##0")
                Me.Fields("D7").Value = ""

        End Select

        ' The cursor advances before the progress update, so slot 1 holds the number of rows
        ' already supplied. After the last row it equals mintDetailMax.
        mintI += 1

        gcntFP.mcntFPintPbar(1) = mintI
        ' The count in slot 1 is handed to the progress display through this call with argument 6.
        gcntFP.cntsubFP_Disp(6)

        ' Tells ActiveReports that this call supplied a row. It keeps calling FetchData until the
        ' check above sets EOF.
        eArgs.EOF = False
    End Sub

    ''' <summary>
    ''' Shades alternate detail rows. Starting from 0, rows 1, 3, 5 get WhiteSmoke and rows 2, 4, 6
    ''' get White.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        If mintLineCnt Mod 2 = 0 Then
            Detail.BackColor = Color.WhiteSmoke
        Else
            Detail.BackColor = Color.White
        End If
        mintLineCnt += 1
    End Sub

    Private Sub subヘッダー項目設定処理()
    End Sub

    ''' <summary>
    ''' Copies the from/to date text of the print-range form straight into the header labels,
    ''' unparsed. Whatever the user typed is printed as is.
    ''' </summary>
    Private Sub sub検索条件設定処理()

        With gFrmプリント範囲

            Me.lblDateS.Text = .txt日付From.Text    '発生日付(自)
            Me.lblDateE.Text = .txt日付To.Text    '発生日付(至)

        End With
    End Sub

    ''' <summary>
    ''' Relies on FetchData having already written the current row's code into lblKyakuCD before the
    ''' header formats.
    ''' </summary>
    Private Sub GrpHKYAKU_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpHKYAKU.Format

        Dim key(0) As Object
        ' Converting the label text to Long throws InvalidCastException if the text is not
        ' numeric.
        key(0) = CType(Me.lblKyakuCD.Text, Long)
        ' DataRowCollection.Find needs gdtbKyaku to have a one-column primary key matching this
        ' single-element key array. Otherwise it throws MissingPrimaryKeyException, and for an
        ' unknown code it returns Nothing.
        Dim objRow As DataRow = gdtbKyaku.Rows.Find(key)

        ' If the customer code is not found, the name and point labels are left blank.
        If objRow Is Nothing Then
            Me.lblKyakuNm.Text = ""
            Me.lblPoint.Text = ""
        Else
            Me.lblKyakuNm.Text = CType(objRow.Item("NAME"), String)
            ' Points use the same thousands grouping as the amounts, so 12000 prints as "12,000".
            Me.lblPoint.Text = Format(CType(objRow.Item("POINT"), Integer), "#,##0")
        End If

    End Sub

    Private Sub GrpFKYAKU_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFKYAKU.Format

    End Sub

End Class
