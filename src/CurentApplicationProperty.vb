' Dependency object for app-wide state that XAML can bind to: the update status, whether the info
' border is hidden, and fact or listing mode for schedules. The constructor loads the two flags
' from the registry through GetSetting under "TV agent"/"Setting".
Imports System.Windows

Public Class CurentApplicationProperty
    Inherits Windows.DependencyObject

    Public Shared ReadOnly IsUpdateProperty As DependencyProperty = DependencyProperty.Register("IsUpdate", GetType(OtherFunc.UpdateType), GetType(CurentApplicationProperty))

    Public Shared ReadOnly HideInfoBorderProperty As DependencyProperty = DependencyProperty.Register("HideInfoBorder", GetType(Boolean), GetType(CurentApplicationProperty))

    Public Shared ReadOnly FactRejimProperty As DependencyProperty = DependencyProperty.Register("FactRejim", GetType(Boolean), GetType(CurentApplicationProperty))

    Public Sub New()
        Me.IsUpdate = New OtherFunc.UpdateType()
        ' CBool throws if the stored text is not a Boolean literal; when nothing is stored the
        ' default is "False".
        Me.HideInfoBorder = CBool(GetSetting("TV agent", "Setting", "HideInfoBorder", "False"))
        ' Fact mode is on only when the stored MenuMode is exactly "Fact", and it is on when
        ' nothing has been stored yet.
        Me.FactRejim = GetSetting("TV agent", "Setting", "MenuMode", "Fact") = "Fact"
    End Sub
    Public Property FactRejim As Boolean
        Get
            Return CType(Me.GetValue(FactRejimProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(FactRejimProperty, value)
        End Set
    End Property

    Public Property HideInfoBorder As Boolean
        Get
            Return CType(Me.GetValue(HideInfoBorderProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(HideInfoBorderProperty, value)
        End Set
    End Property

    Public Property IsUpdate As OtherFunc.UpdateType
        Get
            Dim val As Object = Me.GetValue(IsUpdateProperty)
            ' A fresh UpdateType is returned when nothing is stored, but it is not written back,
            ' so each such read yields a new instance.
            If val Is Nothing Then
                Return New OtherFunc.UpdateType()
            End If
            Return CType(val, OtherFunc.UpdateType)
        End Get
        Set(ByVal value As OtherFunc.UpdateType)
            Me.SetValue(IsUpdateProperty, value)
        End Set
    End Property

End Class
