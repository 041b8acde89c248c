Imports System.IO
Imports Xunit

' Runs a plug-in's plottable from the start, as its `run` command does, on bars that a test writes
' one a line as "Date,Open,High,Low,Close" (the date may carry a time of day; volume 1000).
Friend Module modPluginBars

    Friend Function RunOnBars(ByVal sProgID As String, ByVal asBars As IEnumerable(Of String), ByVal ParamArray asParams() As String) As String()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "P" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, asBars.Select(Function(s) s & ",1000"))
        Return StartTests.RunFile(sProgID, sFile, asParams)
    End Function

    ' An indicator's values per bar for the long and the short side, as the platform takes them for
    ' filters and systems (GetEntryFilterData), created and given the bars as the start does
    Friend Function FilterOnBars(ByVal sProgID As String, ByVal asBars As IEnumerable(Of String), ByVal ParamArray afParams() As Single) As Single()()
        StartTests.FindPlugins()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "P" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, asBars.Select(Function(s) s & ",1000"))
        Dim oMgr As New Start.CBarFileDPMgr(Path.GetTempPath())
        CallaRo.modMain.goIOTDPMgr = oMgr
        Dim oIndicator As CallaRo.CIndicatorBase = CType(Start.modStart.CreateObject(sProgID), CallaRo.CIndicatorBase)
        For n As Integer = 0 To afParams.Length - 1
            oIndicator.ParameterValue(n) = afParams(n)
        Next
        Dim afLong() As Single = Nothing, afShort() As Single = Nothing
        Assert.True(oIndicator.GetEntryFilterData(oMgr.LoadBarFile(sFile), New GartaRa.CIndicatorLib, afLong, afShort, False))
        Return {afLong, afShort}
    End Function

    ' Daily bars from 2024-01-01 on, one a line as "Open,High,Low,Close"
    Friend Function Daily(ByVal ParamArray asOHLC() As String) As IEnumerable(Of String)
        Return asOHLC.Select(Function(s, n) String.Format("{0:yyyy-MM-dd},{1}", #1/1/2024#.AddDays(n), s))
    End Function

End Module
