''' <summary>
''' What clsActor and clsCredit read alike from an Actor, Credit or Divider element.
''' </summary>
Friend Module modExport

    ''' <summary>
    ''' A divider's Caption, else first, middle and last name joined by single spaces.
    ''' </summary>
    Function FullNameOf(el As XElement) As String
        If el.Name.LocalName = "Divider" Then Return el.@Caption
        Return String.Join(" ", {el.@FirstName, el.@MiddleName, el.@LastName}.
         Where(Function(part) Not String.IsNullOrEmpty(part)))
    End Function

    ''' <summary>
    ''' 0 for a person; an Episode, Group or EndDiv divider gives 1, 2 or 3.
    ''' </summary>
    Function DividerTypeOf(el As XElement) As Integer
        If el.Name.LocalName <> "Divider" Then Return 0
        Return Array.IndexOf({"Episode", "Group", "EndDiv"}, el.@Type) + 1
    End Function

End Module
