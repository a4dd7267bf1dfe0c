' Lets the user pick a week and a set of TV channels, then downloads those channels' listings into
' a per-week ".tvdat" file under My.Application.SavePath. On load or refresh, LoadNedeli runs on a
' thread-pool thread through a ThreadD delegate's BeginInvoke, and its callback hands
' FinishLoadNedeli to the Dispatcher. FinishLoadNedeli fills the week list, and setting a
' selection builds the channel items for that week. The search box and the three filter checkboxes
' decide which items are visible, and the select and unselect buttons act only on visible items.
' The load button snapshots the checked items into LoadChenelList, runs LoadChenel on a worker
' that posts NextLoadIndex after each channel, and ends in FinishLoadChenel on the UI thread.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.IO

Class LoadChenelWindow
    ''' <summary>
    ''' Start string of the selected week; it is used as the file name stem and parsed with
    ''' DateValue as the first day of the week.
    ''' </summary>
    Private WorkWeek As String
    ''' <summary>
    ''' Week start strings; row i of NedeliListBox and ChenelList(i) describe the same week.
    ''' </summary>
    Private nedeli As New List(Of String)
    ''' <summary>
    ''' Two slots, filled by LoadNedeli for weeks 0 and 1 and indexed by the selected list box row.
    ''' </summary>
    Private ChenelList(1) As List(Of OtherFunc.ChenelListType)
    ''' <summary>
    ''' One download request; Err is set to True by LoadChenel when fetching or parsing that channel
    ''' throws.
    ''' </summary>
    Private Structure LoadChenelType
        Dim ChenelName As String
        Dim FileName As String
        Dim Err As Boolean
        Public Sub New(ByVal cName As String, ByVal fName As String, ByVal isErr As Boolean)
            ChenelName = cName
            FileName = fName
            Err = isErr
        End Sub
    End Structure
    ''' <summary>
    ''' Rebuilt on each load click; its order is the progress order that NextLoadIndex indexes into.
    ''' </summary>
    Private LoadChenelList As New List(Of LoadChenelType)
    ''' <summary>
    ''' Parameterless delegate used both to start work on the thread pool and to queue work on the
    ''' Dispatcher.
    ''' </summary>
    Private Delegate Sub ThreadD()
    ''' <summary>
    ''' Row of the week that contains today, or -1 when no listed week does.
    ''' </summary>
    Private nowweekind As Int32
    ''' <summary>
    ''' Written by the worker and copied to the application property only on the UI thread in
    ''' FinishLoadNedeli.
    ''' </summary>
    Private tempupdinfo As OtherFunc.UpdateType

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The load event reuses the refresh handler, so the first fetch and a manual refresh
        ' follow the same path.
        RefreshNedeli_MouseDown(Nothing, Nothing)
    End Sub

    Private Sub RefreshNedeli_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' With no From value, the spin goes from the current angle to 360 every 2 seconds,
        ' repeating until FinishLoadNedeli swaps the transform.
        Dim del As New DoubleAnimation
        del.To = 360
        del.Duration = New Duration(New TimeSpan(0, 0, 2))
        del.RepeatBehavior = RepeatBehavior.Forever

        Dim rt As New RotateTransform()
        ' Centring on half the actual size makes the icon rotate in place rather than around its
        ' corner.
        rt.CenterX = RefreshNedeli.ActualWidth / 2
        rt.CenterY = RefreshNedeli.ActualHeight / 2

        rt.BeginAnimation(RotateTransform.AngleProperty, del)

        RefreshNedeli.RenderTransform = rt

        ' Disabling the grid keeps selection handlers from reading nedeli and ChenelList while the
        ' worker replaces them.
        GlaVGrid.IsEnabled = False
        Dim t As New ThreadD(AddressOf LoadNedeli)
        ' The async delegate call runs LoadNedeli off the UI thread; CallBackLoadNedeli then runs
        ' on that worker thread once LoadNedeli returns.
        t.BeginInvoke(AddressOf CallBackLoadNedeli, Nothing)
    End Sub
    ''' <summary>
    ''' Worker thread: touches no controls. Fewer than two weeks makes nedeli(1) throw, so the
    ''' error message is shown instead. Any failure empties the week list, so no week is shown
    ''' without its channel list.
    ''' </summary>
    Private Sub LoadNedeli()
        Try
            nedeli = OtherFunc.GetNedeli
            ChenelList(0) = OtherFunc.GetChenelList(nedeli(0))
            ChenelList(1) = OtherFunc.GetChenelList(nedeli(1))
            tempupdinfo = OtherFunc.GetUpdate
        Catch ex As Exception
            MsgBox("Во время запроса произошла ошибка! Проверьте наличие подключения к сети Интернет!", MsgBoxStyle.Critical)
            nedeli.Clear()
        End Try
    End Sub
    Private Sub CallBackLoadNedeli()
        ' The callback is not on the UI thread, so the control updates are queued to the
        ' Dispatcher.
        Me.Dispatcher.BeginInvoke(New ThreadD(AddressOf FinishLoadNedeli))
    End Sub
    Private Sub FinishLoadNedeli()
        GlaVGrid.IsEnabled = True
        ' A fresh RotateTransform has angle 0 and no animation, which stops the spinner and resets
        ' it upright.
        RefreshNedeli.RenderTransform = New RotateTransform
        My.Application.CurAppProp.IsUpdate = tempupdinfo
        NedeliListBox.Items.Clear()
        ' Reset before scanning, because the loop only sets it on a match.
        nowweekind = -1

        For i As Int32 = 0 To nedeli.Count - 1
            ' Each row reads "с W по W+6", the start day plus six, so it spans seven days
            ' inclusive.
            NedeliListBox.Items.Add("с " & nedeli(i) & " по " & DateAdd(DateInterval.Day, 6, DateValue(nedeli(i))))
            ' Today matches when it falls between the start day and six days later, both ends
            ' included; the loop does not exit early, so the last matching row wins.
            If DateValue(nedeli(i)) <= Now().Date And DateAdd(DateInterval.Day, 6, DateValue(nedeli(i))) >= Now().Date Then
                nowweekind = i
            End If
        Next i
        If nowweekind = -1 Then
            ' Setting SelectedIndex raises SelectionChanged, which builds the channel list for
            ' that week.
            NedeliListBox.SelectedIndex = 0
        Else
            NedeliListBox.SelectedIndex = nowweekind
        End If
        ' An empty list means LoadNedeli cleared nedeli after an error, so the window closes.
        If NedeliListBox.Items.Count = 0 Then Me.Close()
    End Sub


    Private Sub NedeliListBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' Items.Clear in FinishLoadNedeli raises this event with SelectedIndex -1, which this
        ' guard skips.
        If NedeliListBox.SelectedIndex > -1 Then
            WorkWeek = nedeli(NedeliListBox.SelectedIndex)
            SelectChenelList.Items.Clear()
            Dim tvWeek As AllTVinWeek = Nothing
            ' An existing week file is opened only to mark channels that are already stored in it.
            If File.Exists(IO.Path.Combine(My.Application.SavePath, WorkWeek) & ".tvdat") Then
                tvWeek = OtherFunc.OpenChenel(IO.Path.Combine(My.Application.SavePath, WorkWeek) & ".tvdat")
            End If

            For i As Int32 = 0 To ChenelList(NedeliListBox.SelectedIndex).Count - 1
                Dim Item As New LoadChenelListItem(ChenelList(NedeliListBox.SelectedIndex)(i).ChenelName, ChenelList(NedeliListBox.SelectedIndex)(i).FileName, LoadChenelListItem.LoadStatus.RedyLoadChenel)
                ' Both check and visibility changes feed the same counter, which keeps the status
                ' text current.
                AddHandler Item.ChengeCurentChecked, AddressOf UpdateCheckedAndVisibleInfo
                AddHandler Item.IsVisibleChanged, AddressOf UpdateCheckedAndVisibleInfo

                ' The saved setting holds channel names joined by ":"; it is re-read for every
                ' item, and a matching name restores the checked state.
                For Each strc As String In Split(GetSetting("TV agent", "Setting", "LoadChenelList"), ":")
                    If Item.ChenelName = strc Then Item.IsChecked = True
                Next

                If Not tvWeek Is Nothing Then
                    If tvWeek.IsLoad(ChenelList(NedeliListBox.SelectedIndex)(i).ChenelName) Then
                        Item.CurentStatus = LoadChenelListItem.LoadStatus.LoadChenel
                    End If
                End If
                SelectChenelList.Items.Add(Item)
            Next
            ' When a saved selection exists, the list opens showing only checked channels and
            ' keeps saving enabled.
            If GetSetting("TV agent", "Setting", "LoadChenelList") <> "" Then
                SelectVisible.IsChecked = True
                SaveCheked.IsChecked = True
                ' Checked fires only on a change, and the box may already be checked, so the
                ' filter is applied to the new items directly.
                SelectVisible_Checked(Nothing, Nothing)
            End If

            UpdateCheckedAndVisibleInfo()
        End If
    End Sub
    Private Sub UpdateCheckedAndVisibleInfo()
        ' IsVisible reflects the on-screen state, so Collapsed items count as hidden.
        Dim selelctedCount As Int32 = 0
        Dim VisibleCount As Int32 = 0
        For i As Int32 = 0 To SelectChenelList.Items.Count - 1
            If CType(SelectChenelList.Items(i), LoadChenelListItem).IsChecked = True Then selelctedCount += 1
            If CType(SelectChenelList.Items(i), LoadChenelListItem).IsVisible = True Then VisibleCount += 1
        Next
        SelectedText.Inlines.Clear()
        SelectedText.Inlines.Add("Показано " & VisibleCount & " из " & SelectChenelList.Items.Count & ". Выделено " & selelctedCount)
    End Sub

    Private Sub SelectVisible_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The three filter checkboxes exclude each other: checking one clears the other two, and
        ' unchecking falls back to the text search filter.
        If SelectVisible.IsChecked = True Then
            AnonsiVisivle.IsChecked = False
            NotAnonsiVisivle.IsChecked = False

            For i As Int32 = 0 To SelectChenelList.Items.Count - 1
                If CType(SelectChenelList.Items(i), LoadChenelListItem).IsChecked = True Then
                    CType(SelectChenelList.Items(i), LoadChenelListItem).Visibility = Windows.Visibility.Visible
                Else
                    CType(SelectChenelList.Items(i), LoadChenelListItem).Visibility = Windows.Visibility.Collapsed
                End If
            Next
        Else
            FindText_TextChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub FindText_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        ' A non-empty search turns off and disables the filter checkboxes, so only the text
        ' decides visibility.
        If FindText.Text = "" Then
            NotAnonsiVisivle.IsEnabled = True
            AnonsiVisivle.IsEnabled = True
            SelectVisible.IsEnabled = True

        Else
            NotAnonsiVisivle.IsEnabled = False
            AnonsiVisivle.IsEnabled = False
            SelectVisible.IsEnabled = False
            NotAnonsiVisivle.IsChecked = False
            AnonsiVisivle.IsChecked = False
            SelectVisible.IsChecked = False

        End If

        For i As Int32 = 0 To SelectChenelList.Items.Count - 1
            ' The match is a case-insensitive substring test; an empty search box matches every
            ' name, so all items show.
            If CType(SelectChenelList.Items(i), LoadChenelListItem).ChenelName.ToLower().IndexOf(FindText.Text.ToLower()) = -1 Then
                CType(SelectChenelList.Items(i), LoadChenelListItem).Visibility = Windows.Visibility.Collapsed
            Else
                CType(SelectChenelList.Items(i), LoadChenelListItem).Visibility = Windows.Visibility.Visible
            End If
        Next

    End Sub

    Private Sub UnselectAll_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Only items not Collapsed are changed, so the current filter limits the bulk action.
        For i As Int32 = 0 To SelectChenelList.Items.Count - 1
            If CType(SelectChenelList.Items(i), LoadChenelListItem).Visibility <> Windows.Visibility.Collapsed Then
                CType(SelectChenelList.Items(i), LoadChenelListItem).IsChecked = False
            End If
        Next
    End Sub
    Private Sub SelectAll_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        For i As Int32 = 0 To SelectChenelList.Items.Count - 1
            If CType(SelectChenelList.Items(i), LoadChenelListItem).Visibility <> Windows.Visibility.Collapsed Then
                CType(SelectChenelList.Items(i), LoadChenelListItem).IsChecked = True
            End If
        Next
    End Sub

    Private Sub ClearFindText_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Changing Text raises TextChanged, which re-enables the filters and shows all items.
        FindText.Text = ""
    End Sub

    Private Sub NotAnonsiVisivle_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If NotAnonsiVisivle.IsChecked = True Then
            AnonsiVisivle.IsChecked = False
            SelectVisible.IsChecked = False
            For i As Int32 = 0 To SelectChenelList.Items.Count - 1
                ' Names without the substring "анонсы" (compared in lower case) stay visible, and
                ' those that contain it are collapsed.
                If CType(SelectChenelList.Items(i), LoadChenelListItem).ChenelName.ToLower().IndexOf("анонсы") = -1 Then
                    CType(SelectChenelList.Items(i), LoadChenelListItem).Visibility = Windows.Visibility.Visible
                Else
                    CType(SelectChenelList.Items(i), LoadChenelListItem).Visibility = Windows.Visibility.Collapsed
                End If
            Next
        Else
            FindText_TextChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub AnonsiVisivle_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If AnonsiVisivle.IsChecked = True Then
            NotAnonsiVisivle.IsChecked = False
            SelectVisible.IsChecked = False
            For i As Int32 = 0 To SelectChenelList.Items.Count - 1
                ' This is the inverse of the filter above: only names containing "анонсы" stay
                ' visible.
                If CType(SelectChenelList.Items(i), LoadChenelListItem).ChenelName.ToLower().IndexOf("анонсы") = -1 Then
                    CType(SelectChenelList.Items(i), LoadChenelListItem).Visibility = Windows.Visibility.Collapsed
                Else
                    CType(SelectChenelList.Items(i), LoadChenelListItem).Visibility = Windows.Visibility.Visible
                End If
            Next
        Else
            FindText_TextChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub LoadChenelBtn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The button is swapped for the progress bar and the grid is locked until FinishLoadChenel
        ' restores them.
        LoadChenelBtn.Visibility = Windows.Visibility.Hidden
        LoadProgress.Visibility = Windows.Visibility.Visible
        LoadProgressText.Visibility = Windows.Visibility.Visible
        GlaVGrid.IsEnabled = False

        If SaveCheked.IsChecked = True Then
            Dim SaveStr As String = ""
            For i As Int32 = 0 To SelectChenelList.Items.Count - 1
                ' Each checked name is followed by ":", the separator that SelectionChanged splits
                ' on when restoring.
                If CType(SelectChenelList.Items(i), LoadChenelListItem).IsChecked = True Then SaveStr &= CType(SelectChenelList.Items(i), LoadChenelListItem).ChenelName & ":"
            Next
            SaveSetting("TV agent", "Setting", "LoadChenelList", SaveStr)
        End If

        LoadChenelList.Clear()
        For Each obg As Object In SelectChenelList.Items
            ' This is a snapshot of the checked channels, all with Err False; later changes to the
            ' checkboxes do not affect the running load.
            If CType(obg, LoadChenelListItem).IsChecked = True Then _
                LoadChenelList.Add(New LoadChenelType(CType(obg, LoadChenelListItem).ChenelName, CType(obg, LoadChenelListItem).FileName, False))
        Next

        ' The bar maximum equals the request count, because NextLoadIndex adds exactly 1 per
        ' channel.
        LoadProgress.Maximum = LoadChenelList.Count
        LoadProgress.Value = 0
        LoadProgressText.Text = "Закачано " & 0 & " из " & LoadChenelList.Count

        Dim th As New ThreadD(AddressOf LoadChenel)
        th.BeginInvoke(AddressOf CallBackLoadChenel, Nothing)
    End Sub
    Private Sub LoadChenel()
        ' When a file exists, its channel and announcement lists are extended, so channels stored
        ' earlier are kept.
        Dim tvWeek As New AllTVinWeek
        Dim OneChenelList As New List(Of AllTVinWeek.OneChenel)
        Dim AnonsList As New List(Of AllTVinWeek.OneChenelAnons)
        If File.Exists(IO.Path.Combine(My.Application.SavePath, WorkWeek) & ".tvdat") Then
            tvWeek = OtherFunc.OpenChenel(IO.Path.Combine(My.Application.SavePath, WorkWeek) & ".tvdat")
            OneChenelList = tvWeek.AllChenel
            AnonsList = tvWeek.AllAnons
        End If
        tvWeek.PonedelnicDay = DateValue(WorkWeek)
        For i As Int32 = 0 To LoadChenelList.Count - 1
            Try
                Dim TempTEXT As String = OtherFunc.GetChenel(WorkWeek, LoadChenelList(i).FileName)
                ' Names containing "анонсы" are parsed as announcement lists; every other name is
                ' parsed as a programme list.
                If LoadChenelList(i).ChenelName.ToLower.IndexOf("анонсы") = -1 Then
                    Dim TempOneChenel As New AllTVinWeek.OneChenel(LoadChenelList(i).ChenelName, OtherFunc.GetProgrammList(TempTEXT, DateValue(WorkWeek)))
                    ' A channel already stored in the file keeps its stored data, and the freshly
                    ' parsed copy is not added.
                    If Not tvWeek.IsLoad(LoadChenelList(i).ChenelName) Then
                        OneChenelList.Add(TempOneChenel)
                    End If
                Else
                    Dim tempanons As New AllTVinWeek.OneChenelAnons(LoadChenelList(i).ChenelName, OtherFunc.GetAnonsList(TempTEXT, DateValue(WorkWeek)))
                    If Not tvWeek.IsLoad(LoadChenelList(i).ChenelName) Then
                        AnonsList.Add(tempanons)

                    End If
                End If
            Catch ex As Exception
                ' The list holds structures, so the element is replaced as a whole; the indexer
                ' returns a copy whose Err could not be set in place.
                LoadChenelList(i) = New LoadChenelType(LoadChenelList(i).ChenelName, LoadChenelList(i).FileName, True)
            End Try
            ' One tick is posted per channel whether or not it failed; Err is already written, so
            ' NextLoadIndex reads the final flag.
            Me.Dispatcher.BeginInvoke(New ThreadD(AddressOf NextLoadIndex))
        Next
        tvWeek.AllChenel = OneChenelList
        tvWeek.AllAnons = AnonsList
        Dim StrTempFileName As String = IO.Path.Combine(My.Application.SavePath, WorkWeek) & ".tvdat"
        ' The whole week, old and new channels together, is written back to the same file.
        OtherFunc.SaveChenel(StrTempFileName, tvWeek)
    End Sub
    Private Sub NextLoadIndex()
        LoadProgress.Value += 1
        ' Value - 1 is the index of the channel just processed; after the third tick Value is 3
        ' and entry 2 is checked. A failed entry leaves the text at the previous count, so the
        ' text can lag behind the bar.
        If LoadChenelList(CInt(LoadProgress.Value - 1)).Err = False Then LoadProgressText.Text = "Закачано " & LoadProgress.Value & " из " & LoadChenelList.Count
    End Sub
    Private Sub CallBackLoadChenel()
        Me.Dispatcher.BeginInvoke(New ThreadD(AddressOf FinishLoadChenel))
    End Sub
    Private Sub FinishLoadChenel()
        ' Requests are matched to list items by name; a failed channel gets the delete icon status
        ' and a loaded one gets LoadChenel.
        For Each Item As Object In SelectChenelList.Items
            For i As Int32 = 0 To LoadChenelList.Count - 1
                If CType(Item, LoadChenelListItem).ChenelName = LoadChenelList(i).ChenelName Then
                    If LoadChenelList(i).Err = True Then
                        CType(Item, LoadChenelListItem).CurentStatus = LoadChenelListItem.LoadStatus.delete_12x12
                    Else
                        CType(Item, LoadChenelListItem).CurentStatus = LoadChenelListItem.LoadStatus.LoadChenel
                    End If
                End If
            Next
        Next
        LoadChenelBtn.Visibility = Windows.Visibility.Visible
        LoadProgress.Visibility = Windows.Visibility.Hidden
        LoadProgressText.Visibility = Windows.Visibility.Hidden
        GlaVGrid.IsEnabled = True
        ' The window closes only when the close-after-load option is checked.
        If CloseAfterLoad.IsChecked = True Then Me.Close()
    End Sub

End Class
