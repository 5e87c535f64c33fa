Imports System.IO

''' <summary>
''' The program's settings, kept in Settings.xml in g_ExceptionPath.
''' </summary>
Public Class clsSettings

    ''' <summary>
    ''' The port on which the HTTPJolie stand-in listens by default.
    ''' </summary>
    Public Const cDefaultPort As Integer = 8085

    Public Shared ZeroOnly As Boolean
    Public Shared HideHandled As Boolean
    Public Shared UseHttpJolie As Boolean
    Public Shared UseLocalIP As Boolean
    Public Shared IpAddress As String = "127.0.0.1"
    ''' <summary>
    ''' Load falls back to cDefaultPort too, so a missing PortNum element restores it.
    ''' </summary>
    Public Shared PortNum As Integer = cDefaultPort

    Private Shared Function SettingsFile() As String
        Return Path.Combine(g_ExceptionPath, "Settings.xml")
    End Function

    ''' <summary>
    ''' Without a file every setting takes its default.
    ''' </summary>
    Public Shared Sub Load()
        ' A missing file reads as an empty Settings element, so none of the lookups below finds
        ' its element and each setting takes its default.
        Dim x = If(File.Exists(SettingsFile), XElement.Load(SettingsFile), <Settings/>)
        ' A missing element gives a Nothing Value, which If replaces with the default; text that
        ' is present is converted to the field's type on assignment.
        ZeroOnly = If(x.<ZeroOnly>.Value, False)
        HideHandled = If(x.<HideHandled>.Value, False)
        UseHttpJolie = If(x.<UseHttpJolie>.Value, False)
        UseLocalIP = If(x.<UseLocalIP>.Value, False)
        IpAddress = If(x.<IpAddress>.Value, "127.0.0.1")
        PortNum = If(x.<PortNum>.Value, cDefaultPort)
    End Sub

    Public Shared Sub Save()
        ' XElement.Save does not create folders, so the folder is made first; it is the same
        ' folder clsExceptions writes into.
        Directory.CreateDirectory(g_ExceptionPath)
        Dim x = <Settings>
                    <ZeroOnly><%= ZeroOnly %></ZeroOnly>
                    <HideHandled><%= HideHandled %></HideHandled>
                    <UseHttpJolie><%= UseHttpJolie %></UseHttpJolie>
                    <UseLocalIP><%= UseLocalIP %></UseLocalIP>
                    <IpAddress><%= IpAddress %></IpAddress>
                    <PortNum><%= PortNum %></PortNum>
                </Settings>
        ' Every field is written each time, and the whole file is replaced.
        x.Save(SettingsFile)
    End Sub

End Class
