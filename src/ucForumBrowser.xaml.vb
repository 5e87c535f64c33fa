' Shows the forum posts for a name in an embedded WebView2. Lookup finds the name's entry in the
' shared g_BirthYear data, swaps in a new browser, adds one radio button per post when there are
' several, and opens the first post. The radio buttons and the focus handler both navigate through
' BrowseToPage, and m_PageNum remembers the selected post.
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.Wpf
Imports BirthYear

Public Class ucForumBrowser

    ''' <summary>
    ''' Entry from the latest successful lookup; BrowseToPage indexes its URL list from zero.
    ''' </summary>
    Dim m_ByEntry As clsByEntry
    Dim WithEvents m_iBrowser As WebView2
    ''' <summary>
    ''' Zero-based index of the selected post, used to reload that post on focus.
    ''' </summary>
    Dim m_PageNum As Integer

    Public Function Lookup(Name As String) As Boolean

        Lookup = True

        Try

            ' Each lookup replaces, and releases, the previous browser in the grid.
            If m_iBrowser IsNot Nothing Then m_iBrowser.Dispose()
            m_iBrowser = New WebView2
  
            grdForum.Children.Clear()
            grdForum.Children.Add(m_iBrowser)

            spPages.Children.Clear()

            m_ByEntry = g_BirthYear.GetBirthYears(Name.ToLower)
            If m_ByEntry IsNot Nothing Then
                ' An entry with a single URL gets no post buttons.
                If m_ByEntry.URL.Count > 1 Then
                    For i = 1 To m_ByEntry.URL.Count
                        Dim rb As New RadioButton
                        rb.Margin = New Thickness(10, 0, 0, 0)
                        rb.Content = String.Format("Post {0}", i)
                        ' The label is one-based and the Tag is zero-based, so "Post 1" carries
                        ' Tag 0.
                        rb.Tag = i - 1
                        ' IsChecked is set before the handler is attached, so the first button
                        ' does not trigger an extra navigation; BrowseToPage(0) below opens it.
                        rb.IsChecked = (i = 1)
                        AddHandler rb.Checked, AddressOf rbChecked
                        spPages.Children.Add(rb)
                    Next
                End If
                m_PageNum = 0
                BrowseToPage(0)
            Else
                ' For an unknown name the grid still holds the new, empty browser and the post
                ' buttons are cleared.
                Lookup = False
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Function

    Private Sub BrowseToPage(ByVal pageNum As Integer)

        Try
            Dim address As String = m_ByEntry.URL(pageNum)
            m_iBrowser.Source = New Uri(address)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub rbChecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try

            Dim rb As RadioButton = CType(sender, RadioButton)

            Dim pageNum As Integer = CInt(rb.Tag)
            BrowseToPage(pageNum)
            m_PageNum = pageNum

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Regaining focus reloads the selected post. Focus taken by the browser itself, where the user
    ''' may have navigated on, does not; nor does any before a name with posts is looked up.
    ''' </summary>
    Private Sub ucForumBrowser_GotFocus(sender As Object, e As RoutedEventArgs) Handles Me.GotFocus
        If m_ByEntry IsNot Nothing AndAlso e.OriginalSource IsNot m_iBrowser Then
            BrowseToPage(m_PageNum)
        End If
    End Sub

End Class
