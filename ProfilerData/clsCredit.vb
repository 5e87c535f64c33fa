''' <summary>
''' Adds the credit subtype to the fields the base class reads.
''' </summary>
Public Class clsCredit
    Inherits clsCastCrewEntry

    Public Property CreditSubtype As String

    Friend Sub New(el As XElement)
        MyBase.New(el)
        CreditSubtype = el.@CreditSubtype
    End Sub

End Class
