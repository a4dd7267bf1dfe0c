' A row in the channel-loading list: a checkbox labelled with the channel name, plus a status icon
' with a tooltip. The icon file comes from the LoadStatus member name, so a status change through
' CurentStatus swaps picture and tooltip together. Checking or unchecking the box raises
' ChengeCurentChecked, and listeners read IsChecked to see the new state. FileName carries the
' cached file name but plays no part in the layout.
Imports System.Windows
Imports System.Windows.Controls

Public Class LoadChenelListItem
    Inherits System.Windows.Controls.Grid

#Region "Standart Parameters"
    Private filname As String
    Private cname As String
    Private cstatus As LoadStatus
#End Region

#Region "Events"
    ''' <summary>
    ''' Has no arguments; handlers must query IsChecked themselves.
    ''' </summary>
    Event ChengeCurentChecked()
#End Region

#Region "Elements"
    Dim checbox As New Windows.Controls.CheckBox
    Dim img As New Windows.Controls.Image
#End Region

#Region "Enumeration"

    ''' <summary>
    ''' Member names double as icon file names under /pict/, so renaming one needs a matching png
    ''' file.
    ''' </summary>
    Enum LoadStatus
        LoadChenel = 1
        RedyLoadChenel = 2
        delete_12x12 = 3
    End Enum

#End Region
    'Конструктор 
    Public Sub New(ByVal name As String, ByVal fname As String, ByVal status As LoadStatus)
        FileName = fname
        ChenelName = name
        ' Its setter already loads the icon and tooltip; the same assignment is repeated at the
        ' end of the constructor.
        CurentStatus = status

        Dim c As New ColumnDefinition
        c.Width = New GridLength(1, GridUnitType.Star)
        Dim s As New ColumnDefinition
        s.Width = New GridLength(1, GridUnitType.Auto)
        Me.ColumnDefinitions.Add(c)
        Me.ColumnDefinitions.Add(s)
        Me.Margin = New Windows.Thickness(5, 3, 5, 3)


        AddHandler checbox.Checked, AddressOf ChengeChecked
        AddHandler checbox.Unchecked, AddressOf ChengeChecked
        checbox.Content = ChenelName
        ' Any name containing "анонсы", in any letter case, is drawn in orange (RGB 204, 102, 0)
        ' to mark announcement feeds.
        If ChenelName.ToLower.IndexOf("анонсы") > -1 Then checbox.Foreground = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(204, 102, 0))
        Windows.Controls.Grid.SetColumn(checbox, 0)

        img.Height = 17
        img.Width = 17
        img.Margin = New Windows.Thickness(5, 0, 0, 0)
        ' For example, RedyLoadChenel resolves to /pict/RedyLoadChenel.png.
        img.Source = New Windows.Media.Imaging.BitmapImage(New Uri("/pict/" & status.ToString & ".png", System.UriKind.Relative))
        img.ToolTip = GetImgToolTip(status)
        Windows.Controls.Grid.SetColumn(img, 1)

        Children.Add(checbox)
        Children.Add(img)
    End Sub

    'Собственности
#Region "Get,Set"
    'Имя файла в кешах 
    Public Property FileName() As String
        Get
            Return filname
        End Get
        Set(ByVal value As String)
            filname = value
        End Set
    End Property

    'Имя ченела
    Public Property ChenelName() As String
        Get
            Return cname
        End Get
        Set(ByVal value As String)
            cname = value
        End Set
    End Property

    'Статус ченела
    Property CurentStatus() As LoadStatus
        Get
            Return cstatus
        End Get
        Set(ByVal value As LoadStatus)
            cstatus = value
            img.Source = New Windows.Media.Imaging.BitmapImage(New Uri("/pict/" & value.ToString & ".png", System.UriKind.Relative))
            img.ToolTip = GetImgToolTip(value)
        End Set
    End Property

    'Вибран єтот ченел для показа или нет
    Property IsChecked() As Boolean
        Get
            Return checbox.IsChecked
        End Get
        Set(ByVal value As Boolean)
            checbox.IsChecked = value
        End Set
    End Property

#End Region

    'Serv
    Private Sub ChengeChecked()
        ' The event fires before IsChecked is reassigned; assigning the value the box already
        ' holds does not raise Checked or Unchecked again, so this does not loop.
        RaiseEvent ChengeCurentChecked()
        IsChecked = checbox.IsChecked
    End Sub

    ''' <summary>
    ''' Tooltips read error, loaded, or ready; a value outside the enum keeps the ready text.
    ''' </summary>
    Private Function GetImgToolTip(ByVal s As LoadStatus) As String
        Dim res As String = "Готов к загрузке"
        Select Case s
            Case LoadChenelListItem.LoadStatus.delete_12x12
                res = "Ошибка загрузки!!!"
            Case LoadChenelListItem.LoadStatus.LoadChenel
                res = "Загружен!"
            Case LoadChenelListItem.LoadStatus.RedyLoadChenel
                res = "Готов к загрузке."
        End Select
        Return res
    End Function
End Class
