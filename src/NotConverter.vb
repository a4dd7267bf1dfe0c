Imports System.Windows
Imports System.Windows.Data
''' <summary>
''' Returns a Visibility when the parameter is "vis" (and back, True for Visible), and the
''' negated Boolean for any other parameter.
''' </summary>
Public Class NotConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        If parameter = "vis" Then

            ' Any nonzero flag shows the element. CByte throws for values outside 0 to 255.
            If CByte(value) = 0 Then Return Visibility.Collapsed Else Return Visibility.Visible

        End If
        Return Not CBool(value)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If parameter = "vis" Then

            Return CType(value, Visibility) = Visibility.Visible

        End If

        Return Not CBool(value)
    End Function

End Class
