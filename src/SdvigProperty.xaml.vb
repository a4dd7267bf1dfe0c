''' <summary>
''' Edits the time offset settings: loading fills the time zone list, selects the local zone, then
''' restores the saved zone index and option states, and a zone or manual value change checks the
''' matching option. Any close, including through the save button, writes every control's state and
''' recomputes the global Setting/Sdvig. In auto mode that offset is the zone's base UTC offset
''' hours minus 2, and otherwise it is the manual value. When SaveCurentSdvig is unchecked, all
''' per-channel offsets in the "Sdvig" section are erased.
''' </summary>
Public Class SdvigProperty

    Private Sub SdvigProperty_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        SaveSetting("TV agent", "Setting", "NoNew", "True")
        SaveSetting("TV agent", "Setting", "TimeZoneList", TimeZoneList.SelectedIndex.ToString)
        SaveSetting("TV agent", "Setting", "SdvigValue", UpDownRuchSdvig.CurentValue)
        SaveSetting("TV agent", "Setting", "AvtoSdvig", AvtoSdvig.IsChecked.ToString)
        SaveSetting("TV agent", "Setting", "RuchSdvig", RuchSdvig.IsChecked.ToString)
        SaveSetting("TV agent", "Setting", "SaveCurentSdvig", SaveCurentSdvig.IsChecked.ToString)
        If (SaveCurentSdvig.IsChecked = False) Then
            Try
                ' DeleteSetting raises an error when the section does not exist, which the empty
                ' Catch absorbs.
                DeleteSetting("TV agent", "Sdvig", Nothing)
            Catch ex As Exception
            End Try
        End If

        If AvtoSdvig.IsChecked Then
            ' Hours ignores minutes: a zone at UTC+5:30 gives 5, stored as 3.
            SaveSetting("TV agent", "Setting", "Sdvig", DirectCast(TimeZoneList.SelectedItem, TimeZoneInfo).BaseUtcOffset.Hours - 2)
        Else
            SaveSetting("TV agent", "Setting", "Sdvig", UpDownRuchSdvig.CurentValue)
        End If

    End Sub

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        For Each OneTimeZone In TimeZoneInfo.GetSystemTimeZones
            TimeZoneList.Items.Add(OneTimeZone)
            If (OneTimeZone.DisplayName = TimeZoneInfo.Local.DisplayName) Then TimeZoneList.SelectedItem = OneTimeZone
        Next
        If (GetSetting("TV agent", "Setting", "TimeZoneList", "") <> "") Then
            ' A stored index replaces the local-zone selection made in the loop above.
            TimeZoneList.SelectedIndex = Val(GetSetting("TV agent", "Setting", "TimeZoneList", ""))
        End If
        ' These values are read after the list is filled, so the stored values are the ones the
        ' controls end up showing.
        UpDownRuchSdvig.CurentValue = GetSetting("TV agent", "Setting", "SdvigValue", "0")
        AvtoSdvig.IsChecked = GetSetting("TV agent", "Setting", "AvtoSdvig", "True")
        RuchSdvig.IsChecked = GetSetting("TV agent", "Setting", "RuchSdvig", "False")
        SaveCurentSdvig.IsChecked = GetSetting("TV agent", "Setting", "SaveCurentSdvig", "True")
    End Sub

    Private Sub TimeZoneList_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        AvtoSdvig.IsChecked = True
    End Sub

    Private Sub SaveButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Close()
    End Sub

    Private Sub UpDownRuchSdvig_ChengeValue(value As String, isup As Boolean) Handles UpDownRuchSdvig.ChengeValue
        RuchSdvig.IsChecked = True
    End Sub
End Class
