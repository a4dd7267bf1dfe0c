' Maps a value to an arrow character, with "Not" swapping which arrow zero gets; converting back
' yields a Visibility or negated Boolean rather than reading arrows.
Imports System.Windows
Imports System.Windows.Data
Public Class VisibleToPtichkaConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        If parameter = "Not" Then
            ' CByte turns False into 0 and True into 255, so False with "Not" gives ">"; values
            ' outside 0–255 raise an overflow.
            If CByte(value) = 0 Then
                Return ">"
            Else
                Return "<"
            End If
        Else
            If CByte(value) = 0 Then
                Return "<"
            Else
                Return ">"
            End If
        End If

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Treats zero as Collapsed and any other byte as Visible.
        If parameter = "vis" Then

            If CByte(value) = 0 Then Return Visibility.Collapsed Else Return Visibility.Visible

        End If

        Return Not CBool(value)
    End Function

End Class
