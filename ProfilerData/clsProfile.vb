''' <summary>
''' One DVD element of the export. Cast and Crew hold the dividers too, in file order.
''' </summary>
Public Class clsProfile

    Public Property ID As String
    Public Property Title As String
    Public Property ProductionYear As Integer
    Public ReadOnly Property Cast As New List(Of clsActor)
    Public ReadOnly Property Crew As New List(Of clsCredit)

    Friend Sub New(dvd As XElement)
        ID = dvd.<ID>.Value
        Title = dvd.<Title>.Value
        ProductionYear = Val(dvd.<ProductionYear>.Value)
        For Each el In dvd.<Actors>.Elements()
            Cast.Add(New clsActor(el))
        Next
        For Each el In dvd.<Credits>.Elements()
            Crew.Add(New clsCredit(el))
        Next
    End Sub

    ''' <summary>
    ''' The part of Title before its first colon, empty when it has none.
    ''' </summary>
    Public ReadOnly Property SeriesTitle As String
        Get
            Return If(Title.Contains(":"), Title.Split(":"c)(0), String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' One entry per Episode divider of the cast, or of the crew when the cast has none.
    ''' </summary>
    Public ReadOnly Property Episodes As List(Of clsEpisode)
        Get
            Dim captions = Cast.Where(Function(a) a.DividerType = clsActor.eDividerType.Episodes).
             Select(Function(a) a.FullName).ToList()
            If captions.Count = 0 Then
                captions = Crew.Where(Function(c) c.DividerType = clsCredit.eDividerType.Episodes).
                 Select(Function(c) c.FullName).ToList()
            End If
            Return captions.Select(Function(caption, idx) New clsEpisode With {
             .EpisodeNumber = idx + 1, .Title = caption, .ID = ID}).ToList()
        End Get
    End Property

End Class
