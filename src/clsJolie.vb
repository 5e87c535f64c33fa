Imports System.Net.Http

''' <summary>
''' Commands the catalogue through its HTTPJolie plug-in at clsSettings.IpAddress and PortNum:
''' GET /ping answers the plug-in's version, GET /selectprofile?id=ID selects that profile.
''' </summary>
Public Class clsJolie

    Private Shared ReadOnly m_Client As New HttpClient With {.Timeout = TimeSpan.FromSeconds(3)}

    Private Shared Function Request(path As String, Optional query As String = "") As String
        Dim address As New UriBuilder("http", clsSettings.IpAddress, clsSettings.PortNum, path, query)
        Return m_Client.GetStringAsync(address.Uri).GetAwaiter().GetResult()
    End Function

    ''' <summary>
    ''' The plug-in's version, or 0.0 when nothing answers or the answer is no version.
    ''' </summary>
    Public Shared Function Ping() As Version
        Dim ver As Version = Nothing
        Try
            If Version.TryParse(Request("ping").Trim, ver) Then Return ver
        Catch ex As Exception
        End Try
        Return New Version(0, 0)
    End Function

    Public Shared Sub SelectProfile(id As String)
        Request("selectprofile", $"?id={Uri.EscapeDataString(id)}")
    End Sub

End Class
