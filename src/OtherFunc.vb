Imports System.Xml.Serialization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

''' <summary>
''' Holds only Shared members and no fields, so nothing is kept between calls and each network
''' method reads the server address again.
''' </summary>
Public Class OtherFunc
  ''' <summary>
  ''' сохраняет список каналов в файл
  ''' </summary>
  ''' <param name="Path">путь в расположению файла</param>
  ''' <param name="saveClass">список для сохранения</param>
  Public Shared Sub SaveChenel(Path As String, ByVal saveClass As AllTVinWeek)

    ' Writes the whole AllTVinWeek object graph as XML through XmlSerializer; OpenChenel reads the
    ' same format back, so the two must keep using the same type.
    Dim XmlSer As New XmlSerializer(GetType(AllTVinWeek))
    ' StreamWriter(Path) replaces any existing file at that path rather than appending.
    Dim myStreamWriter As IO.StreamWriter = New IO.StreamWriter(Path)
    XmlSer.Serialize(myStreamWriter, saveClass)
    myStreamWriter.Close()


  End Sub
  ''' <summary>
  ''' открывает список каналов из файла
  ''' </summary>
  ''' <param name="Path">путь в расположению файла</param>
  Public Shared Function OpenChenel(Path As String) As AllTVinWeek
    Dim XmlSer As New XmlSerializer(GetType(AllTVinWeek))
    Dim ob As AllTVinWeek
    ' The Using block closes the file even when deserialization throws, and the exception still
    ' reaches the caller.
    Using myStreamReader As IO.StreamReader = New IO.StreamReader(Path)
      ob = CType(XmlSer.Deserialize(myStreamReader), AllTVinWeek)
    End Using
    Return ob
  End Function

  Public Shared Function GetNedeli() As List(Of String)
    ' The list of weeks is read from the datas.dat file under /tva/lt/ on the configured server.
    Dim server As String = My.MyWpfExtension.Application.Server
    Dim ssb As New List(Of String)

    Dim httpRequest As HttpWebRequest = WebRequest.Create(server + "/tva/lt/datas.dat")

    httpRequest.Method = "GET"
    httpRequest.Accept = "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8"
    httpRequest.Headers.Add("Accept-Charset", "windows-1251,utf-8;q=0.7,*;q=0.7")
    httpRequest.Headers.Add("Accept-Language", "ru,en-us;q=0.7,en;q=0.3")
    httpRequest.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 6.0; ru; rv:1.9.1.6)"
    ' Turns off the 100-continue handshake so the request goes out without waiting for an interim
    ' server reply.
    httpRequest.ServicePoint.Expect100Continue = False
    httpRequest.ContentType = "application/x-www-form-urlencoded"
    httpRequest.KeepAlive = True
    httpRequest.Headers.Add("Keep-Alive", "300")

    Dim httpResponse As HttpWebResponse = httpRequest.GetResponse()
    ' Encoding.Default decodes the body with the system ANSI code page, not UTF-8.
    Dim sR As New StreamReader(httpResponse.GetResponseStream, System.Text.Encoding.Default)
    Dim str As String = sR.ReadToEnd()
    httpResponse.Close()
    ' Splitting on CR and then removing LF handles CRLF line ends; "a\r\nb\r\n" gives "a", "b" and
    ' a final empty entry, so callers may get empty strings.
    Dim linestr() As String = str.Split(New Char() {ControlChars.Cr})

    For Each s As String In linestr
      ssb.Add(s.Replace(ControlChars.Lf, ""))
    Next
    Return ssb
  End Function

  Structure ChenelListType
    Dim ChenelName As String
    Dim FileName As String
  End Structure
  ''' <summary>
  ''' Время которое должно быть в значении нельзя приводить к Date!!!!!!
  ''' </summary>
  Public Shared Function GetChenelList(nedelia As String) As List(Of ChenelListType)
    Dim server As String = My.MyWpfExtension.Application.Server
    Dim ssb As New List(Of ChenelListType)
    ' Dots are stripped from the week string to build its folder name, so "a.b" requests
    ' /tva/lt/ab/files.dat.
    Dim httpRequest As HttpWebRequest = WebRequest.Create(server + "/tva/lt/" + nedelia.Replace(".", "") + "/files.dat")

    httpRequest.Method = "GET"
    httpRequest.Accept = "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8"
    httpRequest.Headers.Add("Accept-Charset", "windows-1251,utf-8;q=0.7,*;q=0.7")
    httpRequest.Headers.Add("Accept-Language", "ru,en-us;q=0.7,en;q=0.3")
    httpRequest.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 6.0; ru; rv:1.9.1.6)"
    httpRequest.ServicePoint.Expect100Continue = False
    httpRequest.ContentType = "application/x-www-form-urlencoded"
    httpRequest.KeepAlive = True
    httpRequest.Headers.Add("Keep-Alive", "300")

    Dim httpResponse As HttpWebResponse = httpRequest.GetResponse()
    Dim sR As New StreamReader(httpResponse.GetResponseStream, System.Text.Encoding.Default)
    Dim str As String = sR.ReadToEnd()
    httpResponse.Close()
    ' The body is one colon-separated run of name/file pairs, not lines; "N1:f1:N2:f2" gives two
    ' entries, and any line breaks stay inside the names.
    Dim linestr() As String = str.Split(New Char() {":"c})
    Dim cl As ChenelListType
    ' Step 2 walks the pairs, so item i is a channel name and item i+1 its file name.
    For i As Integer = 0 To UBound(linestr) Step 2
      cl = New ChenelListType
      cl.ChenelName = linestr(i)
      cl.FileName = linestr(i + 1)
      ssb.Add(cl)
    Next
    Return ssb
  End Function

  Public Shared Function GetChenel(nedelia As String, chenelname As String) As String
    Dim server As String = My.MyWpfExtension.Application.Server
    ' Uses the same folder rule as GetChenelList, and chenelname is appended as the file name
    ' within that week's folder.
    Dim httpRequest As HttpWebRequest = WebRequest.Create(server + "/tva/lt/" + nedelia.Replace(".", "") + "/" + chenelname)

    httpRequest.Method = "GET"
    httpRequest.Accept = "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8"
    httpRequest.Headers.Add("Accept-Charset", "windows-1251,utf-8;q=0.7,*;q=0.7")
    httpRequest.Headers.Add("Accept-Language", "ru,en-us;q=0.7,en;q=0.3")
    httpRequest.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 6.0; ru; rv:1.9.1.6)"
    httpRequest.ServicePoint.Expect100Continue = False
    httpRequest.ContentType = "application/x-www-form-urlencoded"
    httpRequest.KeepAlive = True
    httpRequest.Headers.Add("Keep-Alive", "300")

    Dim httpResponse As HttpWebResponse = httpRequest.GetResponse()
    Dim sR As New StreamReader(httpResponse.GetResponseStream, System.Text.Encoding.Default)
    Dim str As String = sR.ReadToEnd()
    httpResponse.Close()
    ' Returns the raw schedule text; GetProgrammList and GetAnonsList parse it.
    Return str
  End Function

  ''' <summary>
  ''' Splits the text into seven day blocks and turns each time-bearing line into a programme; Data
  ''' is the block's nominal day, while FData is a running date that moves forward whenever the
  ''' clock goes backwards.
  ''' </summary>
  Shared Function GetProgrammList(cheneltext As String, startdata As Date) As List(Of AllTVinWeek.OneProgramm)
    Dim ssb As New List(Of AllTVinWeek.OneProgramm)
    ' pdata and lasttime are declared outside the day loop, so the date rollover carries on from
    ' one day block to the next.
    Dim pdata As Date = startdata
    Dim lasttime As String = ""
    Dim i As Integer = 0
    Do While (i <= 6)
      ' Day indexes are 1 to 7, Monday first, so block i is dated startdata plus i days.
      Dim str As String = GetCurentDayProgramm(cheneltext, i + 1)

      ' Removes "за HH:MM" and "от HH:MM" fragments so that those times are not taken as start
      ' times.
      Dim reg As New System.Text.RegularExpressions.Regex("(?<match>(за\s\d{2}\:\d{2}|от\s\d{2}\:\d{2}))", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
      Dim resultset As MatchCollection = reg.Matches(str)
      For Each ms As Object In resultset
        Dim replacestr As String = ms.Groups("match").Value
        If replacestr <> "" Then
          str = str.Replace(replacestr, "")
        End If
      Next

      ' Removes end times written after a hyphen or en dash, such as "– 08:00 ", leaving only
      ' start times at the head of each line.
      reg = New System.Text.RegularExpressions.Regex("(?<match>(-\s\d{2}\:\d{2}\s|–\s\d{2}\:\d{2}\s))", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
      resultset = reg.Matches(str)
      For Each ms As Object In resultset
        Dim replacestr As String = ms.Groups("match").Value
        If replacestr <> "" Then
          str = str.Replace(replacestr, "")
        End If
      Next
      Dim sb As New List(Of AllTVinWeek.OneProgramm)
      For Each ln As String In str.Split(New Char() {ControlChars.Cr})
        If ln <> "" Then
          ' The greedy pattern takes everything from the first time to the last time on a line, so
          ' "07:00, 19:30 News" gives Time "07:00, 19:30".
          Dim regs As New System.Text.RegularExpressions.Regex("(?<match>(\d{2}\:\d{2}.*\d{2}\:\d{2}|\d{2}\:\d{2}))", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

          Dim result As Match = regs.Match(ln)
          Dim r1 As String = result.Groups("match").Value
          If Not r1 = "" Then
            ' Captures the rest of the line after the time span as the title, keeping its leading
            ' space.
            Dim regs1 As New System.Text.RegularExpressions.Regex("(\d{2}\:\d{2}.*\d{2}\:\d{2}|\d{2}\:\d{2})(?<match>.*)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim result1 As Match = regs1.Match(ln)
            Dim ps As New AllTVinWeek.OneProgramm
            ps.Time = r1
            ps.Text = result1.Groups("match").Value
            sb.Add(ps)
          End If
        End If
      Next

      ' When the last entry repeats the first entry's time, it is dropped.
      If sb.Count > 0 AndAlso sb(0).Time = sb(sb.Count - 1).Time Then
        sb.RemoveAt(sb.Count - 1)
      End If

      Dim son As New List(Of AllTVinWeek.OneProgramm)

      For i1 As Integer = 0 To sb.Count - 1
        Dim p As New AllTVinWeek.OneProgramm
        ' A comma-listed time is split into separate entries with the same title; "07:00, 19:30"
        ' becomes 07:00 and 19:30.
        If sb(i1).Time.IndexOf(",") > -1 Then
          For Each s1 As String In sb(i1).Time.Split(New Char() {","c})
            p.Time = s1.Replace(" ", "")
            p.Text = sb(i1).Text
            ' Any piece that still holds a letter is dropped.
            If IsTimeStrig(p.Time) Then
              son.Add(p)
            End If

          Next
        Else
          p.Time = sb(i1).Time
          p.Text = sb(i1).Text
          If IsTimeStrig(p.Time) Then
            son.Add(p)
          End If
        End If
      Next


      ' Guarded because ProgrammListSort reads l(0) and would fail on an empty list.
      If son.Count > 0 Then son = ProgrammListSort(son)

      For i2 As Integer = 0 To son.Count - 1
        Dim pr As New AllTVinWeek.OneProgramm
        If lasttime <> "" Then
          ' A time earlier than the previous one means midnight was crossed: after 23:30, 00:15
          ' moves pdata one day on.
          If TimeValue(son(i2).Time) < TimeValue(lasttime) Then
            pdata = pdata.AddDays(1)
          End If
          lasttime = son(i2).Time
        Else
          lasttime = son(i2).Time
        End If
        pr.FData = pdata
        pr.Data = startdata.AddDays(i)
        pr.Time = son(i2).Time
        pr.Text = son(i2).Text
        ssb.Add(pr)
      Next
      i = i + 1
    Loop

    Return ssb
  End Function

  ''' <summary>
  ''' LF is swapped for "@" so that the day markers can only match at the start of a line; the block
  ''' runs from that day's marker to the next day's marker, and Sunday runs to the end of the text.
  ''' </summary>
  Private Shared Function GetCurentDayProgramm(progtext As String, index As Integer) As String
    Dim regt As String = ""
    ' An index outside 1..7 leaves an empty pattern, which matches nothing useful and returns an
    ' empty string.
    Select Case index
      Case 1 : regt = "(@понедельник|@Понедельник|@ПОНЕДЕЛЬНИК)[^\d]*(?<match>.*)(@вторник|@Вторник|@ВТОРНИК)"
      Case 2 : regt = "(@вторник|@Вторник|@ВТОРНИК)[^\d]*(?<match>.*)(@среда|@Среда|@СРЕДА)"
      Case 3 : regt = "(@среда|@Среда|@СРЕДА)[^\d]*(?<match>.*)(@четверг|@Четверг|@ЧЕТВЕРГ)"
      Case 4 : regt = "(@четверг|@Четверг|@ЧЕТВЕРГ)[^\d]*(?<match>.*)(@пятница|@Пятница|@ПЯТНИЦА)"
      Case 5 : regt = "(@пятница|@Пятница|@ПЯТНИЦА)[^\d]*(?<match>.*)(@суббота|@Суббота|@СУББОТА)"
      Case 6 : regt = "(@суббота|@Суббота|@СУББОТА)[^\d]*(?<match>.*)(@воскресенье|@Воскресенье|@ВОСКРЕСЕНЬЕ)"
      Case 7 : regt = "(@воскресенье|@Воскресенье|@ВОСКРЕСЕНЬЕ)[^\d]*(?<match>.*)"
    End Select
    Dim reg As New System.Text.RegularExpressions.Regex(regt, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Dim result As Match = reg.Match(progtext.Replace(ControlChars.Lf, "@"))
    ' The greedy capture reaches the last occurrence of the next day's marker, and "@" is turned
    ' back into LF in the result.
    Dim rets As String = result.Groups("match").Value.Replace("@", ControlChars.Lf)
    Return rets
  End Function

  ''' <summary>
  ''' Orders entries by time text and then rotates the list to start at the first entry's original
  ''' time; for input 06:00, 09:00, 01:00 it sorts to 01:00, 06:00, 09:00 and rotates to 06:00,
  ''' 09:00, 01:00.
  ''' </summary>
  Private Shared Function ProgrammListSort(l As List(Of AllTVinWeek.OneProgramm)) As List(Of AllTVinWeek.OneProgramm)
    Dim ssb As New List(Of AllTVinWeek.OneProgramm)
    Dim lenn As Integer
    Dim lestime As String = l(0).Time
    Dim sl As New List(Of String)
    For i As Integer = 0 To l.Count - 1
      If Not sl.Contains(l(i).Time) Then sl.Add(l(i).Time)
    Next
    ' Zero-padded "HH:MM" strings sort in clock order.
    sl.Sort()
    Dim p As New AllTVinWeek.OneProgramm
    Dim p1 As New List(Of AllTVinWeek.OneProgramm)
    For i As Integer = 0 To sl.Count - 1
      For i1 As Integer = 0 To l.Count - 1
        If sl(i) = l(i1).Time Then
          p.Time = l(i1).Time
          p.Text = l(i1).Text
          p1.Add(p)
        End If
      Next
    Next

    lenn = 0
    For i As Integer = 0 To p1.Count - 1
      ' lenn ends as the last position holding that time, so with duplicates the rotation starts
      ' at the last copy.
      If p1(i).Time = lestime Then
        lenn = i
      End If
    Next

    For i As Integer = lenn To p1.Count - 1
      ssb.Add(p1(i))
    Next

    For i As Integer = 0 To lenn - 1
      ssb.Add(p1(i))
    Next

    Return ssb
  End Function

  ''' <summary>
  ''' Returns True for any string without letters, including an empty one; digits, colons and dashes
  ''' all pass.
  ''' </summary>
  Private Shared Function IsTimeStrig(str As String) As Boolean
    Dim rest As Boolean = True
    For i As Integer = 0 To str.Length - 1
      If Char.IsLetter(str(i)) = True Then
        rest = False
      End If
    Next
    Return rest
  End Function

  ''' <summary>
  ''' Builds announcements: each line with a time opens a new item, and lines without a time are
  ''' appended to the open item until the next time line.
  ''' </summary>
  Shared Function GetAnonsList(cheneltext As String, startdata As Date) As List(Of AllTVinWeek.OneAnons)
    Dim ssb As New List(Of AllTVinWeek.OneAnons)
    Dim pdata As Date = startdata
    Dim lasttime As String = ""

    Dim i As Integer = 0
    Do While (i <= 6)
      Dim str As String = GetCurentDayProgramm(cheneltext, i + 1)

      Dim reg As New System.Text.RegularExpressions.Regex("(?<match>(за\s\d{2}\:\d{2}|от\s\d{2}\:\d{2}))", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
      Dim resultset As MatchCollection = reg.Matches(str)
      For Each ms As Object In resultset
        Dim replacestr As String = ms.Groups("match").Value
        If replacestr <> "" Then
          str = str.Replace(replacestr, "")
        End If
      Next

      reg = New System.Text.RegularExpressions.Regex("(?<match>(-\s\d{2}\:\d{2}\s|–\s\d{2}\:\d{2}\s))", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
      resultset = reg.Matches(str)
      For Each ms As Object In resultset
        Dim replacestr As String = ms.Groups("match").Value
        If replacestr <> "" Then
          str = str.Replace(replacestr, "")
        End If
      Next


      Dim sl As String() = str.Split(New Char() {ControlChars.Cr})
      Dim oldtext As String = ""

      Dim oldvalues As New List(Of String)
      Dim vv As New AllTVinWeek.OneAnons
      For Each ln As String In sl
        If ln <> "" Then
          Dim regs As New System.Text.RegularExpressions.Regex("(?<match>(\d{2}\:\d{2}.*\d{2}\:\d{2}|\d{2}\:\d{2}))", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
          Dim result As Match = regs.Match(ln)
          Dim r1 As String = result.Groups("match").Value
          If r1 <> "" Then
            ' The first time in a block only opens an item; nothing is emitted yet.
            If oldvalues.Count = 0 Then
              oldvalues.Add(r1)
              oldtext = ""
            Else
              ' The finished item takes the previous time, and its text has that time and the
              ' following space removed; "10:00 Film" plus "About" gives CR "Film" CR "About".
              vv.Time = oldvalues(oldvalues.Count - 1)
              vv.Data = startdata.AddDays(i)
              vv.Text = oldtext.Replace(oldvalues(oldvalues.Count - 1) + " ", "")
              ssb.Add(vv)

              oldtext = ""
              oldvalues.Add(r1)
            End If
          End If
          ' Each line is prefixed with CR, so item text starts with CR and keeps its line breaks.
          oldtext = oldtext + ControlChars.Cr + ln
        End If
      Next
      ' Emits the last item of the day, which no later time line closes.
      If oldvalues.Count <> 0 Then
        vv.Time = oldvalues(oldvalues.Count - 1)
        vv.Data = startdata.AddDays(i)
        vv.Text = oldtext.Replace(oldvalues(oldvalues.Count - 1) + " ", "")
        ssb.Add(vv)
      End If
      i = i + 1
    Loop
    Return ssb
  End Function

  Structure UpdateType
    Dim isupdate As Boolean
    Dim path As String
  End Structure
  ''' <summary>
  ''' On any failure, including network errors or missing XML nodes, it returns isupdate False with
  ''' path unset.
  ''' </summary>
  Public Shared Function GetUpdate() As UpdateType
    Dim ut As New UpdateType
    ut.isupdate = False
    Try
      Dim xmldoc As New XmlDocument
      ' With no resolver, the document loads without fetching external DTDs or entities.
      xmldoc.XmlResolver = Nothing

      Dim httpRequest As HttpWebRequest = WebRequest.Create("http://updates.example/update/update.xml")
      httpRequest.Method = "GET"
      httpRequest.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 5.1; ru; rv:1.9.0.1) Gecko/2008070208 MRA 5.3 (build 02552) Firefox/3.0.1"
      httpRequest.Accept = "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8"
      httpRequest.Headers.Add("Accept-Charset", "windows-1251,utf-8;q=0.7,*;q=0.7")
      httpRequest.Headers.Add("Accept-Language", "ru,en-us;q=0.7,en;q=0.3")

      Dim httpResponse As HttpWebResponse = httpRequest.GetResponse()

      xmldoc.Load(httpResponse.GetResponseStream)
      httpResponse.Close()

      ' Version comparison is numeric per part, so "1.10" is newer than "1.9"; the XML must have a
      ' TVagent root with ver and link children.
      ut.isupdate = New Version(xmldoc.Item("TVagent").Item("ver").InnerText) > New Version(System.Windows.Forms.Application.ProductVersion)
      ut.path = xmldoc.Item("TVagent").Item("link").InnerText
    Catch ex As Exception
    End Try
    Return ut
  End Function
  Structure StartStopIndexType
    Dim StartIndex As Integer
    Dim StopIndex As Integer
    ''' <summary>
    ''' StopIndex is exclusive, so the range length is StopIndex minus StartIndex.
    ''' </summary>
    Sub New(starti As Integer, stopi As Integer)
      StartIndex = starti
      StopIndex = stopi
    End Sub
  End Structure
  ''' <summary>
  ''' The findregex must define a group named "match"; only that group is highlighted.
  ''' </summary>
  Public Shared Function GetFindSelection(ic As System.Windows.Documents.InlineCollection, findregex As System.Text.RegularExpressions.Regex, bac As System.Windows.Media.SolidColorBrush) As System.Windows.Documents.InlineCollection
    Dim ssb As System.Windows.Documents.InlineCollection = ic
    Dim s As String = ""
    ' ssb and ic are the same collection, so the text is gathered before Clear.
    For Each st As System.Windows.Documents.Run In ic
      s = s + st.Text
    Next

    ssb.Clear()
    Dim rms As System.Text.RegularExpressions.MatchCollection = findregex.Matches(s)
    Dim sisi As New List(Of StartStopIndexType)
    For Each em As Object In rms
      ' Each match marks its own place once, so the ranges come in order and never repeat.
      If em.Groups("match").Length > 0 Then sisi.Add(New StartStopIndexType(em.Groups("match").Index, em.Groups("match").Index + em.Groups("match").Length))
    Next

    Dim startwrite As Integer = 0
    For i As Integer = 0 To sisi.Count - 1
      Dim StartIndex As Integer = sisi(i).StartIndex
      Dim StopIndex As Integer = sisi(i).StopIndex
      ' The text before each range goes in as a plain run, and the range itself goes in as a run
      ' with background bac.
      ssb.Add(s.Substring(startwrite, StartIndex - startwrite))
      Dim r As New System.Windows.Documents.Run
      r.Background = bac
      r.Text = s.Substring(StartIndex, StopIndex - StartIndex)
      ssb.Add(r)
      startwrite = StopIndex
    Next
    ' The tail after the last range is always added, even when it is empty.
    ssb.Add(s.Substring(startwrite, s.Length - startwrite))
    Return ssb
  End Function
  Public Shared Function GetFindSelection(ic As System.Windows.Documents.InlineCollection, findtxt As String, bac As System.Windows.Media.SolidColorBrush) As System.Windows.Documents.InlineCollection
    Dim ssb As System.Windows.Documents.InlineCollection = ic
    Dim s As String = ""
    For Each st As System.Windows.Documents.Run In ic
      s = s + st.Text
    Next

    ssb.Clear()
    ' Both strings are lowered so that the search ignores case, and the runs are still cut from
    ' the original s so they keep their casing.
    Dim sisi As List(Of StartStopIndexType) = GetStartStopIndexCollection(s.ToLower, findtxt.ToLower)
    Dim startwrite As Integer = 0
    For i As Integer = 0 To sisi.Count - 1
      Dim StartIndex As Integer = sisi(i).StartIndex
      Dim StopIndex As Integer = sisi(i).StopIndex
      ssb.Add(s.Substring(startwrite, StartIndex - startwrite))
      Dim r As New System.Windows.Documents.Run
      r.Background = bac
      r.Text = s.Substring(StartIndex, StopIndex - StartIndex)
      ssb.Add(r)
      startwrite = StopIndex
    Next
    ssb.Add(s.Substring(startwrite, s.Length - startwrite))
    Return ssb
  End Function
  ''' <summary>
  ''' A sliding window one find length wide; a hit resets it, so hits never overlap: "aaaa" with
  ''' "aa" gives (0,2) and (2,4).
  ''' </summary>
  Public Shared Function GetStartStopIndexCollection(ByVal str As String, findtext As String) As List(Of StartStopIndexType)
    Dim result As New List(Of StartStopIndexType)
    Dim reading As String = ""
    ' With an empty findtext the window never matches its length, so the result is empty.
    For i As Integer = 0 To str.Length - 1
      reading = reading + str(i)
      If reading.Length = findtext.Length Then
        If reading = findtext Then
          result.Add(New StartStopIndexType(i + 1 - findtext.Length, i + 1))
          reading = ""
        Else
          ' On a miss the window drops its first character and slides one position to the right.
          reading = reading.Remove(0, 1)
        End If
      End If
    Next
    Return result
  End Function


End Class
