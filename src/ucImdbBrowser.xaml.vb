' Steps an embedded WebView2 through IMDb. Lookup opens a search and saves the person's name.
' NavigationCompleted reacts to each finished page by its URL: a title page reached from a search
' is redirected to its full credits. On the full credits page, simulated keystrokes open
' find-in-page and type the saved name.
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.Wpf

Public Class ucImdbBrowser
    Dim WithEvents m_iBrowser As WebView2
    Dim m_Person As String
    Dim m_FullCredPage As String

    Public Sub New()

        InitializeComponent()

        m_iBrowser = New WebView2
        grdImdb.Children.Add(m_iBrowser)

    End Sub

    Public Sub Lookup(ByVal IMDbSearch As String, ByVal Person As String)

        Try
            m_Person = Person

            ' " & " is sent as " and "; the text is escaped so that "&", "#", "+" and "%" stay in q.
            Dim address As String = String.Format("https://www.imdb.com/find/?%2Fs=tt&q={0}&ref_=nv_sr_sm", Uri.EscapeDataString(IMDbSearch.Replace(" & ", " and ")))
            m_iBrowser.Source = New Uri(address)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub m_iBrowser_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs) Handles m_iBrowser.NavigationCompleted

        ' Static, so the kind of the previous page persists between navigation events of this
        ' control.
        Static LastNav As String = String.Empty

        Try

            Dim address As String = m_iBrowser.Source.ToString

            If address.Contains("/find/") Then
                CType(sender, WebView2).Focus()
                LastNav = "Find"
            End If

            'Open title if have not done
            If address.Contains("/title/") AndAlso address.Contains("/fullcredits") = False Then
                'Needed to add /fullcredit to address.
                If LastNav = "Find" Then
                    ' For example, ".../title/tt123/?ref_=fn_al" becomes
                    ' ".../title/tt123/fullcredits/?ref_=fn_al".
                    Dim newAddress As String = address.Replace("/?ref", "/fullcredits/?ref")
                    m_iBrowser.Source = New Uri(newAddress)
                End If
                ' After this, further title pages do not follow a search, so they are not
                ' redirected again.
                LastNav = "Title"
            End If

            If address.Contains("/fullcredits") Then
                ' The keystrokes below go to whichever element has keyboard focus, so the browser
                ' takes focus first.
                CType(sender, WebView2).Focus()
                LastNav = "FullCred"
                m_FullCredPage = address
                Dim sim As New InputSimulatorStandard.InputSimulator
                sim.Keyboard.ModifiedKeyStroke(InputSimulatorStandard.Native.VirtualKeyCode.CONTROL, InputSimulatorStandard.Native.VirtualKeyCode.VK_F)
                sim.Keyboard.TextEntry(String.Format(" {0}", m_Person))
                sim.Keyboard.KeyPress(InputSimulatorStandard.Native.VirtualKeyCode.[RETURN])
            End If

        Catch ex As Exception
            ' Unlike the other handlers, errors here are wrapped and rethrown rather than shown.
            Throw New Exception("Error in ucImdbBrowser", ex)
        End Try

    End Sub

End Class
