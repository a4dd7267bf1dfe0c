' Builds a printable preview of one week's TV listings for the days and channels the user checks.
' Week files in the application's save folder fill the week list. Picking a week loads it, fills
' the channel checkboxes and calls LoadPreviev, which collects the checked days and channels and
' starts a worker thread. The worker lays the listings out in a FlowDocument, writes it into an
' XPS package at a fixed temp path, and queues the UI-thread steps that show the package and
' re-enable the window. The package field stays open between refreshes and is closed before the
' next one is made, or when the window closes.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Xps.Packaging
Imports System.Printing
Imports System.Windows.Xps
Imports System.Windows.Xps.Serialization
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Public Class PrintWindow
    ''' <summary>
    ''' Full paths of the week files, in the same order as the entries in NedeliList, so a selected
    ''' index finds its file.
    ''' </summary>
    Dim nedeli As New List(Of String)
    ''' <summary>
    ''' Channel names in the same order as the checkboxes in ChenelListBox, so LoadPreviev can turn
    ''' a checkbox index into a name.
    ''' </summary>
    Dim CurentChenelList As New List(Of String)
    Dim xpsdoc As XpsDocument
    Dim tempprint As String = Path.GetTempPath & "print.xps"
    Dim curentnedelia As String
    Dim listCanalov As New List(Of String)
    ''' <summary>
    ''' Day numbers starting at 1, taken from the positions of the checked boxes in DaysListBox.
    ''' </summary>
    Dim listdney As New List(Of Integer)
    Dim curweek As AllTVinWeek
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        loadnedeli()
    End Sub
    Private Sub loadnedeli()
        NedeliList.Items.Clear()
        nedeli.Clear()
        ' Each file name without its extension must parse with DateValue, or building the list
        ' below throws.
        For Each nedelia As String In Directory.GetFiles(My.Application.SavePath)
            nedeli.Add(nedelia)
        Next nedelia
        Dim listnedel As Integer
        For i As Integer = 0 To nedeli.Count - 1
            NedeliList.Items.Add("с " & Path.GetFileNameWithoutExtension(nedeli.Item(i)) & " по " _
                                 & DateAdd(DateInterval.Day, 6, DateValue(Path.GetFileNameWithoutExtension(nedeli.Item(i)))))
            ' listnedel starts at 0, so the first week is selected when none contains today. If
            ' several weeks contain today, the last one wins.
            If DateValue(Path.GetFileNameWithoutExtension(nedeli.Item(i))) <= Now.Date And DateAdd(DateInterval.Day, 6, DateValue(Path.GetFileNameWithoutExtension(nedeli.Item(i)))) >= Now.Date Then listnedel = i
        Next
        If NedeliList.Items.Count > 0 Then NedeliList.SelectedIndex = listnedel
    End Sub
    Private Sub NedeliList_SelectionChanged()
        curweek = OtherFunc.OpenChenel(nedeli.Item(NedeliList.SelectedIndex))
        CurentChenelList.Clear()
        For Each chen As AllTVinWeek.OneChenel In curweek.AllChenel
            CurentChenelList.Add(chen.Name)
        Next chen
        ChenelListBox.Items.Clear()
        For Each namechenel As String In CurentChenelList
            Dim CheckBox As New CheckBox
            CheckBox.Content = namechenel
            ChenelListBox.Items.Add(CheckBox)
        Next namechenel
        ' Checks the first channel so the first preview is not empty. A week of announcement
        ' lists alone has no channel to check.
        If ChenelListBox.Items.Count > 0 Then CType(ChenelListBox.Items(0), CheckBox).IsChecked = True
        LoadPreviev()
    End Sub
    Private Sub LoadPreviev()
        SetChenelList.IsOpen = False
        SetDaysList.IsOpen = False
        ' The file path is kept again here, but CreateXPS reads the week from curweek, which the
        ' selection handler loaded.
        curentnedelia = nedeli.Item(NedeliList.SelectedIndex)

        listdney.Clear()
        ' Box index 0 becomes day 1, whose date in CreateXPS is PonedelnicDay itself; index 2
        ' becomes day 3, two days after it.
        For day As Integer = 0 To DaysListBox.Items.Count - 1
            If CType(DaysListBox.Items(day), CheckBox).IsChecked Then
                listdney.Add(day + 1)
            End If
        Next day

        listCanalov.Clear()
        ' Relies on CurentChenelList and ChenelListBox having been filled in the same order.
        For chen As Integer = 0 To ChenelListBox.Items.Count - 1
            If CType(ChenelListBox.Items(chen), CheckBox).IsChecked Then
                listCanalov.Add(CurentChenelList.Item(chen))
            End If
        Next chen

        ' Spins the progress image a full turn every two seconds until FinishCreateXPS swaps the
        ' transform out.
        Dim rotate As New DoubleAnimation
        rotate.To = 360
        rotate.Duration = New Duration(New TimeSpan(0, 0, 2))
        rotate.RepeatBehavior = RepeatBehavior.Forever
        Dim rot As New RotateTransform()
        rot.BeginAnimation(RotateTransform.AngleProperty, rotate)
        CreateXPSProgress.RenderTransform = rot
        CreateXPSProgressFon.Visibility = Visibility.Visible
        ' Kept disabled while the worker reads the lists, the week and the package, so no new
        ' selection replaces them under it; FinishCreateXPS enables it again.
        IsEnabled = False
        ' Every refresh writes a new package to the same temp path, so the previous package is
        ' taken from the viewer and closed, and its file removed, first.
        PreviuDocument.Document = Nothing
        If xpsdoc IsNot Nothing Then xpsdoc.Close()
        If File.Exists(tempprint) Then File.Delete(tempprint)
        xpsdoc = New XpsDocument(tempprint, FileAccess.ReadWrite)
        ' CreateXPS builds WPF content, so it runs on a thread of its own in the STA. The callback
        ' fires when it ends; a failure is shown first, and the spinner is always hidden.
        Dim thrd As New System.Threading.Thread(Sub()
                                                    Try
                                                        CreateXPS()
                                                    Catch ex As Exception
                                                        MsgBox(ex.Message, MsgBoxStyle.Critical)
                                                    End Try
                                                    ' Runs after a failure too. The message box blocks
                                                    ' this thread until it is dismissed, so the window
                                                    ' stays disabled until then.
                                                    CallBakCreateXPS()
                                                End Sub)
        ' WPF objects such as FlowDocument need an STA thread. Background lets the app exit while
        ' the worker still runs.
        thrd.SetApartmentState(System.Threading.ApartmentState.STA)
        thrd.IsBackground = True
        thrd.Start()
    End Sub
    Private Delegate Sub ThreadD()

    Private Sub CreateXPS()
        Dim xpsdocwr As XpsDocumentWriter = XpsDocument.CreateXpsDocumentWriter(xpsdoc)
        Dim flowdoc As New FlowDocument
        flowdoc.FontSize = 12
        flowdoc.FontFamily = New FontFamily("Arial")
        flowdoc.PageHeight = 1122.24
        flowdoc.PageWidth = 792.96
        flowdoc.PagePadding = New Thickness(37.79527559055118)
        ' (792.96 - 117) / 4 gives about 168.99 per column. With IsColumnWidthFlexible off, the
        ' columns keep exactly that width.
        flowdoc.ColumnWidth = (flowdoc.PageWidth - 117) / 4
        flowdoc.IsColumnWidthFlexible = False
        Dim foundmassiv As New List(Of AllTVinWeek.FindProgrammListType)
        For Each dayofweek As Integer In listdney
            Dim paragraphday As New Paragraph
            paragraphday.Background = New SolidColorBrush(Colors.Black)
            paragraphday.Foreground = New SolidColorBrush(Colors.White)
            Dim daytext As New Bold
            paragraphday.TextAlignment = TextAlignment.Center
            paragraphday.Margin = New Thickness(4)
            paragraphday.Padding = New Thickness(2)
            daytext.Inlines.Add(WeekdayName(dayofweek).ToUpper)
            daytext.Inlines.Add(New LineBreak)
            daytext.Inlines.Add((curweek.PonedelnicDay.AddDays(dayofweek - 1).ToLongDateString))
            paragraphday.Inlines.Add(daytext)
            flowdoc.Blocks.Add(paragraphday)
            For Each chenel As String In listCanalov
                Dim sdvig As Integer
                ' A shift stored for this channel takes priority. The marker "not" means none is
                ' stored, so the general shift is used, or 0 if that is missing too. The string is
                ' converted to Integer on assignment.
                If GetSetting("TV agent", "Sdvig", chenel, "not") = "not" Then
                    sdvig = GetSetting("TV agent", "Setting", "Sdvig", "0")
                Else
                    sdvig = GetSetting("TV agent", "Sdvig", chenel)
                End If
                ' Replaced for each channel; the list made before the loop is never read.
                foundmassiv = curweek.FindByDate(curweek.PonedelnicDay.AddDays(dayofweek - 1), chenel, sdvig, False)
                Dim pCan As New Paragraph
                Dim fontstyle As New Bold
                fontstyle.Inlines.Add(chenel)
                pCan.Inlines.Add(fontstyle)
                pCan.FontSize = 14
                pCan.TextAlignment = TextAlignment.Center
                pCan.Margin = New Thickness(7)
                flowdoc.Blocks.Add(pCan)
                For Each itemprogr As AllTVinWeek.FindProgrammListType In foundmassiv
                    Dim para As New Paragraph
                    Dim newbold As New Bold
                    newbold.Inlines.Add(itemprogr.Data.ToShortTimeString)
                    para.Inlines.Add(newbold)
                    para.Inlines.Add(" " & itemprogr.Text)
                    para.TextAlignment = TextAlignment.Left
                    para.Margin = New Thickness(2)
                    flowdoc.Blocks.Add(para)
                Next itemprogr
            Next chenel
        Next dayofweek
        xpsdocwr.Write(DirectCast(flowdoc, IDocumentPaginatorSource).DocumentPaginator)
        ' SetDoc is queued before FinishCreateXPS, at the same priority, so the document is shown
        ' before the window is re-enabled. If CreateXPS throws, this line is never reached and the
        ' viewer stays empty.
        Me.Dispatcher.BeginInvoke(New ThreadD(AddressOf SetDoc), Windows.Threading.DispatcherPriority.Normal)
    End Sub
    ''' <summary>
    ''' The viewer reads the pages from the package as it shows them, so the package stays open
    ''' until the next refresh or until the window closes.
    ''' </summary>
    Private Sub SetDoc()
        PreviuDocument.Document = xpsdoc.GetFixedDocumentSequence()
    End Sub
    Private Sub Window_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Closes the package from the last refresh, which SetDoc left open for the viewer.
        If xpsdoc IsNot Nothing Then xpsdoc.Close()
    End Sub
    Private Sub CallBakCreateXPS()
        ' Runs on the worker thread, so the UI changes in FinishCreateXPS are posted to the
        ' window's dispatcher.
        Me.Dispatcher.BeginInvoke(New ThreadD(AddressOf FinishCreateXPS), Windows.Threading.DispatcherPriority.Normal)
    End Sub
    Private Sub FinishCreateXPS()
        CreateXPSProgressFon.Visibility = Visibility.Hidden
        IsEnabled = True
        ' A fresh transform takes the place of the animated one, which stops the spinning.
        CreateXPSProgress.RenderTransform = New RotateTransform()
    End Sub
    Private Sub ChenelListSort_MouseUp(sender As Object, e As Input.MouseButtonEventArgs)
        ' Only opens the popup. LoadPreviev closes it again when it builds the next preview.
        SetChenelList.IsOpen = True
    End Sub
    Private Sub DaysListSort_MouseUp(sender As Object, e As Input.MouseButtonEventArgs)
        SetDaysList.IsOpen = True
    End Sub
    Private Sub SelectAllChenel_Click(sender As Object, e As RoutedEventArgs)
        ' Only changes the checkboxes; the preview reflects them the next time LoadPreviev runs.
        For i As Integer = 0 To ChenelListBox.Items.Count - 1
            CType(ChenelListBox.Items(i), CheckBox).IsChecked = True
        Next
    End Sub
    Private Sub UnselectAllChenel_Click(sender As Object, e As RoutedEventArgs)
        For i As Integer = 0 To ChenelListBox.Items.Count - 1
            CType(ChenelListBox.Items(i), CheckBox).IsChecked = False
        Next
    End Sub
End Class
