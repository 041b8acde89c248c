Imports System.IO

' Runs a plug-in's plottable from the start, as its `run` command does, on bars that a test writes
' one a line as "Date,Open,High,Low,Close" (the date may carry a time of day; volume 1000).
Friend Module modPluginBars

    Friend Function RunOnBars(ByVal sProgID As String, ByVal asBars As IEnumerable(Of String), ByVal ParamArray asParams() As String) As String()
        Start.modStart.FindPlugins(StartTests.AppFolder())
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "P" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, asBars.Select(Function(s) s & ",1000"))
        Dim oOut As New StringWriter
        Start.modStart.Run(sProgID, sFile, asParams, oOut)
        Return oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ' Daily bars from 2024-01-01 on, one a line as "Open,High,Low,Close"
    Friend Function Daily(ByVal ParamArray asOHLC() As String) As IEnumerable(Of String)
        Return asOHLC.Select(Function(s, n) String.Format("{0:yyyy-MM-dd},{1}", #1/1/2024#.AddDays(n), s))
    End Function

End Module
