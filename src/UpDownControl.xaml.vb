' Implements a signed step counter shown as text in SdvigValue and changed one unit at a time: a
' sender named SdvigUp steps up, and any other sender steps down. SdvigTic reads the current text
' with Val and checks the new value against the range from -minval to maxval. It writes the value
' back with a "+" when positive and raises ChengeValue with the new text and the direction. Both
' limits start at 12 on initialization and can be changed through MaxValue and MinValue.
Imports System.Windows, System.Windows.Controls, System.Windows.Data, System.Windows.Documents, System.Windows.Input, System.Windows.Media, System.Windows.Media.Imaging, System.Windows.Navigation
Imports System.Windows.Threading


Partial Public Class UpDownControl

    ''' <summary>
    ''' The default range is -12 to +12; minval is a magnitude, so the lower limit is its negative.
    ''' </summary>
    Private Sub UpDownControl_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
        maxval = 12
        minval = 12
    End Sub

    Private maxval As Integer

    Private minval As Integer

    Public Event ChengeValue(ByVal CurValie As String, ByVal isup As Boolean)

    Private Sub SdvigTic(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If CType(sender, Control).Name = "SdvigUp" Then
            ' The strict tests against maxval + 1 and -minval - 1 allow exactly -minval through
            ' maxval for whole numbers: with maxval 12, pressing up at "+12" tests 13 < 13, which
            ' fails, so nothing changes and no event is raised.
            If Val(SdvigValue.Text) + 1 < maxval + 1 And Val(SdvigValue.Text) + 1 > 0 - minval - 1 Then
                SdvigValue.Text = Val(SdvigValue.Text) + 1
                ' Positive values carry a leading "+", e.g. "+3", and Val still reads that as 3 on
                ' the next step; zero and negatives have no prefix.
                If Val(SdvigValue.Text) > 0 Then SdvigValue.Text = "+" & SdvigValue.Text
                RaiseEvent ChengeValue(SdvigValue.Text, True)
            End If
        Else
            If Val(SdvigValue.Text) - 1 < maxval + 1 And Val(SdvigValue.Text) - 1 > 0 - minval - 1 Then
                SdvigValue.Text = Val(SdvigValue.Text) - 1
                If Val(SdvigValue.Text) > 0 Then SdvigValue.Text = "+" & SdvigValue.Text
                RaiseEvent ChengeValue(SdvigValue.Text, False)
            End If
        End If
    End Sub

    Public Property MaxValue() As Integer
        Get
            Return maxval
        End Get
        Set(ByVal value As Integer)
            maxval = value
        End Set
    End Property

    Public Property CurentValue() As String
        Get
            Return SdvigValue.Text
        End Get
        Set(ByVal value As String)
            SdvigValue.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Set from XAML; nothing reads it.
    ''' </summary>
    Public Property ValidateValue As String

    ''' <summary>
    ''' A magnitude: the lowest value SdvigTic allows is the negative of this number.
    ''' </summary>
    Public Property MinValue() As Integer
        Get
            Return minval
        End Get
        Set(ByVal value As Integer)
            minval = value
        End Set
    End Property

End Class
