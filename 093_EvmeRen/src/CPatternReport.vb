' Keeps the DataSet passed to Initialize and binds it to a pattern report that GenerateReport
' shows or prints, so Initialize must run first.
Imports CallaRo

Public Class CPatternReport
    Dim mdsResults As DataSet

    Public Sub Initialize(dsResults As DataSet)
        mdsResults = dsResults
    End Sub

    Public Sub GenerateReport(bPrint As Boolean)
        Dim rpt As New CReportPatterns
        Dim sReportTitle As String = "Pattern Report"

        SetDataSources(rpt, mdsResults)
        rpt.SetParameterValue("REPORT_TITLE", sReportTitle)
        ShowReport(rpt, enuReportTypes.enuPatternReport, sReportTitle, Nothing, bPrint, True)
    End Sub
End Class
