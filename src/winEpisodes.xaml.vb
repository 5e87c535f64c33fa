' Lists every episode credit that one person holds in a profile's cast and crew. On load, the
' header shows the title (with the year when set) and the person, then CheckCast and then
' CheckCrew scan their lists in that order and pass each match to AddToList. Both scans rely on
' Episodes divider entries: the name of the latest divider is used as the episode for the entries
' that follow it.
Imports System.Windows

Partial Public Class winEpisodes
    Private m_Profile As ProfilerData.clsProfile
    Private m_Person As String

    Private Sub winEpisodes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Dim Title = m_Profile.Title
            Dim Year = m_Profile.ProductionYear

            ' A year of 0 means none is set, so only the title is shown.
            If Year <> 0 Then
                txtTitle.Text = $"{Title} ({Year})"
            Else
                txtTitle.Text = Title
            End If
            txtPerson.Text = m_Person

            CheckCast()

            CheckCrew()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub CheckCast()
        Try
            ' Entries before the first divider are listed with an empty episode name. Divider
            ' types other than Episodes leave this value unchanged.
            Dim Episode = String.Empty
            For Each Actor In m_Profile.Cast
                If Actor.DividerType = ProfilerData.clsActor.eDividerType.Episodes Then
                    Episode = Actor.FullName
                ElseIf Actor.DividerType = ProfilerData.clsActor.eDividerType.NoDivider Then
                    If Actor.FullName = m_Person Then
                        ' A role that is blank after trimming is listed as unknown. For example, a
                        ' divider "Pilot" followed by the person with role "Doctor" gives: Episode
                        ' "Pilot" as Cast: Doctor.
                        If Actor.Role.Trim = String.Empty Then
                            AddToList(Episode, "Cast (unknown role)")
                        Else
                            AddToList(Episode, $"Cast: {Actor.Role}")
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub CheckCrew()
        Try
            Dim Episode = String.Empty
            For Each Credit In m_Profile.Crew
                If Credit.DividerType = ProfilerData.clsCredit.eDividerType.Episodes Then
                    Episode = Credit.FullName
                ElseIf Credit.DividerType = ProfilerData.clsCredit.eDividerType.NoDivider Then
                    If Credit.FullName = m_Person Then
                        ' Crew matches show the credit subtype in place of a role.
                        AddToList(Episode, Credit.CreditSubtype)
                    End If
                End If
            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub AddToList(Episode As String, Role As String)
        Try
            ' Every item gets the same Tag, the profile ID, whichever episode it names.
            lstEpisodes.Items.Add(New ListViewItem() With {.Tag = m_Profile.ID, .Content = $"Episode ""{Episode}"" as {Role}"})

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
