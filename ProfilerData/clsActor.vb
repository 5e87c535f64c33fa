''' <summary>
''' Adds the role and the uncredited flag to the fields the base class reads.
''' </summary>
Public Class clsActor
    Inherits clsCastCrewEntry

    Public Property Role As String
    Public Property Uncredited As Boolean

    Friend Sub New(el As XElement)
        MyBase.New(el)
        Role = If(el.@Role, String.Empty)
        ' Only the exact text "true" counts.
        Uncredited = (el.@Uncredited = "true")
    End Sub

End Class
