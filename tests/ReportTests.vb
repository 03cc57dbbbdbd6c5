''' <summary>The report: F5 preview, F6 print, F7 PDF; and its printer.</summary>
<Collection("program")>
Public Class ReportTests

    ''' <summary>Runs F5 over the given stores and customers; returns the preview's text.</summary>
    Private Function Preview(ByVal stores As String, ByVal customers As String) As String
        Dim strText As String = Nothing
        RunProgram(Sub(frm)
                       Range(frm, stores, Dates, customers)
                       Answer(Sub(f)
                                  ' Single fails unless the preview holds exactly one TextBox; the
                                  ' failure reaches RunProgram through the thread-exception
                                  ' handler.
                                  strText = AllControls(f).OfType(Of TextBox).Single().Text
                                  f.Close()
                              End Sub)
                       Press(frm, Keys.F5)
                       Press(frm, Keys.F1)
                   End Sub)
        Return strText
    End Function

    <Fact>
    Public Sub F5_ShowsThePointHistoryPerCustomer()
        Sample.Load()
        Dim strText As String = Preview("1-2", "1000-1999")
        ' Lines split on CRLF and runs of spaces are squeezed to one, so column padding does not
        ' matter.
        Dim lines() As String = strText.Split({vbCrLf}, StringSplitOptions.None).Select(Function(l) String.Join(" ", l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))).ToArray()
        ' The header's 85 is the last value of slip 2's points row. Each slip ends at first +
        ' second - third: 100+15-0=115, then 115+20-50=85.
        Assert.Contains("顧客コード 1001 山田太郎 ポイント 85 期間 2026/12/01 ～ 2026/12/31", lines)
        ' 1,500 sums slip 1's two sales rows, 1000 and 500. That slip mixes types 1 and 2, which
        ' gives a different label from the type-1-only slips.
        Assert.Contains("1 2026/12/01 本店 1,500 現金他 100 15 0 115", lines)
        Assert.Contains("2 2026/12/05 駅前店 2,000 現金 115 20 50 85", lines)
        Assert.Contains("顧客コード 1002 佐藤花子 ポイント 3 期間 2026/12/01 ～ 2026/12/31", lines)
        Assert.Contains("1 2026/12/03 本店 300 現金 0 3 0 3", lines)
    End Sub

    <Fact>
    Public Sub F5_ARowOfAnUnlistedTypePrintsNoPointsOfTheRowBefore()
        ' slip 42 has no sales and earns points with nothing held: its type is none of those listed
        History("INSERT INTO kmf VALUES (3003, '型外')",
                Row(20261210, 1, 41, 3003, 1, 1000), Row(20261210, 1, 41, 3003, 28, 100, 10, 0, 110),
                Row(20261210, 1, 42, 3003, 28, 110, 5, 0, 115))
        Dim strText As String = Preview("1-1", "3003-3003")
        ' 110 is slip 41's closing points, so it must not appear anywhere after slip 42's line.
        Assert.DoesNotContain("110", strText.Substring(strText.IndexOf(" 2 2026/12/10")))
    End Sub

    <Fact>
    Public Sub F6_PrintsTheReportToThePrinterStandInsSpool()
        Sample.Load()
        ' The spool file is named after the printer and deleted first, so only this run's output
        ' is read.
        Dim strSpool As String = IO.Path.Combine(AppPath, "spool", "PRN-6.txt")
        If IO.File.Exists(strSpool) Then IO.File.Delete(strSpool)
        RunProgram(Sub(frm)
                       ' Set after start-up has run, so the F6 below prints to this name.
                       gstrPrinterNm = "PRN-6"
                       Range(frm, "1-2", Dates, "1000-1999")
                       Press(frm, Keys.F6)
                       ' Success is read from the footer message, since no watcher is armed for
                       ' F6.
                       Assert.Equal("印刷しました。", frm.CntFP.mcntFPstrMsg)
                       Press(frm, Keys.F1)
                   End Sub)
        ' The raw text is checked with its spaces kept, so the name's padding after the code is
        ' part of the check.
        Assert.Contains("顧客コード 1001       山田太郎", IO.File.ReadAllText(strSpool))
    End Sub

    <Fact>
    Public Sub F7_WritesTheReportIntoTheChosenPdfFile()
        Sample.Load()
        Dim strFile As String = IO.Path.Combine(AppPath, "report.PDF")
        If IO.File.Exists(strFile) Then IO.File.Delete(strFile)
        RunProgram(Sub(frm)
                       Range(frm, "1-2", Dates, "1000-1999")
                       ' SaveAs types the full path into the dialog's editable combo box and
                       ' clicks Save.
                       Answer(SaveAs(strFile))
                       Press(frm, Keys.F7)
                       Press(frm, Keys.F1)
                   End Sub)
        ' The check needs the header line to be stored as readable text in the file.
        Assert.Contains("顧客コード 1001       山田太郎", IO.File.ReadAllText(strFile))
    End Sub

    <Fact>
    Public Sub ShiftF5_SetsThePrinter_InTheHeaderAndForTheNextStart()
        RunProgram(Sub(frm)
                       Answer(Sub(f)
                                  ' AllControls searches nested containers, because the combo box
                                  ' need not sit directly on the form.
                                  AllControls(f).First(Function(c) c.Name = "cmbプリンター").Text = "PRN-1"
                                  CType(AllControls(f).First(Function(c) c.Name = "btnOK"), Button).PerformClick()
                              End Sub)
                       Press(frm, Keys.F5 Or Keys.Shift)
                       ' Header slot 11 shows the chosen printer.
                       Assert.Equal("PRN-1", frm.CntHP.mcntHP_NAME(11))
                       Press(frm, Keys.F1)
                   End Sub)
        ' With fresh globals, both the header and gstrPrinterNm must get the printer back.
        RunProgram(Sub(frm)
                       Assert.Equal("PRN-1", frm.CntHP.mcntHP_NAME(11))
                       Assert.Equal("PRN-1", gstrPrinterNm)
                       Press(frm, Keys.F1)
                   End Sub)
    End Sub

End Class
