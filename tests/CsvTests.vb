''' <summary>F8, the CSV file, and the rules the slip lines rest on.</summary>
<Collection("program")>
Public Class CsvTests

    <Fact>
    Public Sub F8_WritesTheChosenFile_HeaderTitleAndOneLineASlip_AndRemembersTheFolder()
        Sample.Load()
        Dim strDir As String = IO.Path.Combine(AppPath, "csvout")
        IO.Directory.CreateDirectory(strDir)
        Dim strFile As String = IO.Path.Combine(strDir, "points.csv")
        ' The folder is created first because File.Delete fails on a missing directory but not on
        ' a missing file. Deleting the file means the check below reads only this run's output.
        IO.File.Delete(strFile)
        RunProgram(Sub(frm)
                       Range(frm, "1-2", Dates, "1000-1999")
                       ' The dialog answer is queued before F8 is pressed, because the save dialog
                       ' opens while the key is being handled.
                       Answer(SaveAs(strFile))
                       Press(frm, Keys.F8)
                       Assert.Equal("CSVファイルを書き出しました。", frm.CntFP.mcntFPstrMsg)
                       Press(frm, Keys.F1)
                   End Sub)
        ' Worked points: 100 + 15 − 0 = 115, then 115 + 20 − 50 = 85, and 0 + 3 − 0 = 3. The No
        ' column restarts at 1 for each customer, and the file is read back as Shift_JIS.
        Assert.Equal({"ポイント履歴(LD1090)",
                      "顧客コード,顧客名称,No,日付,店舗,買上金額,支払,取引前P,付与P,使用P,取引後P,取引前預りP,今回預りP,取引後預りP,",
                      "1001,山田太郎,1,20261201,本店,1500,現金他 他,100,15,0,115,,,,",
                      "1001,山田太郎,2,20261205,駅前店,2000,現金,115,20,50,85,,,,",
                      "1002,佐藤花子,1,20261203,本店,300,現金,0,3,0,3,,,,"},
                     IO.File.ReadAllLines(strFile, Text.Encoding.GetEncoding("Shift_JIS")))
        Assert.Contains("<XmlCSV_WRITE_PATHLast>" & strDir & "</XmlCSV_WRITE_PATHLast>",
                        IO.File.ReadAllText(AppPath & "/INI/初期設定.xml", Text.Encoding.GetEncoding("Shift_JIS")))
    End Sub

    <Fact>
    Public Sub F8_CancelledDialog_WritesNothingAndSaysSo()
        Sample.Load()
        RunProgram(Sub(frm)
                       Range(frm, "1-2", Dates, "1000-1999")
                       ' Closing the save dialog instead of choosing a file counts as cancelling.
                       Answer(Sub(f) f.Close())
                       Press(frm, Keys.F8)
                       Assert.Equal("中止しました。", frm.CntFP.mcntFPstrMsg)
                       Press(frm, Keys.F1)
                   End Sub)
    End Sub

    ''' <summary>Runs F5 over the range and closes the preview; gdtbMain then holds the slips.</summary>
    Friend Shared Function Slips(ByVal customers As String) As Dictionary(Of Integer, DataRow)
        RunProgram(Sub(frm)
                       Range(frm, "1-2", Dates, customers)
                       Answer(Sub(f) f.Close())
                       Press(frm, Keys.F5)
                       Press(frm, Keys.F1)
                   End Sub)
        ' ToDictionary throws if two rows share a DENP, so slip numbers must be unique across all
        ' customers in the range.
        Return gdtbMain.Rows.Cast(Of DataRow).ToDictionary(Function(r) CInt(r("DENP")))
    End Function

    <Fact>
    Public Sub TransactionTypes_FollowThePointColumns_AndSlipsWithoutPointChangeAreLeftOut()
        ' point row columns: ksuu=before, kosu=earned, dkeis=used, urkei=after, nebks, otaxt=held, itaxt, htaxt=expired
        History("INSERT INTO kmf VALUES (3001, '型')",
                Row(20261210, 1, 11, 3001, 1, 1000), Row(20261210, 1, 11, 3001, 28, 100, 10, 0, 110),
                Row(20261210, 1, 12, 3001, 1, 500), Row(20261210, 1, 12, 3001, 28, 110, 5, 20, 95, 0, 30),
                Row(20261210, 1, 13, 3001, 1, 500), Row(20261210, 1, 13, 3001, 28, 95, 5, 20, 80, 0, -30),
                Row(20261210, 1, 14, 3001, 28, 80, 0, 0, 130, 50),
                Row(20261210, 1, 15, 3001, 28, 130, 0, 0, 40, 0, 0, 0, 90),
                Row(20261210, 1, 16, 3001, 28, 40, 0, 0, 40, 0, -10),
                Row(20261210, 1, 17, 3001, 28, 40, 0, 0, 40, 0, 10),
                Row(20261210, 1, 18, 3001, 28, 40, 5, 0, 45, 0, -10),
                Row(20261210, 1, 19, 3001, 1, 300), Row(20261210, 1, 19, 3001, 28, 45, 3, 0, 48, 0, 10),
                Row(20261210, 1, 20, 3001, 1, 300), Row(20261210, 1, 20, 3001, 28, 48, 3, 0, 51, 0, -10),
                Row(20261210, 1, 21, 3001, 1, 300), Row(20261210, 1, 21, 3001, 28, 51, 0, 0, 51, 0, 0, 4),
                Row(20261210, 1, 22, 3001, 1, 300), Row(20261210, 1, 22, 3001, 28, 51, 0, 0, 51))
        ' Slip 22 keeps 51 points before and after with no other column moving, and it is the one
        ' slip missing from the expected list, which runs from 11 to 21.
        Dim rows As Dictionary(Of Integer, DataRow) = Slips("3001-3001")
        ' Slip 14 has no sale and moves from 80 to 130 with 50 in nebks, giving 10 調整 with amount
        ' 0. Slips 12 and 13 both earn 5 and use 20, but their otaxt differs (30 against −30), so
        ' they come out as 61 and 62.
        Assert.Equal({"11 1 現金 1000", "12 61 現金+付与 500", "13 62 現金+使用 500", "14 10 調整 0", "15 9 累計失効 0",
                      "16 8 失効 0", "17 4 預り 0", "18 5 加算 0", "19 4 現金+預り 300", "20 5 現金+加算 300", "21 4 現金+預り 300"},
                     rows.Values.Select(Function(r) String.Join(" ", r("DENP"), r("TYPE"), r("TNAME"), r("KINGAKU"))))
        Assert.Equal(Enumerable.Range(1, 11), rows.Values.Select(Function(r) CInt(r("NO"))))
        ' DATA5 stays 0 for slip 15 even though its htaxt holds 90.
        Assert.Equal(0, CInt(rows(15)("DATA5")))
    End Sub

    <Fact>
    Public Sub Tenders_MergeIntoTheirSlip_NameOfTheFirstWithOneMark()
        History("INSERT INTO kmf VALUES (3002, '支払')",
                Row(20261211, 1, 31, 3002, 1, 1000), Row(20261211, 1, 31, 3002, 2, 500), Row(20261211, 1, 31, 3002, 30, 200),
                Row(20261211, 1, 31, 3002, 25, 999), Row(20261211, 1, 31, 3002, 28, 0, 17, 0, 17),
                Row(20261211, 1, 32, 3002, 30, 400), Row(20261211, 1, 32, 3002, 28, 17, 4, 0, 21))
        Dim rows As Dictionary(Of Integer, DataRow) = Slips("3002-3002")
        ' For slip 31, TENDER counts codes 1, 2 and 30, and KINGAKU is 1700 = 1000 + 500 + 200, so
        ' the code 25 row of 999 is neither a tender nor part of the amount. TNAME is 現金 from the
        ' first tender, followed by a single 他.
        Assert.Equal("3 現金他 1700 17", String.Join(" ", rows(31)("TENDER"), rows(31)("TNAME"), rows(31)("KINGAKU"), rows(31)("DATA2")))
        ' A single code 30 tender keeps its own name, 売掛, with no mark. DATA2 matches the kosu
        ' earned in each slip, 17 and 4.
        Assert.Equal("1 売掛 400 4", String.Join(" ", rows(32)("TENDER"), rows(32)("TNAME"), rows(32)("KINGAKU"), rows(32)("DATA2")))
    End Sub

End Class
