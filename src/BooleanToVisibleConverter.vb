''' <summary>
''' Turns a Boolean binding value into Visible or Collapsed, and a converter parameter of exactly
''' "Not" inverts the mapping; any other parameter, or none, gives the plain mapping. ConvertBack
''' returns Nothing, so only one-way bindings are meaningful.
''' </summary>
Public Class BooleanToVisibleConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type,
                            ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If parameter <> "Not" Then
            If value Then
                Return Windows.Visibility.Visible
            Else
                Return Windows.Visibility.Collapsed
            End If
        Else
            If value Then
                Return Windows.Visibility.Collapsed
            Else
                Return Windows.Visibility.Visible
            End If
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type,
        ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
