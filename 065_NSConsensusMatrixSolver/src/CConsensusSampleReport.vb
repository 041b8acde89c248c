Imports CallaRo
Imports CallaRo.modLocalize
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' The report of the samples that fall in the bins of a probe's inputs (CMatrix.DisplaySampleReport): each sample's
''' symbol, date, target date and target. It was in no folder and is written for this project from its caller; it is
''' shown in the reports window of 093 (EvmeRen.frmReport), as 093's reports of a data set are.
''' </summary>
Public Class CConsensusSampleReport
    Private msUniqueID As String
    Private mdsSamples As DataSet

    Public Sub Initialize(ByVal sUniqueID As String, ByVal dsSamples As DataSet)
        msUniqueID = sUniqueID
        mdsSamples = dsSamples
    End Sub

    ''' <summary>
    ''' Prints the report, or opens it (modal: the caller disposes the samples after).
    ''' </summary>
    Public Sub GenerateReport(ByVal bPrint As Boolean)
        Dim rpt As New ReportDocument
        Dim sReportTitle As String = TL("Consensus Sample Report")

        rpt.SetDataSource(mdsSamples)
        rpt.SetParameterValue("REPORT_TITLE", sReportTitle)
        rpt.SetParameterValue("BLOCK", msUniqueID)
        ShowConsensusReport(rpt, sReportTitle, bPrint)
    End Sub

    Friend Shared Sub ShowConsensusReport(ByVal rpt As ReportDocument, ByVal sReportTitle As String, ByVal bPrint As Boolean)
        Dim ofrmReport As EvmeRen.frmReport

        If bPrint Then
            rpt.PrintToPrinter(1, False, 0, 0)
            Exit Sub
        End If
        ofrmReport = New EvmeRen.frmReport
        ofrmReport.Initialize(enuReportTypes.enuConsensusReport, rpt, sReportTitle, Nothing)
        ofrmReport.ShowDialog()
        ofrmReport.Dispose()
    End Sub
End Class
