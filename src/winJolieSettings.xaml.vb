' Edits the HTTPJolie connection settings: the enable flag, the address, the port and whether to
' use the local IP. Loaded copies the stored settings into the controls. The check box handlers
' enable the address fields or fill in the local address, and OK validates the input before
' writing it back and closing with DialogResult True. Turning HTTPJolie on first calls
' clsJolie.Ping, and it stays on only when that returns a version other than 0.0.
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows
Imports System.Windows.Media

Public Class winJolieSettings

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            Dim ErrorList As New List(Of String)
            Dim ParsedAddress As IPAddress = Nothing

            If Not System.Net.IPAddress.TryParse(txtIpAddress.Text, ParsedAddress) Then
                ErrorList.Add("Invalid IP Address")
            End If

            If Not IsNumeric(txtPortNum.Text) Then
                ErrorList.Add("Port number must be numeric")
            End If

            If ErrorList.Count = 0 Then
                clsSettings.IpAddress = txtIpAddress.Text
                ' IsNumeric accepts decimals, and CInt rounds them, so 80.6 becomes 81. A value
                ' outside the Integer range throws here and goes to the Catch.
                clsSettings.PortNum = CInt(txtPortNum.Text)
                clsSettings.UseHttpJolie = chkUseJolie.IsChecked
                clsSettings.UseLocalIP = chkUseLocalIP.IsChecked
                Me.DialogResult = True
            Else
                MessageBox.Show($"Error: {String.Join(", ", ErrorList.ToArray)}")
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Checked(sender As Object, e As RoutedEventArgs) Handles chkUseJolie.Checked
        Try
            If clsJolie.Ping <> New Version(0, 0) Then
                tbIpAddress.Foreground = Brushes.Black
                tbPortNum.Foreground = Brushes.Black
                txtIpAddress.IsEnabled = True
                txtPortNum.IsEnabled = True
                chkUseLocalIP.IsEnabled = True
            Else
                MessageBox.Show("HTTPJolie cannot be enabled")
                ' Clearing the box raises Unchecked, which greys out and disables the address
                ' fields again.
                chkUseJolie.IsChecked = False
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseJolie_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkUseJolie.Unchecked
        Try
            tbIpAddress.Foreground = Brushes.Gray
            tbPortNum.Foreground = Brushes.Gray
            txtIpAddress.IsEnabled = False
            txtPortNum.IsEnabled = False
            chkUseLocalIP.IsEnabled = False

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winJolieSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Setting these boxes can raise their Checked handlers, so turning HTTPJolie on here
            ' pings it.
            chkUseJolie.IsChecked = clsSettings.UseHttpJolie
            chkUseLocalIP.IsChecked = clsSettings.UseLocalIP
            ' This overwrites any local address that the Checked handler may have written, so the
            ' next lines apply it again when local IP is on.
            txtIpAddress.Text = clsSettings.IpAddress
            txtPortNum.Text = clsSettings.PortNum
            If chkUseLocalIP.IsChecked Then
                txtIpAddress.Text = GetIpAddress()
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub chkUseLocalIP_Checked(sender As Object, e As RoutedEventArgs) Handles chkUseLocalIP.Checked
        txtIpAddress.Text = GetIpAddress()
    End Sub

    ''' <summary>
    ''' Returns the last IPv4 address found for this host, or an empty string if it has none or the
    ''' lookup fails.
    ''' </summary>
    Private Shared Function GetIpAddress() As String
        Dim ret As String = String.Empty
        Try
            For Each HostAddress In Dns.GetHostAddresses(Dns.GetHostName())
                If HostAddress.AddressFamily = AddressFamily.InterNetwork Then
                    ret = HostAddress.ToString
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

End Class
