Imports System.IO
Imports System.Net

''' <summary>
''' The forum's birth-year list: BirthYears.txt at the server base address (BIRTHYEARVIEW_SERVER,
''' default http://versions.example/), one post a line, the person's name, a tab and the address.
''' </summary>
Public Class ByData

    Private m_Entries As New Dictionary(Of String, clsByEntry)

    Public Event BirthYearListLoaded(success As Boolean)

    ''' <summary>
    ''' Loads the list in the background; the event is raised on the thread that called this.
    ''' </summary>
    Public Async Sub Initialize()
        Dim success As Boolean = Await Task.Run(AddressOf LoadList)
        RaiseEvent BirthYearListLoaded(success)
    End Sub

    ''' <summary>
    ''' Takes the name in lower case; Nothing when it is not in the list.
    ''' </summary>
    Public Function GetBirthYears(name As String) As clsByEntry
        Dim entry As clsByEntry = Nothing
        m_Entries.TryGetValue(name, entry)
        Return entry
    End Function

    Private Function LoadList() As Boolean
        Dim entries As New Dictionary(Of String, clsByEntry)
        Try
            Dim server = If(Environment.GetEnvironmentVariable("BIRTHYEARVIEW_SERVER"), "http://versions.example/")
            Dim wc As New WebClient
            wc.Headers.Add("User-Agent: Other")
            Using reader As New StreamReader(wc.OpenRead($"{server.TrimEnd("/"c)}/BirthYears.txt"))
                Do While reader.Peek >= 0
                    Dim words As String() = reader.ReadLine.Split(vbTab)
                    If words.Length = 2 Then
                        Dim key = words(0).Trim.ToLower
                        If Not entries.ContainsKey(key) Then entries.Add(key, New clsByEntry)
                        entries(key).URL.Add(words(1).Trim)
                    End If
                Loop
            End Using
        Catch ex As Exception
            Return False
        End Try
        m_Entries = entries
        Return entries.Count > 0
    End Function

End Class
