' An exit rule that watches a short-period CCI (TCCI) against a longer-period CCI. It closes a
' trade when the TCCI crosses back through the CCI while the CCI was on the trade's side of zero.
' The constructor registers both lengths and their display and optimizer settings. CalculateExit
' computes both CCI series over the same window, sized from the longer length. It stops at the
' first bar after the entry where that crossing occurs.
Imports System.Drawing
Imports CallaRo
Imports NSIndicators

Public Class CStops_WCITCCIintoCCI
    Inherits CStopBase
    Public Sub New()
        Dim strDescription As String = "Signals an exit when price moves to the loss side of a fixed stop level."

        Dim strPlotNames(0) As String
        strPlotNames(0) = "Stop Level"

        Dim rgbPlotColors(0) As Color
        rgbPlotColors(0) = Color.Red

        Dim nLineStyle(0) As enuLineStyle
        Dim nLineWidth(0) As Short
        nLineWidth(0) = 1

        Dim strParamNames(1) As String
        strParamNames(0) = "CCI Periods"
        strParamNames(1) = "TCCI Periods"

        Dim nParamTypes(1) As enuParamType
        nParamTypes(0) = enuParamType.CCIPeriod
        ' Both lengths use the CCIPeriod parameter type. Index 0 is the longer CCI and index 1 is
        ' the shorter TCCI.
        nParamTypes(1) = enuParamType.CCIPeriod

        Dim fParamDefault(1) As Single
        fParamDefault(0) = 14
        fParamDefault(1) = 6

        Dim fNumericUpDownSteps(1) As Single
        fNumericUpDownSteps(0) = 1
        fNumericUpDownSteps(1) = 1
        Dim fNumericUpDownMaximums(1) As Single
        fNumericUpDownMaximums(0) = 100
        fNumericUpDownMaximums(1) = 100
        Dim fOptimStarts(1) As Single
        fOptimStarts(0) = 2
        fOptimStarts(1) = 2
        Dim fOptimSteps(1) As Single
        fOptimSteps(0) = 100
        fOptimSteps(1) = 100
        Dim fOptimStops(1) As Single
        fOptimStops(0) = 5
        fOptimStops(1) = 5

        Dim bParamUseOptim(1) As Boolean
        Dim bUseRoundOff(1) As Boolean
        InitializeStop(False, True, enuPriceUnit.ATR, False, True, False, 2, False)
        InitializeDescription("CCI TCCI crossing into CCI", "TCCI into CCI", strDescription)
        InitializeDisplaySettings(1, strPlotNames, rgbPlotColors, nLineStyle, nLineWidth)
        InitializeParameters(2, strParamNames, nParamTypes, fParamDefault)
        InitializeParameterDisplaySettings(fNumericUpDownSteps, fNumericUpDownMaximums, bUseRoundOff)
        InitializeOptimization(fOptimStarts, fOptimSteps, fOptimStops, bParamUseOptim)
    End Sub


    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        Dim n As Integer
        Dim fCCI() As Single
        Dim fTCCI() As Single
        Dim fClose() As Single
        Dim fHigh() As Single
        Dim fLow() As Single
        Dim nTCCILen As Integer
        Dim nCCILen As Integer

        nCCILen = Me.ParameterValue(0)
        nTCCILen = Me.ParameterValue(1)
        ' The CCI length must not be shorter than the TCCI length; otherwise no exit is set. The
        ' default values, 14 and 6, pass this check.
        If nCCILen < nTCCILen Then Exit Sub
        If nCCILen < 2 Then Exit Sub
        fHigh = oDP.ArrHigh : fLow = oDP.ArrLow : fClose = oDP.ArrClose
        ' Because nCCILen is the larger length, starting at 2*nCCILen also covers the TCCI's
        ' start-up bars.
        Dim lStart As Integer = Math.Max(lEntryRec + 1, nCCILen * 2)
        tExitInfo.bActive = True
        ' Both series share the window from 2*nCCILen-1 bars before the entry, clamped at 0, so
        ' their indexes line up bar for bar.
        oIndicators.indCCI(Math.Max(0, lEntryRec - (2 * nCCILen - 1)), tExitInfo.nExitBar - Math.Max(0, lEntryRec - (2 * nCCILen - 1)) + 1, fHigh, fLow, fClose, nCCILen, fCCI)
        oIndicators.indCCI(Math.Max(0, lEntryRec - (2 * nCCILen - 1)), tExitInfo.nExitBar - Math.Max(0, lEntryRec - (2 * nCCILen - 1)) + 1, fHigh, fLow, fClose, nTCCILen, fTCCI)
        If bLong Then
            For n = lStart To tExitInfo.nExitBar
                ' Long: the TCCI was above the CCI on the previous bar and is at or below it now,
                ' while the previous CCI was positive. For example, TCCI 120 over CCI 100, then 90
                ' under 95, exits.
                If (fTCCI(n) <= fCCI(n) And fTCCI(n - 1) > fCCI(n - 1)) And fCCI(n - 1) > 0 Then
                    tExitInfo.nExitBar = n
                    tExitInfo.nSigExit = enuStops.UserDefined
                    Exit For
                End If
            Next
        Else
            For n = lStart To tExitInfo.nExitBar
                ' Short mirrors the long test. The TCCI rises from below to at or above the CCI,
                ' while the previous CCI was negative.
                If (fTCCI(n) >= fCCI(n) And fTCCI(n - 1) < fCCI(n - 1)) And fCCI(n - 1) < 0 Then
                    tExitInfo.nExitBar = n
                    tExitInfo.nSigExit = enuStops.UserDefined
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The body is empty, so no plot values are produced.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

    End Sub

    ''' <summary>
    ''' Only the first parameter, the CCI length, appears in the text. Unlisted units return
    ''' Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Summary As String
        Get
            Dim strSummary As String
            Dim f As Single = Me.ParameterValue(0)
            Select Case Me.Unit
                Case enuPriceUnit.Points
                    strSummary = "Sample stop with a stop of " & Format(f) & " points."
                Case enuPriceUnit.Percentage
                    strSummary = "Sample Stop with a stop of " & Format(f) & " percent."
                Case enuPriceUnit.ATR
                    strSummary = "Sample Stop with a stop of " & Format(f) & " ATR."
                Case enuPriceUnit.Pips
                    strSummary = "Sample Stop with a stop of " & Format(f) & " PIP."
            End Select
            Return strSummary      'a short summary of what the stop is to do for the optimizer status window... 
        End Get
    End Property

End Class
