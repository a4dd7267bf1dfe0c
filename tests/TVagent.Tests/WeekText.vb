''' <summary>
''' Week texts in the layout that the schedule server sends: each day's name on a line of its
''' own after a line break, then "hh:mm Title" lines, CR LF between lines.
''' </summary>
Friend Module WeekText
    Public ReadOnly Monday As Date = New Date(2026, 12, 14)
    Private ReadOnly DayNames() As String = {"Понедельник", "Вторник", "Среда", "Четверг", "Пятница", "Суббота", "Воскресенье"}

    Public Function Build(ParamArray lines() As String) As String
        Dim text As String = "Программа"
        For Each day As String In DayNames
            text &= vbCrLf & day
            For Each ln As String In lines
                text &= vbCrLf & ln
            Next
        Next
        Return text & vbCrLf
    End Function

    Public Function Programmes() As String
        Return Build("06:00 Новости", "10:00, 12:00 Сериал", "20:00 Фильм от 12:00", "01:30 Ночной эфир")
    End Function

    Public Function Announcements() As String
        Return Build("06:00 Новости", "Главное за сутки", "20:00 Фильм", "Премьера недели")
    End Function

    ''' <summary>
    ''' A week as LoadChenelWindow builds it: channel "Первый" and its announcement list, both parsed.
    ''' </summary>
    Public Function Week() As AllTVinWeek
        Dim w As New AllTVinWeek
        w.PonedelnicDay = Monday
        w.AllChenel = New List(Of AllTVinWeek.OneChenel) From {New AllTVinWeek.OneChenel("Первый", OtherFunc.GetProgrammList(Programmes(), Monday))}
        w.AllAnons = New List(Of AllTVinWeek.OneChenelAnons) From {New AllTVinWeek.OneChenelAnons("Анонсы Первый", OtherFunc.GetAnonsList(Announcements(), Monday))}
        Return w
    End Function
End Module
