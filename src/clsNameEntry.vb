''' <summary>
''' The credits of one name, as "profileID|credit type" values filed under their birth year.
''' </summary>
Public Class clsNameEntry

    Private ReadOnly m_PIDs As New SortedDictionary(Of Integer, List(Of String))

    ''' <summary>
    ''' The name is the entry's key in MainWindow's list, so the entry does not keep it.
    ''' </summary>
    Public Sub New(name As String)
    End Sub

    Public Sub AddPID(birthYear As Integer, pid As String)
        If Not m_PIDs.ContainsKey(birthYear) Then m_PIDs.Add(birthYear, New List(Of String))
        m_PIDs(birthYear).Add(pid)
    End Sub

    ''' <summary>
    ''' The birth years in ascending order, so an unknown year, 0, comes first.
    ''' </summary>
    Public Function GetBYs() As List(Of Integer)
        Return m_PIDs.Keys.ToList()
    End Function

    Public Function GetPIDs(birthYear As Integer) As List(Of String)
        Return m_PIDs(birthYear)
    End Function

End Class
