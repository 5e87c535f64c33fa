Public Class clsError

    ''' <summary>
    ''' Shows the error window as a dialog on the UI thread, also when called from a worker thread.
    ''' </summary>
    Public Shared Sub ShowError(ex As Exception)
        Application.Current.Dispatcher.Invoke(Sub() Call New winError(ex).ShowDialog())
    End Sub

End Class
