' Fills the episode dialog for one title and one person. Each episode of the profile becomes a
' list row tagged with the episode ID, and double-clicking a row selects that episode through
' clsJolie or clsNoJolie. Before the rows are built, the crew is searched for a producer or
' co-director and for an assistant credit. When the person's name matches one of these, each row
' gets a suffix that marks that role.
Imports System.Windows
Imports System.Windows.Controls
Imports ProfilerData

Partial Public Class winEpisodes

    Private Const cAssistantEditor As String = "Assistant Editor"
    Private Const cProducer As String = "Producer"
    Private Const cCreativeProducer As String = "Creative Producer"
    Private Const cScriptWriter As String = "Script Writer"

    ''' <summary>
    ''' Pass counter used by FindFirstMatchingCredit.
    ''' </summary>
    Private m_Start As Integer

    Public Sub New(profile As clsProfile, person As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_Profile = profile
        m_Person = person

        ' m_Profile must be set before FillList, which reads its series title, crew and episodes.
        FillList(person)

    End Sub

    Private Sub FillList(person As String)
        Dim EpisodeTitles As String
        Dim animProducerName As String
        Dim animAssistantName As String
        Dim key As String

        Try

            ' The series title is used when present, and the profile's own title otherwise.
            If Not String.IsNullOrEmpty(m_Profile.SeriesTitle) Then
                EpisodeTitles = m_Profile.SeriesTitle
            Else
                EpisodeTitles = m_Profile.Title
            End If
            animProducerName = FindProducerOrCoDirector()
            animAssistantName = FindAssistantDirector()

            For Each episode In m_Profile.Episodes
                Const separator = " "
                Dim subRows = New String(1) {}

                key = ":"
                ' The person string is compared exactly against the names found in the crew, so it
                ' must match their spelling after the trim.
                If person = animProducerName Then
                    key = ":Anim-Prod"
                ElseIf person = animAssistantName Then
                    key = ":Anim-Ass"
                End If
                subRows(1) = $"{separator}{person}{key}"
                ' Each row reads "E<number>: <title> <person><key>"; for example, episode 3
                ' "Pilot" for a matching producer gives "E3: Pilot Jane Doe:Anim-Prod".
                subRows(0) = $"E{episode.EpisodeNumber}: {episode.Title}"
                ' The Tag holds the episode ID that lstEpisodes_MouseDoubleClick reads back.
                Dim item = New ListViewItem() With {.Tag = episode.ID, .Content = String.Join(String.Empty, subRows)}
                lstEpisodes.Items.Add(item)
            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub lstEpisodes_MouseRightButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles lstEpisodes.MouseRightButtonDown
        Try
            ' Right-clicking selects the row under the pointer.
            If e.Source.GetType Is GetType(ListViewItem) Then
                Dim lviSource As ListViewItem
                lviSource = DirectCast(e.Source, ListViewItem)
                If Not IsNothing(lviSource) Then
                    lviSource.IsSelected = True
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstEpisodes_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles lstEpisodes.MouseDoubleClick
        Try
            If Not IsNothing(lstEpisodes.SelectedItem) Then
                Dim lvi = DirectCast(lstEpisodes.SelectedItem, ListViewItem)
                Dim episodeId = DirectCast(lvi.Tag, String)

                If clsSettings.UseHttpJolie = True Then
                    clsJolie.SelectProfile(episodeId)
                Else
                    clsNoJolie.SelectProfile(episodeId)
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the matched crew name cut at its first "(" and trimmed, so "Jane Doe (voice)"
    ''' becomes "Jane Doe"; when nothing matches it returns a fixed marker text instead.
    ''' </summary>
    Private Function FindProducerOrCoDirector() As String
        Dim Names() As String = {cProducer, "Proucer", "Co-Director"}
        Dim info As ClsCreditInfo

        Try
            info = FindFirstMatchingCredit(Names)
            If Not IsNothing(info) Then
                Return info.Name.Split("(")(0).Trim
            End If

            Return "*** no Producer ***"

        Catch ex As Exception
            clsError.ShowError(ex)
            Return "*** oh oh! ***"
        End Try

    End Function

    ''' <summary>
    ''' Same as FindProducerOrCoDirector, but for the assistant credit names, with its own marker
    ''' text.
    ''' </summary>
    Private Function FindAssistantDirector() As String
        Dim Names() As String = {cAssistantEditor, "Assistant Director"}
        Dim info As ClsCreditInfo

        Try
            info = FindFirstMatchingCredit(Names)
            If Not IsNothing(info) Then
                Return info.Name.Split("(")(0).Trim
            End If

            Return "*** no assistant ***"

        Catch ex As Exception
            clsError.ShowError(ex)
            Return "*** oh oh! ***"
        End Try

    End Function

    ''' <summary>
    ''' Only non-divider crew entries are compared, by their CreditSubtype, against the given
    ''' credit names; Name holds the entry's FullName. A later match overwrites an earlier one, so
    ''' the last matching entry in crew order is returned, or Nothing when none match.
    ''' </summary>
    Private Function FindFirstMatchingCredit(creditNames() As String) As ClsCreditInfo
        Dim found As Boolean
        Dim info As ClsCreditInfo

        Try
            found = False
            m_Start = 1

            ' Each pass scans the same crew list; the loop stops at the first pass that yields a
            ' match, or after three passes.
            While Not found And m_Start < 4
                For Each titleCredit In m_Profile.Crew
                    If titleCredit.DividerType = clsCredit.eDividerType.NoDivider Then
                        For Each creditName In creditNames
                            If titleCredit.CreditSubtype = creditName Then
                                info = New ClsCreditInfo("tl")
                                info.Name = titleCredit.FullName
                            End If
                        Next
                    End If
                Next
                If Not IsNothing(info) Then
                    found = True
                Else
                    m_Start = m_Start + 1
                End If
            End While

            Return info

        Catch ex As Exception
            clsError.ShowError(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Carries the name of a matched credit together with a type string given at construction.
    ''' </summary>
    Private Class ClsCreditInfo

        Private m_Name As String
        Private m_Type As String

        Public Sub New(type As String)
            m_Type = type
        End Sub

        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Set
                m_Name = Value
            End Set
        End Property

        Public Property CreditType() As String
            Get
                Return m_Type
            End Get
            Set
                m_Type = Value
            End Set
        End Property

    End Class

End Class
