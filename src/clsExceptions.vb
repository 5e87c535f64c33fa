Imports System.IO

''' <summary>
''' The handled names, one a line in g_ExceptionFile.
''' </summary>
Public Class clsExceptions

    ''' <summary>
    ''' Names are compared case-sensitively, and LoadExceptions replaces this list as a whole.
    ''' </summary>
    Private Shared m_Names As New List(Of String)

    Public Shared Function isExcluded(name As String) As Boolean
        Return m_Names.Contains(name)
    End Function

    Public Shared Sub AddException(name As String)
        ' A name already present is skipped, so the saved file lists each added name once.
        If Not m_Names.Contains(name) Then m_Names.Add(name)
    End Sub

    Public Shared Sub RemoveException(name As String)
        m_Names.Remove(name)
    End Sub

    Public Shared Sub LoadExceptions()
        ' A fresh list drops any names added before loading, and with no file it stays empty.
        m_Names = New List(Of String)
        If File.Exists(g_ExceptionFile) Then m_Names.AddRange(File.ReadAllLines(g_ExceptionFile))
    End Sub

    Public Shared Sub SaveExceptions()
        ' WriteAllLines does not create folders, so the folder has to exist first.
        Directory.CreateDirectory(g_ExceptionPath)
        File.WriteAllLines(g_ExceptionFile, m_Names)
    End Sub

End Class
