' Holds module-level globals shared across the program, including the birth-year data the forum
' browser queries.
Imports BirthYear

Module modCommon

    Public g_BirthYear As New ByData
    Public g_BirthYearLoaded As Boolean
    Public g_ExceptionPath As String
    Public g_ExceptionFile As String

    Public Sub Bugger(ByVal Data As String)
        Return
    End Sub

End Module
