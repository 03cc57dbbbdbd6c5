''' <summary>The program's start and its end with F1.</summary>
<Collection("program")>
Public Class StartTests

    <Fact>
    Public Sub Start_ReadsSettingsNameTableAndDefinition_AndHandsThemToThePrintRangeForm()
        ' Removing INI makes the start create both settings files below from nothing.
        If IO.Directory.Exists(AppPath & "/INI") Then IO.Directory.Delete(AppPath & "/INI", True)
        RunProgram(Sub(frm)
                       Assert.Equal("LD1090ポイント履歴", frm.Text)
                       ' The default dates run from 30 days before today through today.
                       Assert.Equal(Format(Now.AddDays(-30), "yyyy/MM/dd"), frm.txt日付From.Text)
                       Assert.Equal(Format(Now, "yyyy/MM/dd"), frm.txt日付To.Text)
                       ' Only slot 2 of the first nine header names is left unchecked.
                       Assert.Equal({"ポイント履歴", "本部", "店舗番号:", "1", "端末番号:", "1", "担当者:", "00000"},
                                    frm.CntHP.mcntHP_NAME.Take(9).Where(Function(s, i) i <> 2))
                       ' The captions sit at the function-key slots 1, 5, 6, 7, 8, 13 and 17.
                       Assert.Equal({"終了", "表示", "即印字", "ＰＤＦ", "ＣＳＶ", "担当者", "設定"},
                                    {1, 5, 6, 7, 8, 13, 17}.Select(Function(n) frm.CntFP.mcntFPstrB_NAME(n)))
                       Assert.True(frm.chk1_1.Checked And frm.chk1_2.Checked And frm.rbn1_1.Checked)
                       Press(frm, Keys.F1)
                   End Sub)
        Assert.True(IO.File.Exists(AppPath & "/INI/初期設定.xml"))
        Assert.True(IO.File.Exists(AppPath & "/INI/LD1090_ポイント履歴.xml"))
    End Sub

End Class
