Imports System.IO
Imports Xunit

''' <summary>
''' clsNameEntry, and the handled names and settings kept in g_ExceptionPath.
''' </summary>
Public Class StoreTests

    <Fact>
    Public Sub NameEntry_GivesYearsAscendingAndValuesInOrder()
        ' The constructor keeps no name; only the AddPID calls fill the entry.
        Dim entry As New clsNameEntry("Ann Lee")
        entry.AddPID(1951, "2|Actor")
        entry.AddPID(1950, "1|Actor")
        ' Year 0, the unknown year, sorts before the real years.
        entry.AddPID(0, "1|Producer")
        entry.AddPID(1950, "3|Uncredited Actor")

        Assert.Equal({0, 1950, 1951}, entry.GetBYs())
        ' The values under one year keep the order in which they were added.
        Assert.Equal({"1|Actor", "3|Uncredited Actor"}, entry.GetPIDs(1950))
    End Sub

    <Fact>
    Public Sub HandledNamesAndSettings_SaveAndLoad()
        ' A fresh temporary folder keeps the test away from the user's real files, and its
        ' BirthYearView subfolder does not exist yet.
        g_ExceptionPath = Path.Combine(Directory.CreateTempSubdirectory().FullName, "BirthYearView")
        g_ExceptionFile = Path.Combine(g_ExceptionPath, "Exceptions.txt")
        clsSettings.ZeroOnly = True
        ' These are non-default values that the first Load must reset.
        clsSettings.PortNum = 1

        ' Without files: no handled names and the defaults.
        clsExceptions.LoadExceptions()
        clsSettings.Load()
        Assert.False(clsExceptions.isExcluded("Ann Lee"))
        Assert.Equal({False, False, False, False},
                     {clsSettings.ZeroOnly, clsSettings.HideHandled, clsSettings.UseHttpJolie, clsSettings.UseLocalIP})
        Assert.Equal("127.0.0.1", clsSettings.IpAddress)
        Assert.Equal(clsSettings.cDefaultPort, clsSettings.PortNum)

        clsExceptions.AddException("Ann Lee")
        clsExceptions.AddException("Bob Ray")
        ' The repeated name is skipped, and Bob Ray is removed below, which leaves two names.
        clsExceptions.AddException("Ann Lee")
        clsExceptions.AddException("Cy Doe")
        clsExceptions.RemoveException("Bob Ray")
        ' Creates the folder, because nothing has made it yet.
        clsExceptions.SaveExceptions()
        clsSettings.HideHandled = True
        clsSettings.UseLocalIP = True
        clsSettings.IpAddress = "10.0.0.2"
        clsSettings.PortNum = 9000
        clsSettings.Save()
        ' These are changed after saving, so the second Load must restore them from the file.
        clsSettings.HideHandled = False
        clsSettings.PortNum = 1

        Assert.Equal({"Ann Lee", "Cy Doe"}, File.ReadAllLines(g_ExceptionFile))
        clsExceptions.LoadExceptions()
        clsSettings.Load()
        Assert.True(clsExceptions.isExcluded("Cy Doe"))
        Assert.False(clsExceptions.isExcluded("Bob Ray"))
        ' ZeroOnly reads False because the first Load had reset it before Save ran.
        Assert.Equal({False, True, False, True},
                     {clsSettings.ZeroOnly, clsSettings.HideHandled, clsSettings.UseHttpJolie, clsSettings.UseLocalIP})
        Assert.Equal("10.0.0.2", clsSettings.IpAddress)
        Assert.Equal(9000, clsSettings.PortNum)
    End Sub

End Class
