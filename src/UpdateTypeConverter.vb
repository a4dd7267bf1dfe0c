' Shows a bound element only while the UpdateType value reports isupdate, and uses Hidden rather
' than Collapsed, so the element keeps its layout space when hidden. ConvertBack returns Nothing,
' so only one-way bindings work.
Imports System.Windows
Imports System.Windows.Data

Public Class UpdateTypeConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim upd As OtherFunc.UpdateType = CType(value, OtherFunc.UpdateType)
        If upd.isupdate Then Return Visibility.Visible Else Return Visibility.Hidden
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
