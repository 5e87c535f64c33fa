''' <summary>
''' What clsActor and clsCredit read alike from an Actor, Credit or Divider element.
''' </summary>
Public MustInherit Class clsCastCrewEntry

    Public Enum eDividerType
        NoDivider = 0
        Episodes
        Group
        EndDiv
    End Enum

    ''' <summary>
    ''' First, middle and last name joined by single spaces; for a divider its Caption.
    ''' </summary>
    Public Property FullName As String
    Public Property BirthYear As Integer
    Public Property DividerType As eDividerType

    Protected Sub New(el As XElement)
        If el.Name.LocalName = "Divider" Then
            FullName = el.@Caption
            DividerType = Array.IndexOf({"Episode", "Group", "EndDiv"}, el.@Type) + 1
        Else
            FullName = String.Join(" ", {el.@FirstName, el.@MiddleName, el.@LastName}.
             Where(Function(part) Not String.IsNullOrEmpty(part)))
        End If
        BirthYear = Val(el.@BirthYear)
    End Sub

End Class
