''' <summary>
''' Without HTTPJolie the profile ID goes to the clipboard, so the user can find the title in the
''' catalogue.
''' </summary>
Public Class clsNoJolie

    Public Shared Sub SelectProfile(id As String)
        Clipboard.SetText(id)
    End Sub

End Class
