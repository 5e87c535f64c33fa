Imports System
Imports System.IO
Imports System.Windows
Imports System.Diagnostics
Imports System.Reflection
Imports System.Net.NetworkInformation

Partial Public Class winAbout

    ''' <summary>
    ''' Closing the window is this button's only action.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub hlink_RequestNavigate(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs) Handles hlink.RequestNavigate

        Try

            ' Starting the URL opens it in the default browser; Handled keeps the hyperlink from
            ' navigating as well.
            Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri) With {.UseShellExecute = True})

            e.Handled = True

        Catch ex As Exception
            ' Failures from starting the browser go to clsError.ShowError instead of propagating
            ' out of the event handler.
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Try

            ' The date shown is the executable's last write time.
            Dim modDate As DateTime = New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).LastWriteTime

            txtProgram.Text = My.Application.Info.ProductName
            Dim v As Version = My.Application.Info.Version
            txtVersion.Text = String.Format("Version {0}.{1}.{2} {3}", v.Major, v.Minor, v.Build, modDate.ToShortDateString)
            v = Nothing
            txtCopyright.Text = My.Application.Info.Copyright

            'Let's check for a new version
            Dim Newer As String = clsUpdate.CheckUpdate

            ' An empty string from clsUpdate.CheckUpdate means no newer version; any other value
            ' is shown as the newer version number, and only one of the two borders is made
            ' visible.
            If Newer = String.Empty Then
                brdCurrent.Visibility = Visibility.Visible
            Else
                brdNewVersion.Visibility = Visibility.Visible
                txtNewVer.Text = String.Format("Version {0} is available.", Newer)
            End If

        Catch ex As Exception
            ' An exception here skips the remaining steps, so neither border is made visible by
            ' this handler.
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
