Imports System.IO

Class Application

    ''' <summary>
    ''' Settings and the handled-names list live in the user's application-data folder.
    ''' </summary>
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        g_ExceptionPath = Path.Combine(
         Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BirthYearView")
        g_ExceptionFile = Path.Combine(g_ExceptionPath, "Exceptions.txt")
    End Sub

End Class
