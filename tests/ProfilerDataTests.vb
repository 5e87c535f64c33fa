Imports System.ComponentModel
Imports System.IO
Imports ProfilerData
Imports Xunit

''' <summary>
''' Reads a two-profile export through ProData and checks names, years, divider kinds and episodes
''' against it.
''' </summary>
Public Class ProfilerDataTests

    ''' <summary>
    ''' Profile 1 has Episode dividers in both its cast and its crew, plus an empty BirthYear;
    ''' profile 2 has an empty ProductionYear and, in its crew only, dividers of three kinds.
    ''' </summary>
    Private Const cExport As String =
"<Collection>
  <DVD><ID>1</ID><Title>Show: Season 1</Title><ProductionYear>1999</ProductionYear>
    <Actors>
      <Divider Caption=""Pilot"" Type=""Episode"" />
      <Actor FirstName=""Ann"" MiddleName="""" LastName=""Lee"" BirthYear=""1950"" Role=""Host"" Uncredited=""false"" />
      <Divider Caption=""Finale"" Type=""Episode"" />
      <Actor FirstName=""Bob"" MiddleName=""J"" LastName=""Ray"" BirthYear="""" Role="""" Uncredited=""true"" />
    </Actors>
    <Credits>
      <Divider Caption=""Crew pilot"" Type=""Episode"" />
      <Credit FirstName=""Ann"" LastName=""Lee"" BirthYear="""" CreditType=""Production"" CreditSubtype=""Producer"" />
    </Credits>
  </DVD>
  <DVD><ID>2</ID><Title>Film</Title><ProductionYear></ProductionYear>
    <Actors>
      <Actor FirstName=""Ann"" LastName=""Lee"" BirthYear=""1951"" Role=""Ann"" Uncredited=""false"" />
    </Actors>
    <Credits>
      <Divider Caption=""Part A"" Type=""Episode"" />
      <Divider Caption=""Team"" Type=""Group"" />
      <Credit FirstName=""Cy"" LastName=""Doe"" BirthYear=""1960"" CreditType=""Direction"" CreditSubtype=""Director"" />
      <Divider Type=""EndDiv"" />
    </Credits>
  </DVD>
</Collection>"

    <Fact>
    Public Async Function Load_ReadsProfilesCreditsAndEpisodes() As Task
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, cExport)
        Dim data As New ProData()
        Dim done As New TaskCompletionSource(Of RunWorkerCompletedEventArgs)
        ' Completes the task when the worker finishes, and any exception from OnDoWork arrives in
        ' Error.
        AddHandler data.RunWorkerCompleted, Sub(s, e) done.SetResult(e)

        data.Load(file, "")
        ' The timeout makes the test fail rather than hang if the worker never completes.
        Dim result = Await done.Task.WaitAsync(TimeSpan.FromSeconds(10))

        Assert.Null(result.Error)
        Assert.Equal({"1", "2"}, data.ProfilerDictionary.Keys)
        Assert.Equal({"Show: Season 1", "Film"}, data.TitleList.Select(Function(t) t.Title))
        Dim show = data.ProfilerDictionary("1")
        Dim film = data.ProfilerDictionary("2")
        Assert.Equal(1999, show.ProductionYear)
        ' Val of the empty ProductionYear text gives 0.
        Assert.Equal(0, film.ProductionYear)
        Assert.Equal("Show", show.SeriesTitle)
        Assert.Equal("", film.SeriesTitle)

        ' Dividers appear under their Caption, and the empty MiddleName is left out, so "Ann Lee"
        ' has no double space.
        Assert.Equal({"Pilot", "Ann Lee", "Finale", "Bob J Ray"}, show.Cast.Select(Function(a) a.FullName))
        Assert.Equal(clsActor.eDividerType.Episodes, show.Cast(0).DividerType)
        Assert.Equal(clsActor.eDividerType.NoDivider, show.Cast(1).DividerType)
        ' An empty BirthYear attribute reads as 0.
        Assert.Equal({1950, 0}, {show.Cast(1).BirthYear, show.Cast(3).BirthYear})
        Assert.Equal({False, True}, {show.Cast(1).Uncredited, show.Cast(3).Uncredited})
        Assert.Equal("Host", show.Cast(1).Role)
        Assert.Equal("Producer", show.Crew(1).CreditSubtype)
        ' Divider Type maps by position plus one: Episode is 0 + 1 = Episodes, Group is 1 + 1 =
        ' Group and EndDiv is 2 + 1 = EndDiv, while the Credit itself stays NoDivider.
        Assert.Equal({clsCredit.eDividerType.Episodes, clsCredit.eDividerType.Group,
                      clsCredit.eDividerType.NoDivider, clsCredit.eDividerType.EndDiv},
                     film.Crew.Select(Function(c) c.DividerType))
        ' Index 2 is the Credit, which comes after the two dividers.
        Assert.Equal(1960, film.Crew(2).BirthYear)

        ' The cast's episodes win over the crew's; a film without cast episodes takes the crew's.
        Assert.Equal({"1 Pilot 1", "2 Finale 1"},
                     show.Episodes.Select(Function(ep) $"{ep.EpisodeNumber} {ep.Title} {ep.ID}"))
        ' The film has no cast dividers, so the crew's single Episode divider becomes episode 1
        ' with the profile's ID "2"; the Group divider is not counted.
        Assert.Equal({"1 Part A 2"},
                     film.Episodes.Select(Function(ep) $"{ep.EpisodeNumber} {ep.Title} {ep.ID}"))
    End Function

End Class
