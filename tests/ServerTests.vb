Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports BirthYear
Imports Xunit

''' <summary>
''' HTTPJolie through a loopback listener, and the birth-year list through BIRTHYEARVIEW_SERVER.
''' </summary>
Public Class ServerTests

    <Fact>
    Public Sub Jolie_PingsAndSelectsAProfile()
        ' Binding to port 0 lets the system pick a free port, which is released at once so
        ' HttpListener can take it.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim listener As New HttpListener
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Dim pingAnswer = "2.5.1"
        Dim selected As String = Nothing
        ' Answers every request with the current pingAnswer and records the id of any
        ' selectprofile request.
        Task.Run(Sub()
                     Do While listener.IsListening
                         Dim context = listener.GetContext()
                         If context.Request.Url.AbsolutePath = "/selectprofile" Then
                             ' QueryString decodes what EscapeDataString encoded, so the space and
                             ' the # arrive intact.
                             selected = context.Request.QueryString("id")
                         End If
                         Dim bytes = Text.Encoding.UTF8.GetBytes(pingAnswer)
                         context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                         context.Response.Close()
                     Loop
                 End Sub)
        clsSettings.IpAddress = "127.0.0.1"
        ' clsJolie reads these shared settings on each request, so setting them here sends its
        ' requests to this listener.
        clsSettings.PortNum = port

        Assert.Equal(New Version(2, 5, 1), clsJolie.Ping())
        clsJolie.SelectProfile("A 7#1")
        Assert.Equal("A 7#1", selected)
        pingAnswer = "no version"
        ' Version.TryParse rejects this answer, so Ping returns 0.0.
        Assert.Equal(New Version(0, 0), clsJolie.Ping())
        listener.Stop()
        ' With the listener stopped the request fails, and Ping catches the failure and again
        ' returns 0.0.
        Assert.Equal(New Version(0, 0), clsJolie.Ping())
    End Sub

    <Fact>
    Public Async Function ByData_LoadsPostsByName() As Task
        Dim dir = Directory.CreateTempSubdirectory().FullName
        File.WriteAllLines(Path.Combine(dir, "BirthYears.txt"),
                           {"Ann Lee" & vbTab & "http://forum.example/1",
                            "Bob Ray" & vbTab & "http://forum.example/2",
                            "Ann Lee" & vbTab & "http://forum.example/3"})
        ' A file URI serves as the server base: ByData trims any trailing slash and appends
        ' /BirthYears.txt, which WebClient then opens from disk.
        Environment.SetEnvironmentVariable("BIRTHYEARVIEW_SERVER", New Uri(dir).AbsoluteUri)
        Dim data As New ByData

        Assert.True(Await LoadedAsync(data))
        ' Keys are stored in lower case, and both "Ann Lee" lines land in one entry in file order.
        Assert.Equal({"http://forum.example/1", "http://forum.example/3"}, data.GetBirthYears("ann lee").URL)
        Assert.Null(data.GetBirthYears("cy doe"))

        ' No file exists at this address, so opening it fails and the event reports false.
        Environment.SetEnvironmentVariable("BIRTHYEARVIEW_SERVER", New Uri(Path.Combine(dir, "none")).AbsoluteUri)
        Assert.False(Await LoadedAsync(New ByData))
    End Function

    Private Shared Function LoadedAsync(data As ByData) As Task(Of Boolean)
        Dim done As New TaskCompletionSource(Of Boolean)
        ' The handler is attached before Initialize runs, so the event cannot be raised before
        ' anything listens for it.
        AddHandler data.BirthYearListLoaded, Sub(success) done.SetResult(success)
        data.Initialize()
        Return done.Task.WaitAsync(TimeSpan.FromSeconds(10))
    End Function

End Class
