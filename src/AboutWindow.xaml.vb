' Shows the running product version when the window loads, and opens the product website when the
' hyperlink is clicked, ignoring any failure to start it.
Imports System.Windows
Imports TV_agent.OtherFunc
Partial Public Class AboutWindow

    Private Sub Hyperlink_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Process.Start("www.schedule-viewer.example")
        Catch ex As Exception
        End Try

    End Sub

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        CurVersion.Text = Windows.Forms.Application.ProductVersion
    End Sub
End Class
