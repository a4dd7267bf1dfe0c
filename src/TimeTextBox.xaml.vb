' Implements a keyboard-driven HH:MM entry control built from five text blocks: H1 and H2 for the
' hour digits, R between hours and minutes, and M1 and M2 for the minute digits. A mouse press
' highlights all the blocks and takes focus. Each digit key then goes through chengetext at the
' slot held in curpos. That call checks the digit against the limits for that slot, clears the
' slot's highlight and raises CurentValueChenge. KeyDown advances curpos after every key and wraps
' from 5 back to 1. Losing focus clears the highlights and restarts at slot 1, and CurentValue
' converts between the digits and a TimeSpan.
Imports System.Windows, System.Windows.Controls, System.Windows.Data, System.Windows.Documents, System.Windows.Input, System.Windows.Media, System.Windows.Media.Imaging, System.Windows.Navigation

Partial Public Class TimeTextBox


    Public Event CurentValueChenge()

    ''' <summary>
    ''' Highlights every block and takes focus; curpos is left as it is, so typing carries on at the
    ''' current slot.
    ''' </summary>
    Private Sub T_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectAllTextBloc()
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Clears all highlights and restarts entry at the first hour digit.
    ''' </summary>
    Private Sub TimeTextBox_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.LostFocus
        UnSelectAllTextBloc()
        curpos = 1
    End Sub

    ''' <summary>
    ''' Next slot to fill, from 1 to 5; slot 3 is R, which chengetext skips by moving on to slot 4.
    ''' </summary>
    Dim curpos As Integer = 1

    Private Sub UserControl_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)


        Select Case e.Key
            Case Input.Key.NumPad0
                Call chengetext(curpos, "0")
            Case Input.Key.NumPad1
                Call chengetext(curpos, "1")
            Case Input.Key.NumPad2
                Call chengetext(curpos, "2")
            Case Input.Key.NumPad3
                Call chengetext(curpos, "3")
            Case Input.Key.NumPad4
                Call chengetext(curpos, "4")
            Case Input.Key.NumPad5
                Call chengetext(curpos, "5")
            Case Input.Key.NumPad6
                Call chengetext(curpos, "6")
            Case Input.Key.NumPad7
                Call chengetext(curpos, "7")
            Case Input.Key.NumPad8
                Call chengetext(curpos, "8")
            Case Input.Key.NumPad9
                Call chengetext(curpos, "9")
            Case Input.Key.D0
                Call chengetext(curpos, "0")
            Case Input.Key.D1
                Call chengetext(curpos, "1")
            Case Input.Key.D2
                Call chengetext(curpos, "2")
            Case Input.Key.D3
                Call chengetext(curpos, "3")
            Case Input.Key.D4
                Call chengetext(curpos, "4")
            Case Input.Key.D5
                Call chengetext(curpos, "5")
            Case Input.Key.D6
                Call chengetext(curpos, "6")
            Case Input.Key.D7
                Call chengetext(curpos, "7")
            Case Input.Key.D8
                Call chengetext(curpos, "8")
            Case Input.Key.D9
                Call chengetext(curpos, "9")
        End Select
        
        ' After slot 5 the entry wraps to slot 1 and every block is highlighted again, so typing
        ' 1, 9, 3, 0 from slot 1 fills 19:30 and the next digit overwrites H1.
        If curpos = 5 Then
            curpos = 1
            Call SelectAllTextBloc()
        Else
            curpos += 1
        End If
        
    End Sub

    Private Sub chengetext(ByVal curentposition As Integer, ByVal value As String)
        Select Case curentposition
            Case 1
                ' value is a one-character string that VB converts to a number for these
                ' comparisons, so only "0" to "2" are accepted as the first hour digit; a rejected
                ' digit leaves H1 unchanged but still clears its highlight and advances the slot.
                If value >= 0 And value <= 2 Then
                    H1.Text = value
                    ' Keeps the hour at 23 or below: with H2 showing 9, typing 2 here turns 19
                    ' into 23.
                    If value = 2 And H2.Text > 3 Then H2.Text = 3
                End If
                H1.Background = New SolidColorBrush()
            Case 2
                ' When the first hour digit is 2 the second is limited to 0–3, keeping hours
                ' within 00–23; otherwise any digit is taken.
                If H1.Text = 2 Then
                    If value >= 0 And value <= 3 Then
                        H2.Text = value
                    End If
                Else
                    H2.Text = value
                End If
                H2.Background = New SolidColorBrush()
            ' R holds no digit, so this bumps curpos to 4 and writes the digit into M1 through a
            ' recursive call; that call raises CurentValueChenge once and the line below raises it
            ' again, and KeyDown's own increment then moves on to slot 5.
            Case 3
                curpos += 1
                Call chengetext(curpos, value)
                R.Background = New SolidColorBrush()
            Case 4
                ' The first minute digit is limited to 0–5, so minutes stay under 60.
                If value >= 0 And value <= 5 Then M1.Text = value
                M1.Background = New SolidColorBrush()
            Case 5
                M2.Text = value
                M2.Background = New SolidColorBrush()
        End Select
        RaiseEvent CurentValueChenge()
    End Sub

    Private Sub SelectAllTextBloc()
        H1.Background = New SolidColorBrush(Color.FromRgb(170, 255, 255))
        H2.Background = New SolidColorBrush(Color.FromRgb(170, 255, 255))
        R.Background = New SolidColorBrush(Color.FromRgb(170, 255, 255))
        M1.Background = New SolidColorBrush(Color.FromRgb(170, 255, 255))
        M2.Background = New SolidColorBrush(Color.FromRgb(170, 255, 255))
    End Sub

    Private Sub UnSelectAllTextBloc()
        H1.Background = New SolidColorBrush()
        H2.Background = New SolidColorBrush()
        R.Background = New SolidColorBrush()
        M1.Background = New SolidColorBrush()
        M2.Background = New SolidColorBrush()
    End Sub

    Public Property CurentValue() As TimeSpan
        Get
            ' Val turns the joined digits into numbers, e.g. H1 "1", H2 "9", M1 "3", M2 "0" give
            ' 19 hours 30 minutes; seconds are always zero.
            Dim RSpan As New TimeSpan(CInt(Val(H1.Text & H2.Text)), CInt(Val(M1.Text & M2.Text)), 0)
            Return RSpan
        End Get
        Set(ByVal value As TimeSpan)
            ' Picks the digits from TimeSpan's default hh:mm:ss text: for 07:05:00, indices 0, 1,
            ' 3 and 4 give 0, 7, 0 and 5. Seconds are dropped and no event is raised.
            H1.Text = value.ToString.Substring(0, 1)
            H2.Text = value.ToString.Substring(1, 1)
            M1.Text = value.ToString.Substring(3, 1)
            M2.Text = value.ToString.Substring(4, 1)
        End Set
    End Property

End Class
