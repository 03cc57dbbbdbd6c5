''' <summary>The print-range form and the aggregation it drives.</summary>
<Collection("program")>
Public Class RangeTests

    ''' <summary>
    ''' Each case is a wrong input: month 13 and day 45 in the first date, or a store range whose
    ''' start is above its end.
    ''' </summary>
    <Theory>
    <InlineData("1-2", "2026/13/45-2026/12/31")>
    <InlineData("2-1", Sample.Dates)>
    Public Sub WrongInput_F5ShowsTheInputErrorAndRunsNothing(ByVal stores As String, ByVal dates As String)
        Sample.Load()
        Dim seen As List(Of String) = Nothing
        RunProgram(Sub(frm)
                       Range(frm, stores, dates, "1000-1999")
                       ' The watcher is armed before F5 so that any message box F5 opened would be
                       ' recorded; the error must appear only in the footer message.
                       seen = Answer(Sub(f) f.Close())
                       Press(frm, Keys.F5)
                       Assert.True(frm.mblnERR_On)
                       Assert.Equal("入力エラーがあります。", frm.CntFP.mcntFPstrMsg)
                       Press(frm, Keys.F1)
                   End Sub)
        ' RunProgram gives gdtbMain a new empty table, so zero rows means F5 loaded nothing.
        Assert.Equal(0, gdtbMain.Rows.Count)
        Assert.Empty(seen)
    End Sub

    <Fact>
    Public Sub ShiftF1_ChangesTheOperator_F1KeepsItForTheNextStart()
        RunProgram(Sub(frm)
                       Answer(Sub(f)
                                  f.Controls("txt担当者入力").Text = "123"
                                  CType(f.Controls("btnOK"), Button).PerformClick()
                              End Sub)
                       ' The watcher polls every 200 ms and fills the operator dialog once it
                       ' becomes visible.
                       Press(frm, Keys.F1 Or Keys.Shift)
                       ' The typed "123" comes back zero-padded to five digits in header slot 8.
                       Assert.Equal("00123", frm.CntHP.mcntHP_NAME(8))
                       Press(frm, Keys.F1)
                   End Sub)
        ' RunProgram builds all globals again, so the operator must come back from outside them.
        RunProgram(Sub(frm)
                       Assert.Equal("00123", frm.CntHP.mcntHP_NAME(8))
                       Press(frm, Keys.F1)
                   End Sub)
    End Sub

    ''' <summary>
    ''' From Sample, slip 4 is in November and is always out; slip 5 is store 3 and slip 6 is
    ''' customer 2000, so each one joins only when its range is widened.
    ''' </summary>
    <Theory>
    <InlineData("1-2", "1000-1999", "1 2 3")>
    <InlineData("0-99999", "1000-1999", "1 2 3 5")>
    <InlineData("1-1", "0-999999999999", "1 3 6")>
    Public Sub StoreDateAndCustomerRanges_TakeExactlyTheSlipsInRange(ByVal stores As String, ByVal customers As String, ByVal denps As String)
        Sample.Load()
        RunProgram(Sub(frm)
                       Range(frm, stores, Sample.Dates, customers)
                       Answer(Sub(f) f.Close())
                       Press(frm, Keys.F5)
                       Press(frm, Keys.F1)
                   End Sub)
        ' Slip 1 has three history rows yet appears once, so gdtbMain holds one row per slip.
        Assert.Equal(denps, String.Join(" ", gdtbMain.Rows.Cast(Of DataRow).Select(Function(r) r("DENP")).OrderBy(Function(d) d)))
    End Sub

End Class
