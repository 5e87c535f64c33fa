Imports System.ComponentModel

''' <summary>
''' Reads a collection export in the background. ProgressChanged (percent) and RunWorkerCompleted
''' are raised on the thread that called Load.
''' </summary>
Public Class ProData
    Inherits BackgroundWorker

    Public Structure TitleID
        Public ID As String
        Public Title As String
    End Structure

    ''' <summary>
    ''' Keyed by profile ID, in file order.
    ''' </summary>
    Public ReadOnly Property ProfilerDictionary As New Dictionary(Of String, clsProfile)
    Public Property TitleList As TitleID()

    Public Sub New()
        WorkerReportsProgress = True
    End Sub

    ''' <summary>
    ''' Returns at once; the export is read in the background. The second argument is unused.
    ''' </summary>
    Public Sub Load(fileName As String, options As String)
        RunWorkerAsync(fileName)
    End Sub

    Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
        Dim dvds = XDocument.Load(CStr(e.Argument)).Root.<DVD>.ToList()
        For idx = 0 To dvds.Count - 1
            Dim profile As New clsProfile(dvds(idx))
            ProfilerDictionary(profile.ID) = profile
            ReportProgress((idx + 1) * 100 \ dvds.Count)
        Next
        TitleList = ProfilerDictionary.Values.Select(
         Function(p) New TitleID With {.ID = p.ID, .Title = p.Title}).ToArray()
    End Sub

End Class
