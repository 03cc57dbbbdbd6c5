Imports System.Reflection
Imports Npgsql

''' <summary>
''' Runs the program in this process as its start does (a fresh set of globals stands for a new
''' process), presses its keys through the print-range form's key handler and answers its dialogs.
''' </summary>
Public Module Driver

    Public ReadOnly AppPath As String = Application.StartupPath
    ReadOnly timers As New List(Of Timer)

    ''' <summary>Runs SQL on the database stand-in.</summary>
    Public Sub Sql(ByVal strSQL As String)
        Using cnn As New NpgsqlConnection("Host=127.0.0.1;Port=15432;Database=ld1090;Username=ld1090;Password=ld1090")
            cnn.Open()
            Call New NpgsqlCommand(strSQL, cnn).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Empties the history and masters, then puts in the given rows.</summary>
    Public Sub History(ByVal ParamArray rows() As String)
        Sql("DELETE FROM urtzm; DELETE FROM kmf; DELETE FROM tenpo")
        For Each r As String In rows
            Sql(r)
        Next
    End Sub

    ''' <summary>
    ''' Starts the program with fresh globals and runs steps on the print-range form once it is
    ''' shown. The steps end with F1, which ends the program.
    ''' </summary>
    Public Sub RunProgram(ByVal steps As Action(Of Frmプリント範囲.mFrmプリント範囲))
        gobjCommDB = New ClsCommDB
        gobjTenpo = New Cls名称Master("tenpo", "tenpo")
        gobjKmf = New Cls名称Master("kmf", "kyaku")
        gobjSname = New Clsその他名
        gobjSystm = New Clsシステム
        gobjDbnri = New ClsMaster : gobjBunri = New ClsMaster : gobjBumon = New ClsMaster
        gobjTanto = New ClsMaster : gobjSiire = New ClsMaster : gobjMaker = New ClsMaster
        gobjSyohn = New ClsMaster : gobjClass = New ClsMaster : gobjEigyo = New ClsMaster
        gobjRegmf = New ClsMaster : gFrmMs_Get = New ClsMaster
        gFrm集計合計 = New Frm集計合計
        gFrmプリント範囲 = New Frmプリント範囲.mFrmプリント範囲
        gcntFP = gFrmプリント範囲.CntFP
        mcnnMate = New System.Data.OracleClient.OracleConnection
        gdtbMain = New DataTable
        gdtbKyaku = New DataTable

        Dim frm As Frmプリント範囲.mFrmプリント範囲 = gFrmプリント範囲
        Dim err As Exception = Nothing
        Dim fail As Action(Of Exception) =
            Sub(ex)
                err = If(err, ex)
                For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse().ToArray()
                    If Not TypeOf f Is mFrmLD1090 Then f.Close()
                Next
            End Sub
        Dim handler As New Threading.ThreadExceptionEventHandler(Sub(s, e) fail(e.Exception))
        AddHandler Application.ThreadException, handler
        AddHandler frm.Shown, Sub() frm.BeginInvoke(Sub()
                                                        Try
                                                            steps(frm)
                                                        Catch ex As Exception
                                                            fail(ex)
                                                        End Try
                                                    End Sub)
        Try
            Application.Run(New mFrmLD1090)
        Finally
            RemoveHandler Application.ThreadException, handler
            For Each t As Timer In timers
                t.Dispose()
            Next
            timers.Clear()
        End Try
        If err IsNot Nothing Then Throw New Exception("the program failed", err)
    End Sub

    ''' <summary>Presses a key (Keys.F5, Keys.F1 Or Keys.Shift, ...) on the print-range form.</summary>
    Public Sub Press(ByVal frm As Form, ByVal key As Keys)
        frm.GetType().GetMethod("mFrmプリント範囲_KeyDown", BindingFlags.NonPublic Or BindingFlags.Instance) _
           .Invoke(frm, New Object() {frm, New KeyEventArgs(key)})
    End Sub

    ''' <summary>
    ''' Answers the next dialog that opens while the following steps run: answer gets the dialog
    ''' form and closes it. Returns the texts of the message boxes seen.
    ''' </summary>
    Public Function Answer(ByVal answerDialog As Action(Of Form)) As List(Of String)
        Dim seen As New List(Of String)
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim tmr As New Timer With {.Interval = 200}
        timers.Add(tmr)
        AddHandler tmr.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If known.Contains(f) OrElse Not f.Visible Then Continue For
                    known.Add(f)
                    Dim fld As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If fld IsNot Nothing Then
                        seen.Add(CStr(fld.GetValue(f)))
                        f.Close()
                    Else
                        answerDialog(f)
                    End If
                Next
            End Sub
        tmr.Start()
        Return seen
    End Function

    ''' <summary>Types a file name into the save dialog and presses Save.</summary>
    Public Function SaveAs(ByVal strFile As String) As Action(Of Form)
        Return Sub(f)
                   Dim cmb As ComboBox = AllControls(f).OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                   cmb.Text = strFile
                   AllControls(f).OfType(Of Button).First(Function(b) b.Text.Contains("Save")).PerformClick()
               End Sub
    End Function

    Public Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>Sets the print range: stores, dates (yyyy/MM/dd), customers.</summary>
    Public Sub Range(ByVal frm As Frmプリント範囲.mFrmプリント範囲, ByVal store As String, ByVal dates As String, ByVal customers As String)
        frm.txt店舗From.Text = store.Split("-"c)(0) : frm.txt店舗To.Text = store.Split("-"c)(1)
        frm.txt日付From.Text = dates.Split("-"c)(0) : frm.txt日付To.Text = dates.Split("-"c)(1)
        frm.txt得意先From.Text = customers.Split("-"c)(0) : frm.txt得意先To.Text = customers.Split("-"c)(1)
    End Sub
End Module

''' <summary>Sample point history: customers 1001 and 1002 in December 2026, and slips out of range.</summary>
Public Module Sample
    Public Const Dates As String = "2026/12/01-2026/12/31"

    Public Function Row(ByVal udate As Integer, ByVal tenpo As Integer, ByVal denp As Integer, ByVal kyaku As Long, ByVal dkubn As Integer,
                        ByVal ParamArray values() As Integer) As String
        Dim cols() As String = {"ksuu", "kosu", "dkeis", "urkei", "nebks", "otaxt", "itaxt", "htaxt"}
        Return String.Format("INSERT INTO urtzm (udate, utime, tenpo, regno, denp, kyaku, dkubn{0}) VALUES ({1}, 1000, {2}, 1, {3}, {4}, {5}{6})",
                             String.Concat(cols.Take(values.Length).Select(Function(c) ", " & c)), udate, tenpo, denp, kyaku, dkubn,
                             String.Concat(values.Select(Function(v) ", " & v)))
    End Function

    Public Sub Load()
        History("INSERT INTO kmf VALUES (1001, '山田太郎'), (1002, '佐藤花子')",
                "INSERT INTO tenpo VALUES (1, '本店'), (2, '駅前店')",
                Row(20261201, 1, 1, 1001, 1, 1000), Row(20261201, 1, 1, 1001, 2, 500), Row(20261201, 1, 1, 1001, 28, 100, 15, 0, 115),
                Row(20261205, 2, 2, 1001, 1, 2000), Row(20261205, 2, 2, 1001, 28, 115, 20, 50, 85),
                Row(20261203, 1, 3, 1002, 1, 300), Row(20261203, 1, 3, 1002, 28, 0, 3, 0, 3),
                Row(20261110, 1, 4, 1001, 1, 800), Row(20261110, 1, 4, 1001, 28, 0, 8, 0, 8),
                Row(20261202, 3, 5, 1002, 1, 900), Row(20261202, 3, 5, 1002, 28, 3, 9, 0, 12),
                Row(20261202, 1, 6, 2000, 1, 700), Row(20261202, 1, 6, 2000, 28, 0, 7, 0, 7))
    End Sub
End Module
