Imports Xunit

Public Class OtherFuncTests
    <Fact>
    Public Sub DownloadedWeekIsSavedOpenedAndShownByDay()
        ' GetTempFileName creates an empty file that SaveChenel writes over. The Finally block
        ' deletes it even when an assertion fails.
        Dim path As String = IO.Path.GetTempFileName()
        Try
            OtherFunc.SaveChenel(path, Week())
            Dim opened As AllTVinWeek = OtherFunc.OpenChenel(path)
            Assert.Equal(Monday, opened.PonedelnicDay)
            ' Wednesday is read by listing day with no shift, so the 01:30 programme stays last in
            ' the list although it airs early on Thursday.
            Dim day As List(Of AllTVinWeek.FindProgrammListType) = opened.FindByDate(Monday.AddDays(2), "Первый", 0, False)
            Assert.Equal({"06:00", "10:00", "12:00", "20:00", "01:30"}, day.Select(Function(p) p.Data.ToString("HH:mm")).ToArray())
            Assert.Equal("Новости", day(0).Text.Trim())
            ' The 06:00 programme takes its text from the matching 06:00 announcement. The 10:00
            ' one has no announcement, so its text is empty.
            Assert.Contains("Главное за сутки", day(0).AnonsText)
            Assert.Equal("", day(1).AnonsText)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub GetProgrammListFindsDaysSplitsTimesAndDatesAfterMidnight()
        Dim list As List(Of AllTVinWeek.OneProgramm) = OtherFunc.GetProgrammList(Programmes(), Monday)
        ' The comma line gives two programmes, so each of the seven days yields five: 7 × 5 = 35.
        Assert.Equal(35, list.Count)
        Dim first As List(Of AllTVinWeek.OneProgramm) = list.Take(5).ToList()
        Assert.Equal({"06:00", "10:00", "12:00", "20:00", "01:30"}, first.Select(Function(p) p.Time).ToArray())
        Assert.All(first, Sub(p) Assert.Equal(WeekText.Monday, p.Data))
        ' The comma list gives two programmes with one title; "от 12:00" is cut from the title.
        Assert.Equal("Сериал", first(1).Text.Trim())
        Assert.Equal("Сериал", first(2).Text.Trim())
        Assert.Equal("Фильм", first(3).Text.Trim())
        ' The programme after midnight is dated the next day, and the next day goes on from there.
        Assert.Equal(WeekText.Monday, first(3).FData)
        Assert.Equal(WeekText.Monday.AddDays(1), first(4).FData)
        Assert.Equal(WeekText.Monday.AddDays(1), list(5).FData)
        ' Index 30 is Sunday's first programme (6 days × 5). Index 34 is its 01:30, dated the
        ' following Monday.
        Assert.Equal(WeekText.Monday.AddDays(6), list(30).Data)
        Assert.Equal(WeekText.Monday.AddDays(7), list(34).FData)
        ' Without the Wednesday marker, Tuesday and Wednesday hold no programmes and the rest still parse.
        Assert.Equal(25, OtherFunc.GetProgrammList(Programmes().Replace("Среда", ""), Monday).Count)
    End Sub

    <Fact>
    Public Sub GetAnonsListKeepsEachTimeWithTheLinesBelowIt()
        Dim list As List(Of AllTVinWeek.OneAnons) = OtherFunc.GetAnonsList(Announcements(), Monday)
        ' Seven days with two timed entries each give 14, and index 2 is Tuesday's 06:00.
        Assert.Equal(14, list.Count)
        Assert.Equal({"06:00", "20:00"}, {list(2).Time, list(3).Time})
        Assert.Equal(Monday.AddDays(1), list(2).Data)
        Assert.Contains("Главное за сутки", list(2).Text)
        ' An entry's text ends before the next time line, so the premiere line belongs only to
        ' list(3).
        Assert.DoesNotContain("Премьера", list(2).Text)
        Assert.Contains("Премьера недели", list(3).Text)
        Assert.DoesNotContain("20:00", list(3).Text)
    End Sub

    <Fact>
    Public Sub GetStartStopIndexCollectionFindsEveryOccurrence()
        Dim found As List(Of OtherFunc.StartStopIndexType) = OtherFunc.GetStartStopIndexCollection("новости и новости", "новости")
        Assert.Equal({0, 10}, found.Select(Function(s) s.StartIndex).ToArray())
        ' StopIndex is one past the match: 0 + 7 = 7 and 10 + 7 = 17.
        Assert.Equal({7, 17}, found.Select(Function(s) s.StopIndex).ToArray())
        Assert.Empty(OtherFunc.GetStartStopIndexCollection("фильм", "новости"))
        ' Occurrences do not overlap: the next one starts after the end of the last.
        Assert.Equal({0, 2}, OtherFunc.GetStartStopIndexCollection("аааа", "аа").Select(Function(s) s.StartIndex).ToArray())
    End Sub
End Class
