''' <summary>
''' Holds one week of schedule data: each channel's programme list, each channel's announcement
''' list, and a week-start date. Channels and announcement lists are found by exact name. A
''' channel's announcements sit under the name "Анонсы " followed by the channel name, and that is
''' how IsAnons and GetAnonsInProgramm pair them with programmes. FindByDate is the main query: it
''' takes a channel's programmes, computes each shifted start, keeps the requested day, and attaches
''' the announcement whose date and time string match the programme's. The class is marked
''' Serializable so the whole week can be serialized.
''' </summary>
<Serializable()> _
Public Class AllTVinWeek
    Dim allchenels As List(Of OneChenel)
    Dim allanonses As List(Of OneChenelAnons)
    Dim ponedday As Date

    Public Structure OneChenel
#Region "declaration"
        Dim Name As String
        Dim ProgramList As List(Of OneProgramm)
#End Region
        Public Sub New(ByVal n As String, ByVal l As List(Of OneProgramm))
            Me.Name = n
            Me.ProgramList = l
        End Sub

    End Structure

    Public Structure OneProgramm
#Region "declaration"
        ''' <summary>
        ''' Listing day the programme was printed under; FindByDate matches it in non-fact mode and
        ''' uses it as the key for announcements.
        ''' </summary>
        Dim Data As Date
        ''' <summary>
        ''' Date whose midnight, plus the parsed Time, gives the actual start in FindByDate.
        ''' </summary>
        Dim FData As Date
        ''' <summary>
        ''' Must parse with TimeValue, or FindByDate throws for this channel.
        ''' </summary>
        Dim Time As String
        Dim Text As String
#End Region
        Public Sub New(ByVal d As Date, ByVal fd As Date, ByVal tim As String, ByVal tex As String)
            Me.Data = d
            Me.FData = fd
            Me.Time = tim
            Me.Text = tex

        End Sub
    End Structure

    Public Structure OneChenelAnons
#Region "declaration"

        Dim Name As String
        Dim AnonsList As List(Of OneAnons)
#End Region

        Public Sub New(ByVal n As String, ByVal l As List(Of OneAnons))
            Me.Name = n
            Me.AnonsList = l
        End Sub

    End Structure

    Public Structure OneAnons

#Region "declaration"
        Dim Data As Date
        Dim Time As String
        Dim Text As String
#End Region

        Public Sub New(ByVal dt As Date, ByVal tim As String, ByVal txt As String)
            Me.Data = dt
            Me.Time = tim
            Me.Text = txt
        End Sub
    End Structure

    ''' <summary>
    ''' True if the name matches any channel or any announcement list, so announcement lists count
    ''' as loaded too; a list that is Nothing counts as empty.
    ''' </summary>
    Public Function IsLoad(ByVal Name As String) As Boolean
        Dim b As Boolean = False
        If AllChenel IsNot Nothing Then
            For Each cn In AllChenel
                If Name = cn.Name Then b = True
            Next
        End If
        If AllAnons IsNot Nothing Then
            For Each an In AllAnons
                If Name = an.Name Then b = True
            Next
        End If
        Return b
    End Function

    Public Function IsAnons(ByVal ChenelName As String) As Boolean
        Dim b As Boolean = False
        If AllAnons IsNot Nothing Then
            For Each anon In AllAnons
                If anon.Name = "Анонсы " & ChenelName Then b = True
            Next
        End If
        Return b
    End Function

    ''' <summary>
    ''' Scans every announcement list with the matching name, and a later match overwrites an
    ''' earlier one; returns "" when none match. Expects AllAnons to be set.
    ''' </summary>
    Private Function GetAnonsInProgramm(ByVal chenelname As String, ByVal data As Date, ByVal time As String) As String
        Dim txt As String = ""
        For Each an In AllAnons
            If an.Name = "Анонсы " & chenelname Then
                For Each o In an.AnonsList
                    If o.Data = data And o.Time = time Then
                        txt = o.Text
                    End If
                Next
            End If
        Next
        Return txt
    End Function

    ''' <summary>
    ''' Returns the stored list object itself, so changes by the caller reach the week data; the
    ''' last channel with that name wins, and an unknown name gives a new empty list.
    ''' </summary>
    Private Function GetProgListInChenel(ByVal chenelname As String) As List(Of OneProgramm)
        Dim p As New List(Of OneProgramm)
        For Each ch As OneChenel In AllChenel
            If ch.Name = chenelname Then
                p = ch.ProgramList
            End If
        Next
        Return p
    End Function

    ''' <summary>
    ''' The programmes of a channel for one day, in stored order, with the start moved by sdvig
    ''' hours. With fact False a programme belongs to the listing day it was printed under; with
    ''' fact True to the date of its shifted start, so one after midnight moves to the next day.
    ''' </summary>
    Public Function FindByDate(ByVal data As Date, ByVal chenelname As String, ByVal sdvig As Integer, ByVal fact As Boolean) As List(Of FindProgrammListType)
        Dim ssb As New List(Of FindProgrammListType)
        For Each pr As OneProgramm In GetProgListInChenel(chenelname)
            Dim fp As New FindProgrammListType
            ' Time "23:30" on an FData midnight with sdvig 2 gives 01:30 on the next day, which is
            ' why fact mode can move a programme across midnight.
            fp.Data = pr.FData.Add(TimeValue(pr.Time).TimeOfDay).AddHours(sdvig)
            ' Only the programmes of the day look up their announcement.
            If (fact And fp.Data.Date = data.Date) Or (Not fact And pr.Data = data) Then
                fp.Text = pr.Text
                fp.ChenelName = chenelname
                fp.AnonsText = GetAnonsInProgramm(chenelname, pr.Data, pr.Time)
                ssb.Add(fp)
            End If
        Next
        Return ssb
    End Function

    Public Structure ChenelAndSdvigListType
        Public ChenelName As String
        Public Sdvig As Integer
        Public Sub New(ByVal cn As String, ByVal s As Integer)
            ChenelName = cn
            Sdvig = s
        End Sub
    End Structure

    ''' <summary>
    ''' One result row: Data is the shifted start, and AnonsText is "" when the programme has no
    ''' announcement.
    ''' </summary>
    Public Structure FindProgrammListType
        Public Data As Date
        Public Text As String
        Public ChenelName As String
        Public AnonsText As String
    End Structure

#Region "Get,set"
    Property PonedelnicDay() As Date
        Get
            Return ponedday
        End Get
        Set(ByVal value As Date)
            ponedday = value
        End Set
    End Property

    Property AllChenel() As List(Of OneChenel)
        Get
            Return allchenels
        End Get
        Set(ByVal value As List(Of OneChenel))
            allchenels = value
        End Set
    End Property

    Property AllAnons() As List(Of OneChenelAnons)
        Get
            Return allanonses
        End Get
        Set(ByVal value As List(Of OneChenelAnons))
            allanonses = value
        End Set
    End Property
#End Region
End Class
