' Lists the saved week files from the save folder, loads the chosen week into
' My.Application.CurWeek, and shows its announcement and channel names so the user can hide
' channels, set a per-channel time offset, or delete the whole week. The private nedeli list holds
' the full file paths in the same order as the NedeliListBox entries, so a selected index in the
' box picks its file from nedeli. Hidden items stay in SelectChenelList until KillSaveBtn_Click
' matches them by name, strips them from CurWeek and saves the week or deletes its file. Offsets
' and the auto-delete choice are kept with SaveSetting under the "TV agent" application name.
Imports System.Windows.Threading
Public Class RedaktorChenelWindow

    Dim nedeli As New List(Of String)

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        LoadNedeli()
        AutoKillNedeli.IsChecked = GetSetting("TV agent", "Setting", "AutoKillNedeli", "False")
    End Sub

    Private Sub CloseMe_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Close()
    End Sub
    Private Sub CloseWind_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the week list from the files in the save folder; if the folder holds no files, the
    ''' method returns with the box empty and nedeli unchanged.
    ''' </summary>
    Private Sub LoadNedeli()
        NedeliListBox.Items.Clear()
        If (IO.Directory.GetFiles(My.Application.SavePath).Length = 0) Then Exit Sub
        nedeli.Clear()
        For Each newStringNedeli As String In IO.Directory.GetFiles(My.Application.SavePath)
            nedeli.Add(newStringNedeli)
        Next
        For i As Integer = 0 To nedeli.Count - 1
            ' Each file name without extension must parse as a date; the label runs from that date
            ' to six days later, so each entry spans seven days.
            NedeliListBox.Items.Add("с " & IO.Path.GetFileNameWithoutExtension(nedeli(i)) & " по " & DateAdd(DateInterval.Day, 6, DateValue(IO.Path.GetFileNameWithoutExtension(nedeli(i)))))
        Next
        ' Selecting the first entry raises SelectionChanged, which loads that week's channels.
        If (NedeliListBox.Items.Count > 0) Then
            NedeliListBox.SelectedIndex = 0
        End If
    End Sub

    Private Sub DeleteNedeli_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If (MsgBox("Вы уверины, что хотите удалить всю неделю целиком? Отменить это действие будет не возможно!", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Внимание!") = MsgBoxResult.Yes) Then
            ' CurWeek is cleared before its file goes, and the deleted path is taken by the
            ' selected index, so a week must be selected.
            My.Application.CurWeek = Nothing
            IO.File.Delete(nedeli.Item(NedeliListBox.SelectedIndex))
            SelectChenelList.Items.Clear()
            LoadNedeli()
            ' With no weeks left, the window closes and reports True to its caller.
            If (NedeliListBox.Items.Count = 0) Then
                DialogResult = True
                Close()
            End If
        End If
    End Sub

    Private Sub NedeliListBox_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles NedeliListBox.SelectionChanged
        ' Clearing or reloading the box raises this with index -1, which must not load a week.
        If (NedeliListBox.SelectedIndex > -1) Then
            SelectChenelList.Items.Clear()
            ' nedeli already holds full paths, and Path.Combine returns its second argument when
            ' that is rooted, so the call yields the stored path unchanged.
            My.Application.CurWeek = OpenChenel(IO.Path.Combine(My.Application.SavePath, nedeli.Item(NedeliListBox.SelectedIndex)))
            ' Announcement entries are listed before channels; later steps find items by their
            ' text, not their position.
            For Each onechenel As TV_agent.AllTVinWeek.OneChenelAnons In My.Application.CurWeek.AllAnons
                Dim NewSelectChenelListItems As New ListBoxItem
                NewSelectChenelListItems.Content = onechenel.Name
                SelectChenelList.Items.Add(NewSelectChenelListItems)
            Next
            For Each onechenel As TV_agent.AllTVinWeek.OneChenel In My.Application.CurWeek.AllChenel
                Dim NewSelectChenelListItems As New ListBoxItem
                NewSelectChenelListItems.Content = onechenel.Name
                SelectChenelList.Items.Add(NewSelectChenelListItems)
            Next
            If (SelectChenelList.Items.Count > 0) Then
                SelectChenelList.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub SetSdvigWindow_Opened(sender As System.Object, e As System.EventArgs)
        ' Offsets are edited only when an item is selected and its text does not contain "Анонсы";
        ' otherwise the value box and save button are disabled.
        If ((SelectChenelList.SelectedIndex > -1) AndAlso (DirectCast((SelectChenelList.Items.Item(SelectChenelList.SelectedIndex)), ListBoxItem).Content.ToString.IndexOf("Анонсы") = -1)) Then
            SdvigValue.IsEnabled = True
            SaveButton.IsEnabled = True
            Dim oldsdvig As Integer
            ' A channel's own offset is stored under the "Sdvig" section with its name as key;
            ' "not" marks a missing key, and the global Setting/Sdvig value is used instead.
            If (GetSetting("TV agent", "Sdvig", (DirectCast((SelectChenelList.Items.Item(SelectChenelList.SelectedIndex)), ListBoxItem).Content.ToString), "not") <> "not") Then
                oldsdvig = GetSetting("TV agent", "Sdvig", (DirectCast((SelectChenelList.Items.Item(SelectChenelList.SelectedIndex)), ListBoxItem).Content.ToString), "0")
            Else
                oldsdvig = GetSetting("TV agent", "Setting", "Sdvig", "0")
            End If
            ' oldsdvig is an Integer, so its text never holds "+"; positive values gain a sign for
            ' display: 3 shows "+3", while -2 and 0 stay as they are.
            If ((oldsdvig.ToString.IndexOf("+") = -1) And (oldsdvig > 0)) Then
                SdvigValue.CurentValue = "+" & oldsdvig
            Else
                SdvigValue.CurentValue = oldsdvig
            End If
        Else
            SdvigValue.IsEnabled = False
            SaveButton.IsEnabled = False
        End If
    End Sub

    Private Sub SetSdvigChenel_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        SetSdvigWindow.IsOpen = True
    End Sub

    Private Sub SaveButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Stores the value under the selected channel's name, the same key the popup reads back
        ' when it opens.
        SaveSetting("TV agent", "Sdvig", (DirectCast((SelectChenelList.Items.Item(SelectChenelList.SelectedIndex)), ListBoxItem).Content.ToString), SdvigValue.CurentValue)
        SetSdvigWindow.IsOpen = False
    End Sub

    Private Sub DeleteChenel_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Hiding only marks items; nothing is removed from the week until KillSaveBtn_Click runs.
        For Each item In SelectChenelList.SelectedItems
            DirectCast(item, ListBoxItem).Visibility = Windows.Visibility.Collapsed
        Next
    End Sub

    Private Sub KillSaveBtn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Counts hidden items; if every item is hidden, the whole week is deleted: at once with
        ' AutoKillNedeli checked, else after the user agrees. With no week there is nothing to delete.
        Dim itemcoll As Integer = 0
        For itemindex As Integer = 0 To SelectChenelList.Items.Count - 1
            If (DirectCast((SelectChenelList.Items.Item(itemindex)), ListBoxItem).Visibility = Windows.Visibility.Collapsed) Then itemcoll = itemcoll + 1
        Next
        ' Some items remain visible, so only the hidden ones are dropped from the week.
        If (itemcoll <> SelectChenelList.Items.Count) Then
            Dim NewOneChenelAnonsList As New List(Of TV_agent.AllTVinWeek.OneChenelAnons)
            Dim NewOneChenelList As New List(Of TV_agent.AllTVinWeek.OneChenel)

            For itemindex As Integer = 0 To SelectChenelList.Items.Count - 1
                If (DirectCast((SelectChenelList.Items.Item(itemindex)), ListBoxItem).Visibility = Windows.Visibility.Collapsed) Then
                    ' Matching is by name, so every announcement or channel sharing a hidden
                    ' item's text is collected.
                    For Each oneanons In My.Application.CurWeek.AllAnons
                        If (oneanons.Name = DirectCast((SelectChenelList.Items.Item(itemindex)), ListBoxItem).Content.ToString) Then NewOneChenelAnonsList.Add(oneanons)
                    Next
                    For Each onechenels In My.Application.CurWeek.AllChenel
                        If (onechenels.Name = DirectCast((SelectChenelList.Items.Item(itemindex)), ListBoxItem).Content.ToString) Then NewOneChenelList.Add(onechenels)
                    Next
                End If
            Next
            ' Removal happens after collection because removing from a list while a For Each walks
            ' it throws.
            For Each oneanons In NewOneChenelAnonsList
                My.Application.CurWeek.AllAnons.Remove(oneanons)
            Next
            For Each onechenels In NewOneChenelList
                My.Application.CurWeek.AllChenel.Remove(onechenels)
            Next
            ' The file is written only when at least one entry was removed.
            If ((NewOneChenelAnonsList.Count > 0) Or (NewOneChenelList.Count > 0)) Then
                SaveChenel(IO.Path.Combine(My.Application.SavePath, nedeli.Item(NedeliListBox.SelectedIndex)), My.Application.CurWeek)
            End If

        Else
            If (NedeliListBox.SelectedIndex > -1 AndAlso (AutoKillNedeli.IsChecked OrElse MsgBox("Вы удалили все телеканалы из списка. Вы уверены, что хотите удалить неделю целиком?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Внимание!") = MsgBoxResult.Yes)) Then
                ' Clears CurWeek and then deletes the week file through its selected index.
                My.Application.CurWeek = Nothing
                IO.File.Delete(nedeli.Item(NedeliListBox.SelectedIndex))
            End If
        End If
        ' The AutoKillNedeli choice is kept on every path. The dialog reports True on every path,
        ' including when nothing changed or deletion was declined.
        SaveSetting("TV agent", "Setting", "AutoKillNedeli", AutoKillNedeli.IsChecked)
        DialogResult = True
        Close()
    End Sub

    Private Delegate Sub ThreadD()

End Class
