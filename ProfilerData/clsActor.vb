Public Class clsActor

    Public Enum eDividerType
        NoDivider = 0
        Episodes
        Group
        EndDiv
    End Enum

    ''' <summary>
    ''' For a divider its Caption.
    ''' </summary>
    Public Property FullName As String
    Public Property BirthYear As Integer
    Public Property Role As String
    Public Property Uncredited As Boolean
    Public Property DividerType As eDividerType

    Friend Sub New(el As XElement)
        FullName = FullNameOf(el)
        DividerType = DividerTypeOf(el)
        BirthYear = Val(el.@BirthYear)
        Role = If(el.@Role, String.Empty)
        Uncredited = (el.@Uncredited = "true")
    End Sub

End Class
