' Shows an exception's details next to the program name, version, time and OS, and offers to send
' them by email. The constructor stores the exception, and the Loaded handler fills the fields
' from it. The email button builds a mailto link from those fields, so it needs Loaded to have run
' first.
Imports System.Windows

Public Class winError
    Private m_Ex As Exception

    Public Sub New(ex As Exception)
        InitializeComponent()
        m_Ex = ex
    End Sub

    Private Sub btnOK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub winError_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        With My.Application.Info
            txtProgram.Text = .ProductName
            txtVersion.Text = $"{ .Version.Major}.{ .Version.Minor}.{ .Version.Build}"
        End With

        txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
        txtOS.Text = My.Computer.Info.OSFullName
        txtError.Text = FilterErrorText(m_Ex.ToString)
    End Sub

    Private Function FilterErrorText(ErrorText As String) As String
        ' Splitting on CR alone leaves each following line with its LF at the start, so the pieces
        ' joined below keep their line breaks. The first line holds the exception type and
        ' message. The other lines are kept only if they name a .vb source location.
        Dim Lines = ErrorText.Split(vbCr)
        Dim ret = New Text.StringBuilder
        ret.Append(Lines(0))
        For Each Line In Lines
            If Line.Contains(".vb:") Then
                ret.Append(Line)
            End If
        Next
        Return ret.ToString
    End Function

    Private Sub btnEmail_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnEmail.Click
        Try
            Dim Receiver = "developer@mail.example"
            Dim Subject = $"Error in {txtProgram.Text}"
            ' Line breaks are written as %0D%0A so that they survive inside the mailto body.
            Dim Body = $"{txtProgram.Text} ver. {txtVersion.Text}%0D%0ATime: {txtTime.Text}%0D%0AOS: {txtOS.Text}%0D%0A%0D%0A{txtError.Text.Replace(vbLf, "%0D%0A")}"
            Dim URL = $"mailto:{Receiver}?subject={Subject}&body={Body}"
            ' UseShellExecute hands the mailto link to the system's default mail handler.
            System.Diagnostics.Process.Start(New ProcessStartInfo(URL) With {.UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show("Unable to create email")
        Finally
            ' The window closes whether or not the mail client opened.
            Me.Close()
        End Try
    End Sub

End Class
