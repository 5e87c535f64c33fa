' Checks a remote plain-text version list for a newer release of a program and returns that listed
' version, or an empty string when there is none or anything fails. The three CheckUpdate
' overloads each reduce their input to a name and a "major.minor.build" string and pass them to
' the string-based overload. That overload requires a network connection, refills the shared
' dictionary through BuildDictionary, and only then calls NewExists, which reads the same
' dictionary. Because of that shared state, NewExists gives meaningful results only after
' BuildDictionary has run.
Imports System
Imports System.Net
Imports System.IO
Imports System.Windows
Imports System.Security.Permissions
Imports System.Reflection
Imports System.Net.NetworkInformation

Public Class clsUpdate

    ''' <summary>
    ''' Maps each program name to its listed version; it is replaced on every BuildDictionary call
    ''' and read afterwards by CheckUpdate and NewExists.
    ''' </summary>
    Shared dict As Dictionary(Of String, String)
    ''' <summary>
    ''' The base address is BIRTHYEARVIEW_SERVER, by default http://versions.example/.
    ''' </summary>
    Private Shared Function VersionFile() As String
        Dim server = If(Environment.GetEnvironmentVariable("BIRTHYEARVIEW_SERVER"), "http://versions.example/")
        Return $"{server.TrimEnd("/"c)}/Versions.txt"
    End Function

    Public Shared Function CheckUpdate(ByVal ProgName As String, ByVal CurrentVersion As String) As String

        Try

            If Not NetworkInterface.GetIsNetworkAvailable Then Return String.Empty

            If Not BuildDictionary() Then Return String.Empty

            If Not dict.ContainsKey(ProgName) Then Return String.Empty

            ' A plain string match means no update; "1.2.03" against "1.2.3" gets past here, but
            ' NewExists then compares 3 with 3 and finds nothing newer.
            If dict(ProgName) = CurrentVersion Then Return String.Empty

            Dim NewVersion As String = dict(ProgName)

            ' A listed version that differs but is older, for example current 2.0.0 against listed
            ' 1.9.9, also yields an empty string.
            If Not NewExists(ProgName, CurrentVersion) Then Return String.Empty

            Return NewVersion

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return String.Empty

    End Function

    Public Shared Function CheckUpdate(ByVal assembly As Assembly) As String

        Dim NameVer As String() = assembly.FullName.Split(",")
        Dim name As String = NameVer(0)
        Dim ver As String = NameVer(1).Split("=")(1)

        'Trim revision
        Dim aNum As String() = ver.Split(".")
        ver = String.Join(".", aNum(0), aNum(1), aNum(2))

        Return CheckUpdate(name, ver)

    End Function

    Public Shared Function CheckUpdate() As String

        Dim v As Version = My.Application.Info.Version
        ' Only Major, Minor and Build are used, matching the three-part form expected in the list.
        Dim ver As String = String.Format("{0}.{1}.{2}", v.Major, v.Minor, v.Build)
        v = Nothing

        Return CheckUpdate(My.Application.Info.ProductName, ver)

    End Function

    Private Shared Function BuildDictionary() As Boolean

        Dim Ok As Boolean = False

        Try

            ' A fresh dictionary on each call stops entries from an earlier check surviving; a
            ' duplicate name makes Add throw, which the outer Catch reports, and Ok keeps whatever
            ' value the earlier lines set.
            dict = New Dictionary(Of String, String)

            Dim wc As WebClient = New WebClient
            Dim stream As Stream
            Try
                wc.Headers.Add("User-Agent: Other")
                stream = wc.OpenRead(VersionFile)
            Catch ex As Exception
                ' A failed download returns False quietly, without showing an error.
                Return False
            End Try

            ' Closing the reader closes the response stream as well.
            Using reader As StreamReader = New StreamReader(stream)

                Do While reader.Peek >= 0
                    ' Split() with no arguments splits on whitespace and keeps empty entries, so
                    ' only lines of exactly "name version" with a single separator are stored.
                    Dim words As String() = reader.ReadLine.Split()
                    If words.Count = 2 Then
                        dict.Add(words(0), words(1))
                        Ok = True
                    End If
                Loop
            End Using

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return Ok

    End Function

    ''' <summary>
    ''' Compares major, then minor, then build numerically, and the first part that differs decides;
    ''' current 1.10.0 against listed 1.9.5 gives False. If all three parts are equal, or a part is
    ''' not numeric and CInt throws, the result is False.
    ''' </summary>
    Private Shared Function NewExists(ByVal ProgName As String, ByVal CurrentVersion As String) As Boolean

        Try

            Dim Current As String() = CurrentVersion.Split(".")
            Dim Listed As String() = dict(ProgName).Split(".")

            'Chk major
            If CInt(Current(0)) > CInt(Listed(0)) Then
                Return False
            ElseIf CInt(Current(0)) < CInt(Listed(0)) Then
                Return True
            End If

            'Check minor
            If CInt(Current(1)) > CInt(Listed(1)) Then
                Return False
            ElseIf CInt(Current(1)) < CInt(Listed(1)) Then
                Return True
            End If

            'Chk build
            If CInt(Current(2)) > CInt(Listed(2)) Then
                Return False
            ElseIf CInt(Current(2)) < CInt(Listed(2)) Then
                Return True
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return False

    End Function

End Class
