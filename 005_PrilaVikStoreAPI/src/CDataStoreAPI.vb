''' <summary>
''' Owns a Process object and the path of a results file. Initialize creates the process, and
''' Dispose clears the results path and then releases that process. InitializeResults builds the
''' path as folder\name.otr, e.g. C:\R and run1 give C:\R\run1.otr.
''' </summary>
Public Class CDataStoreAPI
    Implements IDisposable
    Private moEngineProcess As System.Diagnostics.Process
    Private msResultsFileName As String
    '   Not used yet for the moment
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub Initialize()
        moEngineProcess = New Process()
    End Sub
    Public Sub Dispose() Implements System.IDisposable.Dispose
        TerminateResults()
        moEngineProcess.Dispose()
    End Sub
    Public Sub InitializeResults(ByVal sResultsPath As String, ByVal sResultsName As String)
        msResultsFileName = sResultsPath + "\" + sResultsName + ".otr"
    End Sub
    Public Sub TerminateResults()
        msResultsFileName = ""
    End Sub
    Public Sub ResetCache(ByVal sUniqueId As String)
    End Sub
End Class
