Public Class clsByEntry
    ''' <summary>
    ''' The addresses of the person's forum posts, in the list's order.
    ''' </summary>
    Public ReadOnly Property URL As New List(Of String)
End Class
