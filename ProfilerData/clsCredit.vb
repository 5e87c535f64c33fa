Public Class clsCredit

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
    Public Property CreditSubtype As String
    Public Property DividerType As eDividerType

    Friend Sub New(el As XElement)
        FullName = FullNameOf(el)
        DividerType = DividerTypeOf(el)
        BirthYear = Val(el.@BirthYear)
        CreditSubtype = el.@CreditSubtype
    End Sub

End Class
