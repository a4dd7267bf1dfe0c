' Stand-in for the two servers that OtherFunc reads: the schedule server
' (http://schedule-viewer.example: /tva/lt/datas.dat, /tva/lt/<ddmmyyyy>/files.dat and the channel
' files) and the update server (http://updates.example/update/update.xml). It serves them from a
' data folder: one folder a week named ddmmyyyy holding the channel files (UTF-8), and update.xml.
' Usage: ScheduleServer <port> <data folder>
Imports System.IO
Imports System.Net
Imports System.Text

Module Program
    Sub Main(args As String())
        If args.Length < 2 Then
            Console.WriteLine("Usage: ScheduleServer <port> <data folder>")
            Return
        End If
        Dim data As String = Path.GetFullPath(args(1))
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Serving " & data & " on port " & args(0))
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim body As Byte() = Answer(data, Uri.UnescapeDataString(context.Request.Url.AbsolutePath))
            If body Is Nothing Then
                context.Response.StatusCode = 404
            Else
                context.Response.ContentLength64 = body.Length
                context.Response.OutputStream.Write(body, 0, body.Length)
            End If
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' The bytes for a request path, or Nothing for a path that is not served.
    ''' </summary>
    Function Answer(data As String, urlPath As String) As Byte()
        If urlPath = "/update/update.xml" Then Return File.ReadAllBytes(Path.Combine(data, "update.xml"))
        If Not urlPath.StartsWith("/tva/lt/") Then Return Nothing
        Dim parts As String() = urlPath.Substring("/tva/lt/".Length).Split("/"c)
        If parts.Length = 1 And parts(0) = "datas.dat" Then
            ' Week folders ddmmyyyy as dd.mm.yyyy, in date order, one a line.
            Dim weeks = From d In Directory.GetDirectories(data) Let w = Path.GetFileName(d)
                        Order By w.Substring(4) & w.Substring(2, 2) & w.Substring(0, 2)
                        Select w.Substring(0, 2) & "." & w.Substring(2, 2) & "." & w.Substring(4)
            Return Encoding.Default.GetBytes(String.Join(vbCrLf, weeks))
        End If
        If parts.Length <> 2 OrElse Not Directory.Exists(Path.Combine(data, parts(0))) Then Return Nothing
        Dim week As String = Path.Combine(data, parts(0))
        If parts(1) = "files.dat" Then
            ' "channel name:file name" pairs, the channel name being the file name without extension.
            Dim files = From f In Directory.GetFiles(week) Order By f
                        Select Path.GetFileNameWithoutExtension(f) & ":" & Path.GetFileName(f)
            Return Encoding.Default.GetBytes(String.Join(":", files))
        End If
        Dim chenel As String = Path.Combine(week, parts(1))
        If Not File.Exists(chenel) Then Return Nothing
        Return Encoding.Default.GetBytes(File.ReadAllText(chenel, Encoding.UTF8))
    End Function
End Module
