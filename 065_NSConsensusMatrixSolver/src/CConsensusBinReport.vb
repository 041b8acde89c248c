Imports CallaRo.modLocalize
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' The report of one bin of one input (CMatrix.DisplayBinReport): the bin's statistics, then its samples (symbol,
''' date, target date, target). It was in no folder and is written for this project from its caller; it is shown as
''' CConsensusSampleReport is.
''' </summary>
Public Class CConsensusBinReport
    Private msUniqueID As String
    Private msVariable As String
    Private msCondition As String
    Private msBin As String
    Private mnNumSamples As Integer
    Private mafStats() As Single
    Private mdsSamples As DataSet

    Public Sub Initialize(ByVal sUniqueID As String, ByVal sVariable As String, ByVal sCondition As String, ByVal sBin As String, _
    ByVal nNumSamples As Integer, ByVal fAvgTarget As Single, ByVal fMaxTarget As Single, ByVal fMinTarget As Single, _
    ByVal fUpperQuartile As Single, ByVal fLowerQuartile As Single, ByVal fStDeviation As Single, ByVal dsSamples As DataSet)
        msUniqueID = sUniqueID
        msVariable = sVariable
        msCondition = sCondition
        msBin = sBin
        mnNumSamples = nNumSamples
        mafStats = New Single() {fAvgTarget, fMaxTarget, fMinTarget, fUpperQuartile, fLowerQuartile, fStDeviation}
        mdsSamples = dsSamples
    End Sub

    Public Sub GenerateReport(ByVal bPrint As Boolean)
        Dim rpt As New ReportDocument
        Dim sReportTitle As String = TL("Consensus Bin Report")
        Dim asStats() As String = {"AVG_TARGET", "MAX_TARGET", "MIN_TARGET", "UPPER_QUARTILE", "LOWER_QUARTILE", "ST_DEVIATION"}
        Dim n As Integer

        rpt.SetDataSource(mdsSamples)
        rpt.SetParameterValue("REPORT_TITLE", sReportTitle)
        rpt.SetParameterValue("BLOCK", msUniqueID)
        rpt.SetParameterValue("VARIABLE", msVariable)
        rpt.SetParameterValue("CONDITION", msCondition)
        rpt.SetParameterValue("BIN", msBin)
        rpt.SetParameterValue("SAMPLES", mnNumSamples)
        For n = 0 To asStats.Length - 1
            rpt.SetParameterValue(asStats(n), mafStats(n))
        Next n
        CConsensusSampleReport.ShowConsensusReport(rpt, sReportTitle, bPrint)
    End Sub
End Class
