Imports Xunit

Public Class AllTVinWeekTests
    <Fact>
    Public Sub IsLoadAndIsAnonsFindNamesAndTakeAMissingListAsEmpty()
        Dim w As AllTVinWeek = Week()
        Assert.True(w.IsLoad("Первый"))
        Assert.True(w.IsLoad("Анонсы Первый"))
        Assert.False(w.IsLoad("Второй"))
        Assert.False(New AllTVinWeek().IsLoad("Первый"))
        Assert.True(w.IsAnons("Первый"))
        Assert.False(w.IsAnons("Второй"))
        ' A week downloaded without announcements has channels and no announcement list.
        w.AllAnons = Nothing
        Assert.False(w.IsAnons("Первый"))
    End Sub

    <Fact>
    Public Sub FindByDateShiftsAndChoosesTheDayByListingOrByStart()
        Dim w As AllTVinWeek = Week()
        ' By listing day: Tuesday's list, its last programme on Wednesday night.
        Dim listed As List(Of AllTVinWeek.FindProgrammListType) = w.FindByDate(Monday.AddDays(1), "Первый", 2, False)
        Assert.Equal(5, listed.Count)
        Assert.Equal(Monday.AddDays(1).AddHours(8), listed(0).Data)
        Assert.Equal(Monday.AddDays(2).AddHours(3.5), listed(4).Data)
        Assert.All(listed, Sub(p) Assert.Equal("Первый", p.ChenelName))
        ' By start: Monday's 01:30 moves to Tuesday, Tuesday's own moves to Wednesday.
        Dim fact As List(Of AllTVinWeek.FindProgrammListType) = w.FindByDate(Monday.AddDays(1), "Первый", 0, True)
        Assert.Equal({"01:30", "06:00", "10:00", "12:00", "20:00"}, fact.Select(Function(p) p.Data.ToString("HH:mm")).ToArray())
        ' A shift past midnight moves the evening programme to the next day.
        Dim shifted As List(Of AllTVinWeek.FindProgrammListType) = w.FindByDate(Monday.AddDays(1), "Первый", 5, True)
        Assert.Equal({"01:00", "06:30", "11:00", "15:00", "17:00"}, shifted.Select(Function(p) p.Data.ToString("HH:mm")).ToArray())
        Assert.Empty(w.FindByDate(Monday, "Второй", 0, False))
    End Sub
End Class
