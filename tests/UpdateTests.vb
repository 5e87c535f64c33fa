Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class UpdateTests

    <Fact>
    Public Sub CheckUpdate_ReturnsOnlyANewerListedVersion()
        Dim dir = Directory.CreateTempSubdirectory().FullName
        File.WriteAllLines(Path.Combine(dir, "Versions.txt"), {"BirthYearView 1.10.0", "Other 2.0.9"})
        ' The update source is read from this process-wide variable, set to the temp folder as a
        ' file URI and never reset.
        Environment.SetEnvironmentVariable("BIRTHYEARVIEW_SERVER", New Uri(dir).AbsoluteUri)

        ' Versions must compare numerically: 10 is greater than 9, whereas plain text order would
        ' put "1.10.0" before "1.9.3".
        Assert.Equal("1.10.0", clsUpdate.CheckUpdate("BirthYearView", "1.9.3"))
        ' An empty result means no update, whether the listed version is older, equal or missing.
        Assert.Equal("", clsUpdate.CheckUpdate("Other", "2.1.0"))
        Assert.Equal("", clsUpdate.CheckUpdate("Other", "2.0.9"))
        Assert.Equal("", clsUpdate.CheckUpdate("Unlisted", "1.0.0"))
    End Sub

End Class
