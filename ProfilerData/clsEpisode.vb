Public Class clsEpisode
    Public Property EpisodeNumber As Integer
    Public Property Title As String
    ''' <summary>
    ''' The ID of the profile that holds the episode.
    ''' </summary>
    Public Property ID As String
End Class
