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
    Dim nedeli As New List(Of String) '3.1.4.0
    Dim CurentChenelList As New List(Of String) '3.1.4.0
    Dim xpsdoc As XpsDocument '3.1.6.0
    Dim tempprint As String = Path.GetTempPath & "print.xps" '3.1.6.0
    Dim curentnedelia As String '3.1.6.0
    Dim listCanalov As New List(Of String) '3.1.6.1
    Dim listdney As New List(Of Integer) '3.1.6.1
    Dim curweek As AllTVinWeek
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim fd As New FlowDocument
        loadnedeli() '3.1.4.0
    End Sub
    Private Sub loadnedeli() '3.1.4.0
        NedeliList.Items.Clear() '3.1.4.0
        nedeli.Clear() '3.1.4.0
        For Each nedelia As String In Directory.GetFiles(My.Application.SavePath) '3.1.4.0
            nedeli.Add(nedelia) '3.1.4.0
        Next nedelia '3.1.4.0
        Dim listnedel As Integer '3.1.6.1
        For i As Integer = 0 To nedeli.Count - 1 '3.1.4.0
            NedeliList.Items.Add("с " & Path.GetFileNameWithoutExtension(nedeli.Item(i)) & " по " _
                                 & DateAdd(DateInterval.Day, 6, DateValue(Path.GetFileNameWithoutExtension(nedeli.Item(i))))) '3.1.4.0
            ' Pre-selects the last stored week whose seven days include today. If none does,
            ' listnedel stays 0 and the first week is selected. Each file name must parse as a
            ' date.
            If DateValue(Path.GetFileNameWithoutExtension(nedeli.Item(i))) <= Now.Date And DateAdd(DateInterval.Day, 6, DateValue(Path.GetFileNameWithoutExtension(nedeli.Item(i)))) >= Now.Date Then listnedel = i '3.1.6.1
        Next '3.1.4.0
        ' Setting SelectedIndex raises SelectionChanged, which loads that week's channels and
        ' builds the first preview.
        If NedeliList.Items.Count > 0 Then NedeliList.SelectedIndex = listnedel '3.1.6.1
    End Sub '3.1.4.0
    '3.1.6.1
    Private Sub NedeliList_SelectionChanged()
        curweek = OtherFunc.OpenChenel(nedeli.Item(NedeliList.SelectedIndex)) '3.1.6.1
        Dim ChenelList As OtherFunc.ChenelListType = Nothing '3.1.6.1
        CurentChenelList.Clear() '3.1.6.1
        For Each chen As AllTVinWeek.OneChenel In curweek.AllChenel '3.1.6.1
            CurentChenelList.Add(chen.Name) '3.1.6.1
        Next chen '3.1.6.1
        ChenelListBox.Items.Clear() '3.1.6.1
        For Each namechenel As String In CurentChenelList '3.1.6.1
            Dim CheckBox As New CheckBox '3.1.6.1
            CheckBox.Content = namechenel '3.1.6.1
            ChenelListBox.Items.Add(CheckBox) '3.1.6.1
        Next namechenel '3.1.6.1
        ' Checks the first channel so the first preview is not empty. A week of announcement
        ' lists alone has no channel to check.
        If ChenelListBox.Items.Count > 0 Then CType(ChenelListBox.Items(0), CheckBox).IsChecked = True '3.1.6.1
        LoadPreviev() '3.1.6.1
    End Sub '3.1.6.1
    Private Sub LoadPreviev() '3.1.6.0
        SetChenelList.IsOpen = False '3.1.6.1
        SetNedeliList.IsOpen = False '3.1.6.1
        curentnedelia = nedeli.Item(NedeliList.SelectedIndex) '3.1.6.0

        '3.1.6.1
        listdney.Clear() '3.1.6.1
        For chen As Integer = 0 To NedeliListBox.Items.Count - 1 '3.1.6.1
            If CType(NedeliListBox.Items(chen), CheckBox).IsChecked Then '3.1.6.1
                ' Stores 1 for Monday through 7 for Sunday. CreateXPS adds dayofweek - 1 days to
                ' PonedelnicDay to get the date.
                listdney.Add(chen + 1) '3.1.6.1
            End If '3.1.6.1
        Next chen '3.1.6.1

        listCanalov.Clear() '3.1.6.1
        For chen As Integer = 0 To ChenelListBox.Items.Count - 1 '3.1.6.1
            If CType(ChenelListBox.Items(chen), CheckBox).IsChecked Then '3.1.6.1
                ' The index is valid in CurentChenelList because the check boxes were added in the
                ' same order as that list.
                listCanalov.Add(CurentChenelList.Item(chen)) '3.1.6.1
            End If '3.1.6.1
        Next chen '3.1.6.1

        Dim rotate As New DoubleAnimation '3.1.6.0
        rotate.To = 360 '3.1.6.0
        rotate.Duration = New Duration(New TimeSpan(0, 0, 2)) '3.1.6.0
        rotate.RepeatBehavior = RepeatBehavior.Forever '3.1.6.0
        Dim rot As New RotateTransform() '3.1.6.0
        ' The animation runs on a new transform that replaces the TransformGroup set in XAML.
        ' FinishCreateXPS swaps it out again to stop the spin.
        rot.BeginAnimation(RotateTransform.AngleProperty, rotate) '3.1.6.0
        CreateXPSProgress.RenderTransform = rot '3.1.6.0
        CreateXPSProgressFon.Visibility = Visibility.Visible '3.1.6.0
        ' Kept disabled while the worker reads the lists, the week and the package, so no new
        ' selection replaces them under it; FinishCreateXPS enables it again.
        IsEnabled = False
        ' Every refresh writes a new package to the same temp path, so the previous package is
        ' taken from the viewer and closed, and its file removed, first.
        PreviuDocument.Document = Nothing
        If xpsdoc IsNot Nothing Then xpsdoc.Close()
        If File.Exists(tempprint) Then File.Delete(tempprint) '3.1.6.0
        xpsdoc = New XpsDocument(tempprint, FileAccess.ReadWrite) '3.1.6.0
        ' CreateXPS builds WPF content, so it runs on a thread of its own in the STA. The callback
        ' fires when it ends; a failure is shown first, and the spinner is always hidden.
        Dim thrd As New System.Threading.Thread(Sub()
                                                    Try
                                                        CreateXPS()
                                                    Catch ex As Exception
                                                        MsgBox(ex.Message, MsgBoxStyle.Critical)
                                                    End Try
                                                    CallBakCreateXPS()
                                                End Sub)
        thrd.SetApartmentState(System.Threading.ApartmentState.STA)
        thrd.IsBackground = True
        thrd.Start()
    End Sub '3.1.6.0
    Private Delegate Sub ThreadD() '3.1.6.0

    ''' <summary>
    ''' The FlowDocument and all its elements are created on this worker thread, so they must be
    ''' built and paginated here.
    ''' </summary>
    Private Sub CreateXPS() '3.1.6.0
        Dim xpsdocwr As XpsDocumentWriter = XpsDocument.CreateXpsDocumentWriter(xpsdoc) '3.1.6.0
        Dim flowdoc As New FlowDocument '3.1.6.1
        flowdoc.FontSize = 12 '3.1.6.0
        flowdoc.FontFamily = New FontFamily("Arial") '3.1.6.1
        flowdoc.PageHeight = 1122.24 '3.1.6.1
        flowdoc.PageWidth = 792.96 '3.1.6.1
        ' WPF units are 1/96 inch, so 37.795 = 96 / 2.54, which is one centimetre of padding on
        ' every side.
        flowdoc.PagePadding = New Thickness(37.79527559055118) '3.1.6.1
        ' Example: (792.96 - 117) / 4 = 168.99 units per column. The text width is 792.96 - 2 ×
        ' 37.8 = 717.4, so four fixed columns fit.
        flowdoc.ColumnWidth = (flowdoc.PageWidth - 117) / 4 '3.1.6.1
        flowdoc.IsColumnWidthFlexible = False '3.1.6.1
        Dim foundmassiv As New List(Of AllTVinWeek.FindProgrammListType) '3.1.6.0
        For Each dayofweek As Integer In listdney '3.1.6.1
            Dim paragraphday As New Paragraph '3.1.6.0
            paragraphday.Background = New SolidColorBrush(Color.FromRgb(0, 0, 0)) '3.1.6.0
            paragraphday.Foreground = New SolidColorBrush(Color.FromRgb(255, 255, 255)) '3.1.6.0
            Dim daytext As New Bold '3.1.6.0
            paragraphday.TextAlignment = TextAlignment.Center '3.1.6.0
            paragraphday.Margin = New Thickness(4) '3.1.6.0
            paragraphday.Padding = New Thickness(2) '3.1.6.0
            daytext.Inlines.Add(WeekdayName(dayofweek).ToUpper) '3.1.6.1
            daytext.Inlines.Add(New LineBreak) '3.1.6.0
            daytext.Inlines.Add((curweek.PonedelnicDay.AddDays(dayofweek - 1).ToLongDateString)) '3.1.6.1
            paragraphday.Inlines.Add(daytext) '3.1.6.0
            flowdoc.Blocks.Add(paragraphday) '3.1.6.0
            For Each chenel As String In listCanalov '3.1.6.1
                Dim sdvig As Integer '3.1.6.1
                ' A per-channel shift overrides the global shift, which defaults to "0". The
                ' string setting is converted implicitly to Integer.
                If GetSetting("TV agent", "Sdvig", chenel, "not") = "not" Then '3.1.6.1
                    sdvig = GetSetting("TV agent", "Setting", "Sdvig", "0") '3.1.6.1
                Else '3.1.6.1
                    sdvig = GetSetting("TV agent", "Sdvig", chenel) '3.1.6.1
                End If '3.1.6.1
                foundmassiv = curweek.FindByDate(curweek.PonedelnicDay.AddDays(dayofweek - 1), chenel, sdvig, False) '3.1.6.1
                Dim pCan As New Paragraph '3.1.6.0
                Dim fontstyle As New Bold '3.1.6.0
                fontstyle.Inlines.Add(chenel) '3.1.6.1
                pCan.Inlines.Add(fontstyle) '3.1.6.0
                pCan.FontSize = 14 '3.1.6.0
                pCan.TextAlignment = TextAlignment.Center '3.1.6.0
                pCan.Margin = New Thickness(7) '3.1.6.0
                flowdoc.Blocks.Add(pCan) '3.1.6.0
                For Each itemprogr As AllTVinWeek.FindProgrammListType In foundmassiv '3.1.6.1
                    Dim para As New Paragraph '3.1.6.0
                    Dim newbold As New Bold '3.1.6.0
                    newbold.Inlines.Add(itemprogr.Data.ToShortTimeString) '3.1.6.0
                    para.Inlines.Add(newbold) '3.1.6.0
                    para.Inlines.Add(" " & itemprogr.Text) '3.1.6.0
                    para.TextAlignment = TextAlignment.Left '3.1.6.0
                    para.Margin = New Thickness(2) '3.1.6.0
                    flowdoc.Blocks.Add(para) '3.1.6.0
                Next itemprogr '3.1.6.0
            Next chenel ' 3.1.6.1
        Next dayofweek '3.1.6.1
        xpsdocwr.Write(DirectCast(flowdoc, IDocumentPaginatorSource).DocumentPaginator) '3.1.6.0
        ' The viewer belongs to the UI thread, so the finished sequence is handed to the
        ' dispatcher.
        Me.Dispatcher.BeginInvoke(New ThreadD(AddressOf setdoc), Windows.Threading.DispatcherPriority.Normal) '3.1.6.0
    End Sub '3.1.6.0
    ''' <summary>
    ''' The viewer reads the pages from the package as it shows them, so the package stays open
    ''' until the next refresh or until the window closes.
    ''' </summary>
    Private Sub SetDoc() '3.1.6.0
        PreviuDocument.Document = xpsdoc.GetFixedDocumentSequence() '3.1.6.0
    End Sub '3.1.6.0
    Private Sub Window_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        If xpsdoc IsNot Nothing Then xpsdoc.Close() '3.1.6.1
    End Sub
    Private Sub CallBakCreateXPS() '3.1.6.0
        Me.Dispatcher.BeginInvoke(New ThreadD(AddressOf finishcreatexps), Windows.Threading.DispatcherPriority.Normal) '3.1.6.0
    End Sub '3.1.6.0
    Private Sub FinishCreateXPS() '3.1.6.0
        CreateXPSProgressFon.Visibility = Visibility.Hidden '3.1.6.0
        IsEnabled = True
        ' A fresh RotateTransform has no animation and an angle of 0, so the hidden spinner stops.
        CreateXPSProgress.RenderTransform = New RotateTransform() '3.1.6.0
    End Sub '3.1.6.0
    Private Sub ChenelListSort_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) '3.1.6.1
        SetChenelList.IsOpen = True '3.1.6.1
    End Sub '3.1.6.1
    Private Sub NedeliListSort_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) '3.1.6.1
        SetNedeliList.IsOpen = True '3.1.6.1
    End Sub '3.1.6.1
    Private Sub SelectAllChenel_Click(sender As Object, e As RoutedEventArgs) '3.1.6.1
        For i As Integer = 0 To ChenelListBox.Items.Count - 1 '3.1.6.1
            CType(ChenelListBox.Items(i), CheckBox).IsChecked = True '3.1.6.1
        Next '3.1.6.1
    End Sub '3.1.6.1
    Private Sub UnselectAllChenel_Click(sender As Object, e As RoutedEventArgs) '3.1.6.1
        For i As Integer = 0 To ChenelListBox.Items.Count - 1 '3.1.6.1
            CType(ChenelListBox.Items(i), CheckBox).IsChecked = False '3.1.6.1
        Next '3.1.6.1
    End Sub  '3.1.6.1
End Class
