' A row in a programme listing, built in one of two layouts. A Title row shows a centred, bold,
' red day header two points larger than the base font. Other rows put a bold time in an auto-width
' column and the programme text in a wrapping star-width column. A non-empty announcement adds a
' clickable icon under the time, and clicking it raises ClickAnons with the text given to the
' constructor. A trailing "(1)", "(2)" or "(3)" in the programme text becomes a coloured marker
' symbol. ProgramAndTitle rows also append the title in red brackets.
Imports System.Windows
Imports System.Windows.Controls

Public Class ProgrammListItem
    Inherits System.Windows.Controls.Grid
    'Элементы
    Dim timTextBlock As New Windows.Controls.TextBlock
    Dim txtTextBlock As New Windows.Controls.TextBlock
    ''' <summary>
    ''' Base font size; the header uses fs + 2, and the FontSize setter keeps that offset.
    ''' </summary>
    Private fs As Integer = 14
    Private anonstext As String
    ''' <summary>
    ''' Set from the short time string even for Title rows, where no time is displayed.
    ''' </summary>
    Private TimeString As String

#Region "Events"
    Event ClickAnons(ByVal txt As String)
#End Region

#Region "Enumerations"
    'Стили элементов
    Enum ItemStyle
        Title = 1
        Program = 2
        ProgramAndTitle = 3
    End Enum
#End Region

    'Конструктор
    Public Sub New(ByVal timandd As Date, ByVal txt As String, ByVal tit As String, ByVal anons As String, ByVal styl As ItemStyle)
        Me.Margin = New Windows.Thickness(5, 5, 5, 5)
        anonstext = anons
        TimeString = timandd.ToShortTimeString
        Select Case styl
            Case ItemStyle.Title
                'Работаем с заголовком дня
                txtTextBlock.Foreground = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Red)
                txtTextBlock.HorizontalAlignment = Windows.HorizontalAlignment.Center
                txtTextBlock.VerticalAlignment = Windows.VerticalAlignment.Center
                ' Reads the getter, so with the default fs of 14 the header is 16.
                txtTextBlock.FontSize = FontSize + 2
                Dim b As New Windows.Documents.Bold
                b.Inlines.Add(tit)
                txtTextBlock.Inlines.Add(b)
                Me.Margin = New Windows.Thickness(5, 3, 5, 3)
                Children.Add(txtTextBlock)
            Case Else
                'Работаем с программами и рекламой
                Dim c1 As New ColumnDefinition
                c1.Width = New GridLength(1, GridUnitType.Auto)
                Dim c2 As New ColumnDefinition
                c2.Width = New GridLength(1, GridUnitType.Star)
                Me.ColumnDefinitions.Add(c1)
                Me.ColumnDefinitions.Add(c2)

                timTextBlock.TextWrapping = Windows.TextWrapping.Wrap
                timTextBlock.FontSize = FontSize
                timTextBlock.VerticalAlignment = Windows.VerticalAlignment.Center
                Dim ft As New Windows.Documents.Bold
                ft.Inlines.Add(timandd.ToShortTimeString)
                timTextBlock.Inlines.Add(ft)
                ' An empty anons means there is no announcement. Otherwise a clickable icon is
                ' stacked under the time and raises ClickAnons with this text.
                If anons <> "" Then
                    Dim sp As New Windows.Controls.StackPanel

                    Dim img As New Windows.Controls.Image
                    img.Source = New Windows.Media.Imaging.BitmapImage(New Uri("/pict/television.png", System.UriKind.Relative))
                    img.ToolTip = "Нажмите для просмотра анонса!"
                    img.Cursor = Windows.Input.Cursors.Hand
                    img.Height = 17
                    img.Width = 17
                    AddHandler img.MouseUp, AddressOf AnonsClick

                    sp.Children.Add(timTextBlock)
                    sp.Children.Add(img)
                    Windows.Controls.Grid.SetColumn(sp, 0)
                    Children.Add(sp)
                Else
                    Windows.Controls.Grid.SetColumn(timTextBlock, 0)
                    Children.Add(timTextBlock)
                End If
                txtTextBlock.FontSize = FontSize
                txtTextBlock.TextWrapping = Windows.TextWrapping.Wrap
                txtTextBlock.Margin = New Windows.Thickness(10, 0, 0, 0)
                txtTextBlock.VerticalAlignment = Windows.VerticalAlignment.Center
                ' Adding a string creates a Run as Inlines(0), which the marker code below casts
                ' and trims.
                txtTextBlock.Inlines.Add(txt)

                Dim tx As New Windows.Controls.TextBlock
                ' "News(2)" becomes the Run text "News" followed by a yellow square; other
                ' suffixes such as "(4)" stay as literal text.
                If txt.EndsWith("(1)") Then
                    CType(txtTextBlock.Inlines(0), Windows.Documents.Run).Text = txt.Substring(0, txt.Length - 3)
                    tx.Foreground = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Lime)
                    tx.Text = "●"
                    txtTextBlock.Inlines.Add(tx)
                ElseIf txt.EndsWith("(2)") Then
                    CType(txtTextBlock.Inlines(0), Windows.Documents.Run).Text = txt.Substring(0, txt.Length - 3)
                    tx.Foreground = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Yellow)
                    tx.Text = "■"
                    txtTextBlock.Inlines.Add(tx)
                ElseIf txt.EndsWith("(3)") Then
                    CType(txtTextBlock.Inlines(0), Windows.Documents.Run).Text = txt.Substring(0, txt.Length - 3)
                    tx.Foreground = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Red)
                    tx.Text = "▲"
                    txtTextBlock.Inlines.Add(tx)
                End If

                'Если есть заголовок то выводим его
                If styl = ItemStyle.ProgramAndTitle Then
                    Dim bol As New Windows.Documents.Bold
                    bol.Inlines.Add("   (" & tit & ")")
                    bol.Foreground = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Red)
                    txtTextBlock.Inlines.Add(bol)
                End If

                Windows.Controls.Grid.SetColumn(txtTextBlock, 1)
                Children.Add(txtTextBlock)
        End Select
    End Sub

#Region "Get,Set"
    'Размер шрифта
    Property FontSize() As Integer
        Get
            Return fs
        End Get
        Set(ByVal value As Integer)
            timTextBlock.FontSize = value
            ' Adjusts by the difference, so a header at 16 with fs 14 becomes 16 - 14 + 18 = 20
            ' when the size is set to 18, while the time block takes the value directly.
            txtTextBlock.FontSize = txtTextBlock.FontSize - fs + value
            fs = value
        End Set
    End Property

    ReadOnly Property Time As String
        Get
            Return TimeString
        End Get
    End Property

    ''' <summary>
    ''' Replaces both colours, including the red of a header row.
    ''' </summary>
    WriteOnly Property Foreground As Windows.Media.SolidColorBrush
        Set(ByVal value As Windows.Media.SolidColorBrush)
            txtTextBlock.Foreground = value
            timTextBlock.Foreground = value
        End Set
    End Property

    ReadOnly Property ProgrammTxt As Windows.Controls.TextBlock
        Get
            Return txtTextBlock
        End Get
    End Property
#End Region

    'serv
    Private Sub AnonsClick()
        RaiseEvent ClickAnons(anonstext)
    End Sub
End Class
