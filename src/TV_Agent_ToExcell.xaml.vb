''' <summary>
''' Holds application-wide state shared by the windows: bindable app properties, the server base
''' address, the current week, and a "TV Agent" data folder under the user's roaming AppData,
''' created at startup if missing.
''' </summary>
Class Application
    Public CurAppProp As CurentApplicationProperty = New CurentApplicationProperty
    Public Server As String = "http://schedule-viewer.example"

    Public SavePath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TV Agent")
    Public CurWeek As AllTVinWeek = New AllTVinWeek

    Private Sub Application_Startup(ByVal sender As System.Object, ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup
        If Not System.IO.Directory.Exists(SavePath) Then System.IO.Directory.CreateDirectory(SavePath)

    End Sub
End Class
