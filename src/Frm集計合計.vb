Imports System.Data.OracleClient

''' <summary>
''' 集計合計: groups the point history (urtzm) as the parameters say and puts the rows into
''' gudtOutTable_1. Shown modally, it runs its query, then closes itself.
''' </summary>
Public Class Frm集計合計
    Inherits Form

    Public gcnnMate As OracleConnection
    Public gobjCommDB As ClsCommDB
    ''' <summary>
    ''' Only 1 sends the result to gudtOutTable_1; any other value discards it.
    ''' </summary>
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    ''' <summary>
    ''' Shows the message label and its message 37 only when True.
    ''' </summary>
    Public gblnFrmDisp As Boolean
    ''' <summary>
    ''' Each run replaces this with a new table rather than filling the old one.
    ''' </summary>
    Public gudtOutTable_1 As New DataTable

    Public Structure Para基本
        Dim intGroup As Integer             '集計順（-1 集計しない）
        Dim blnWhereFlag As Boolean
        Dim lngFrom As Long
        Dim lngTo As Long
    End Structure
    Public Structure ParaFlag
        Dim blnGetFlag As Boolean
    End Structure
    Public Structure Paraヒント
        Dim strHinto As String
    End Structure
    ''' <summary>
    ''' Indexed by item number; only the keys of mstr基本列 are read.
    ''' </summary>
    Public gPara基本(30) As Para基本
    ''' <summary>
    ''' Only element 20 is read; it decides whether any query is run.
    ''' </summary>
    Public gPara取得(30) As ParaFlag
    ''' <summary>
    ''' Only the keys of mstr明細列 are read; each True adds one SUM column.
    ''' </summary>
    Public gPara明細(20) As ParaFlag
    ''' <summary>
    ''' Only element 4 is used, placed straight after SELECT.
    ''' </summary>
    Public gParaヒント(10) As Paraヒント

    '基本項目の列名と別名
    ReadOnly mstr基本列 As New Dictionary(Of Integer, String()) From {
        {1, {"udate", "GDATE"}}, {2, {"utime", "GTIME"}}, {3, {"tenpo", "GTENPO"}},
        {4, {"regno", "GREGNO"}}, {11, {"tanto", "GTANTO"}}, {12, {"kyaku", "GKAYKU"}},
        {16, {"denp", "GDENP"}}, {20, {"regno", "GREGNO"}}, {22, {"dkubn", "GDKUBN"}}}
    '明細項目の列名
    ReadOnly mstr明細列 As New Dictionary(Of Integer, String) From {
        {1, "KSUU"}, {2, "KOSU"}, {4, "DKEIS"}, {5, "URKEI"}, {7, "NEBKS"}, {8, "OTAXT"}, {9, "ITAXT"}, {10, "HTAXT"}}

    Dim lblMsg As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    Public Sub New()
        Me.Text = "集計"
        Me.ClientSize = New Size(300, 60)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.Controls.Add(lblMsg)
        ' Parameters are reset here, so callers set them after New and before showing the form.
        subPara_new()
    End Sub

    ''' <summary>全パラメータを初期化する。</summary>
    Public Sub subPara_new()
        For intI As Integer = 0 To gPara基本.Length - 1
            ' -1 means "not grouped"; 0 is a valid first position.
            gPara基本(intI) = New Para基本 With {.intGroup = -1}
        Next
        ' Array.Clear resets each structure to its defaults: flags False and hints Nothing.
        Array.Clear(gPara取得, 0, gPara取得.Length)
        Array.Clear(gPara明細, 0, gPara明細.Length)
        Array.Clear(gParaヒント, 0, gParaヒント.Length)
    End Sub

    Private Sub Frm集計合計_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            lblMsg.Visible = gblnFrmDisp
            If gblnFrmDisp AndAlso gobjCommDB.FncGET_MSG(37, 37) Then lblMsg.Text = gobjCommDB.mstrMsg_1
            ' The query is queued to run after this event returns, so ShowDialog is already
            ' running its message loop when sub集計実行 closes the form.
            Me.BeginInvoke(New MethodInvoker(AddressOf sub集計実行))
        End If
    End Sub

    ''' <summary>urtzm を集計して gudtOutTable_1 に入れ、閉じる。</summary>
    Private Sub sub集計実行()
        Dim lstGroup As New List(Of Integer)
        For Each intN As Integer In mstr基本列.Keys
            If gPara基本(intN).intGroup >= 0 Then lstGroup.Add(intN)
        Next
        ' Columns are ordered by intGroup ascending. With tanto (11) at 0 and tenpo (3) at 1, the
        ' select starts "tanto AS GTANTO, tenpo AS GTENPO".
        lstGroup.Sort(Function(a, b) gPara基本(a).intGroup.CompareTo(gPara基本(b).intGroup))

        Dim lstSelect As New List(Of String)
        Dim lstGroupBy As New List(Of String)
        For Each intN As Integer In lstGroup
            ' The SELECT list holds the grouping columns first, then the sums, in list order.
            lstSelect.Add(mstr基本列(intN)(0) & " AS " & mstr基本列(intN)(1))
            lstGroupBy.Add(mstr基本列(intN)(0))
        Next
        For Each intN As Integer In mstr明細列.Keys
            If gPara明細(intN).blnGetFlag Then
                ' Setting gPara明細(5) adds "SUM(URKEI) AS URI_PH_URKEI".
                lstSelect.Add("SUM(" & mstr明細列(intN) & ") AS URI_PH_" & mstr明細列(intN))
            End If
        Next

        Dim cmd As New OracleCommand("", gcnnMate)
        Dim lstWhere As New List(Of String)
        For Each intN As Integer In mstr基本列.Keys
            If gPara基本(intN).blnWhereFlag Then
                ' Bind names are F or T plus the item number: item 3 gives "tenpo BETWEEN :F3 AND
                ' :T3", inclusive at both ends.
                lstWhere.Add(mstr基本列(intN)(0) & " BETWEEN :F" & intN & " AND :T" & intN)
                cmd.Parameters.AddWithValue("F" & intN, gPara基本(intN).lngFrom)
                cmd.Parameters.AddWithValue("T" & intN, gPara基本(intN).lngTo)
            End If
        Next

        Dim strSQL As String = ""
        ' Without gPara取得(20), no SQL is built and the result is an empty table with no columns.
        If gPara取得(20).blnGetFlag Then
            ' The hint is joined with no separator, so a non-empty hint needs its own trailing
            ' space; Nothing adds nothing.
            strSQL = "SELECT " & gParaヒント(4).strHinto & String.Join(", ", lstSelect) & " FROM urtzm"
            If lstWhere.Count > 0 Then strSQL &= " WHERE " & String.Join(" AND ", lstWhere)
            If lstGroupBy.Count > 0 Then strSQL &= " GROUP BY " & String.Join(", ", lstGroupBy)
        End If
        cmd.CommandText = strSQL

        Dim dtb As New DataTable
        If strSQL <> "" Then Call New OracleDataAdapter(cmd).Fill(dtb)
        If gintDataTableNo = 1 Then gudtOutTable_1 = dtb
        ' Closing ends the modal display and returns control to the caller.
        Me.Close()
    End Sub
End Class
