' A list row for one channel: the name, clipped with a tooltip, fills a star-width column. When
' the channel has announcements, a 17-pixel television icon sits in an auto-width second column.
' The constructor builds the whole layout, so later setting ChenelName or IsAnons does not change
' what is shown.
Imports System.Windows
Imports System.Windows.Controls

Public Class ChenelListItem
    Inherits System.Windows.Controls.Grid
#Region "Standart parameteres"
    Private cname As String
    Private anons As Boolean
#End Region
    Public Sub New(ByVal name As String, ByVal anon As Boolean)
        ChenelName = name
        IsAnons = anon
        Dim c As New ColumnDefinition
        c.Width = New GridLength(1, GridUnitType.Star)
        Dim s As New ColumnDefinition
        s.Width = New GridLength(1, GridUnitType.Auto)
        Me.ColumnDefinitions.Add(c)
        Me.ColumnDefinitions.Add(s)
        Me.Margin = New Windows.Thickness(5, 1, 5, 1)


        Dim tx As New Windows.Controls.TextBlock

        tx.Text = ChenelName
        tx.ToolTip = ChenelName
        Windows.Controls.Grid.SetColumn(tx, 0)

        ' The icon is added before the text, but the column each child is assigned to, not the
        ' order of adding, decides where it appears.
        If IsAnons Then
            Dim img As New Windows.Controls.Image
            img.Source = New Windows.Media.Imaging.BitmapImage(New Uri("/pict/television.png", System.UriKind.Relative))
            img.ToolTip = "ЕСТЬ АНОНСЫ!"
            img.Height = 17
            img.Width = 17
            Windows.Controls.Grid.SetColumn(img, 1)
            Me.Children.Add(img)
        End If

        Children.Add(tx)
    End Sub


    'Собственности
    Public Property ChenelName() As String
        Get
            Return cname
        End Get
        Set(ByVal value As String)
            cname = value
        End Set
    End Property

    Public Property IsAnons() As Boolean
        Get
            Return anons
        End Get
        Set(ByVal value As Boolean)
            anons = value
        End Set
    End Property
End Class
