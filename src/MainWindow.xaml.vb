Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media

Class MainWindow
    ''' <summary>
    ''' Full paths of the week files in SavePath, in the order of the NedeliList items.
    ''' </summary>
    Private nedeli As New List(Of String)

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        DataContext = My.Application.CurAppProp
        LoadNedeli()
        ' First start: the shift settings are asked once; SdvigProperty saves NoNew when it closes.
        If GetSetting("TV agent", "Setting", "NoNew") <> "True" Then SdvigMenu_Click(Nothing, Nothing)
    End Sub

#Region "Menu"
    ''' <summary>
    ''' Opens a dialog centred on this window. After the ones that change weeks or shifts, the
    ''' weeks and the shown programmes are read again.
    ''' </summary>
    Private Sub OpenOwned(ByVal w As Window)
        w.Owner = Me
        w.ShowDialog()
    End Sub

    Private Sub LoadChenelMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        OpenOwned(New LoadChenelWindow)
        LoadNedeli()
    End Sub

    Private Sub RedaktorChenelMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        OpenOwned(New RedaktorChenelWindow)
        LoadNedeli()
    End Sub

    Private Sub PrintMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        OpenOwned(New PrintWindow)
    End Sub

    Private Sub SdvigMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        OpenOwned(New SdvigProperty)
        LoadNedeli()
    End Sub

    Private Sub AboutMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        OpenOwned(New AboutWindow)
    End Sub
#End Region

    Private Sub UpdateLink_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Process.Start(My.Application.CurAppProp.IsUpdate.path)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CloseInfo_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        My.Application.CurAppProp.HideInfoBorder = True
        SaveSetting("TV agent", "Setting", "HideInfoBorder", "True")
    End Sub

    ''' <summary>
    ''' The week that holds today is chosen, else the first; selecting it opens it.
    ''' </summary>
    Private Sub LoadNedeli()
        NedeliList.Items.Clear()
        nedeli.Clear()
        nedeli.AddRange(IO.Directory.GetFiles(My.Application.SavePath))
        Dim nowweek As Integer = 0
        For i As Integer = 0 To nedeli.Count - 1
            Dim first As Date = DateValue(IO.Path.GetFileNameWithoutExtension(nedeli(i)))
            NedeliList.Items.Add("с " & IO.Path.GetFileNameWithoutExtension(nedeli(i)) & " по " & DateAdd(DateInterval.Day, 6, first))
            If first <= Now.Date And DateAdd(DateInterval.Day, 6, first) >= Now.Date Then nowweek = i
        Next
        If NedeliList.Items.Count > 0 Then NedeliList.SelectedIndex = nowweek
    End Sub

    ''' <summary>
    ''' Opens the chosen week into CurWeek and lists its channels and days. The channel shown
    ''' before stays chosen when the week has it.
    ''' </summary>
    Private Sub NedeliList_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim oldchenel As String = If(ChenelList.SelectedItem Is Nothing, "", CType(ChenelList.SelectedItem, ChenelListItem).ChenelName)
        ChenelList.Items.Clear()
        DaysList.Items.Clear()
        If NedeliList.SelectedIndex = -1 Then Exit Sub
        My.Application.CurWeek = OtherFunc.OpenChenel(nedeli(NedeliList.SelectedIndex))
        For Each chenel As AllTVinWeek.OneChenel In My.Application.CurWeek.AllChenel
            ChenelList.Items.Add(New ChenelListItem(chenel.Name, My.Application.CurWeek.IsAnons(chenel.Name)))
            If chenel.Name = oldchenel Then ChenelList.SelectedIndex = ChenelList.Items.Count - 1
        Next
        If ChenelList.SelectedIndex = -1 And ChenelList.Items.Count > 0 Then ChenelList.SelectedIndex = 0
        Dim today As Integer = 0
        For i As Integer = 0 To 6
            Dim day As Date = My.Application.CurWeek.PonedelnicDay.AddDays(i)
            DaysList.Items.Add(day.ToString("dddd, dd.MM.yyyy"))
            If day = Now.Date Then today = i
        Next
        DaysList.SelectedIndex = today
    End Sub

    Private Sub DaysList_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ShowProgramms()
    End Sub

    Private Sub ChenelList_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ShowProgramms()
    End Sub

    ''' <summary>
    ''' A title item heads the day, then one item for each programme of the channel, moved by the
    ''' channel's own shift or else the general one.
    ''' </summary>
    Private Sub ShowProgramms()
        ProgrammList.Items.Clear()
        If ChenelList.SelectedIndex = -1 Or DaysList.SelectedIndex = -1 Then Exit Sub
        Dim chenel As String = CType(ChenelList.SelectedItem, ChenelListItem).ChenelName
        Dim day As Date = My.Application.CurWeek.PonedelnicDay.AddDays(DaysList.SelectedIndex)
        Dim sdvig As Integer = If(GetSetting("TV agent", "Sdvig", chenel, "not") = "not", GetSetting("TV agent", "Setting", "Sdvig", "0"), GetSetting("TV agent", "Sdvig", chenel))
        ProgrammList.Items.Add(New ProgrammListItem(day, "", chenel & ", " & DaysList.SelectedItem, "", ProgrammListItem.ItemStyle.Title))
        For Each prog As AllTVinWeek.FindProgrammListType In My.Application.CurWeek.FindByDate(day, chenel, sdvig, My.Application.CurAppProp.FactRejim)
            Dim item As New ProgrammListItem(prog.Data, prog.Text, prog.ChenelName, prog.AnonsText, ProgrammListItem.ItemStyle.Program)
            AddHandler item.ClickAnons, AddressOf ProgrammItem_ClickAnons
            ProgrammList.Items.Add(item)
        Next
        If FindText.Text <> "" Then FindText_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub ProgrammItem_ClickAnons(ByVal txt As String)
        MsgBox(txt, MsgBoxStyle.Information, "Анонс")
    End Sub

    ''' <summary>
    ''' The binding has already written the new mode to CurAppProp when Click is raised.
    ''' </summary>
    Private Sub FactRejimBox_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        SaveSetting("TV agent", "Setting", "MenuMode", If(My.Application.CurAppProp.FactRejim, "Fact", "Tele"))
        ShowProgramms()
    End Sub

    ''' <summary>
    ''' GetFindSelection reads every inline as a Run, so the title and the items with a coloured
    ''' mark are left as they are.
    ''' </summary>
    Private Sub FindText_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        For Each item As ProgrammListItem In ProgrammList.Items
            If item.ProgrammTxt.Inlines.All(Function(il) TypeOf il Is Run) Then
                OtherFunc.GetFindSelection(item.ProgrammTxt.Inlines, FindText.Text, New SolidColorBrush(Colors.Yellow))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Marks the first programme that starts at or after the time typed and scrolls to it.
    ''' </summary>
    Private Sub FindTime_CurentValueChenge() Handles FindTime.CurentValueChenge
        Dim found As Boolean = False
        For i As Integer = 1 To ProgrammList.Items.Count - 1
            Dim item As ProgrammListItem = ProgrammList.Items(i)
            If Not found And TimeValue(item.Time).TimeOfDay >= FindTime.CurentValue Then
                found = True
                item.Foreground = New SolidColorBrush(Colors.Red)
                ProgrammList.ScrollIntoView(item)
            Else
                item.Foreground = New SolidColorBrush(Colors.Black)
            End If
        Next
    End Sub
End Class
