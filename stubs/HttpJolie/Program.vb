' Stand-in for HTTPJolie, the catalogue program's HTTP plug-in, which cannot be had here. It
' listens on 127.0.0.1 at clsSettings' default port (an argument may name another), answers
' GET /ping with its own version and GET /selectprofile?id=ID by printing that ID.
Imports System.Net

Module Program

    Sub Main(args As String())
        Dim port = If(args.Length > 0, CInt(args(0)), 8085)
        Dim listener As New HttpListener
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Console.WriteLine($"HTTPJolie stand-in listening on http://127.0.0.1:{port}/")
        Do
            Dim context = listener.GetContext()
            Dim answer = String.Empty
            Select Case context.Request.Url.AbsolutePath
                Case "/ping"
                    answer = GetType(Program).Assembly.GetName().Version.ToString()
                Case "/selectprofile"
                    answer = context.Request.QueryString("id")
                    Console.WriteLine($"Select profile {answer}")
                Case Else
                    context.Response.StatusCode = 404
            End Select
            Dim bytes = Text.Encoding.UTF8.GetBytes(answer)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

End Module
