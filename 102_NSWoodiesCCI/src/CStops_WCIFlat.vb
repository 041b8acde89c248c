' An exit rule for open trades that fires when the Commodity Channel Index goes flat. The
' constructor registers one plot, three parameters and their optimizer ranges with the CStopBase
' initializers. CalculateExit computes CCI over a window reaching back before the entry. It then
' takes the rolling highest and lowest CCI over the Duration bars. It scans forward for the first
' bar where that range is narrower than Cushion. Summary builds the status text from the first
' parameter and the stop's unit.
Imports System.Drawing
Imports CallaRo
Imports NSIndicators

Public Class CStops_WCIFlat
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

        ' Parameter order matters: CalculateExit reads index 0 as the CCI length, 1 as the rolling
        ' window length and 2 as the minimum CCI range.
        Dim strParamNames(2) As String
        strParamNames(0) = "CCI Periods"
        strParamNames(1) = "Duration"
        strParamNames(2) = "Cushion"

        Dim nParamTypes(2) As enuParamType
        nParamTypes(0) = enuParamType.CCIPeriod
        nParamTypes(1) = enuParamType.Other
        nParamTypes(2) = enuParamType.Other

        Dim fParamDefault(2) As Single
        fParamDefault(0) = 14
        fParamDefault(1) = 5
        fParamDefault(2) = 5

        Dim fNumericUpDownSteps(2) As Single
        fNumericUpDownSteps(0) = 1
        fNumericUpDownSteps(1) = 1
        fNumericUpDownSteps(2) = 1
        Dim fNumericUpDownMaximums(2) As Single
        fNumericUpDownMaximums(0) = 100
        fNumericUpDownMaximums(1) = 100
        fNumericUpDownMaximums(2) = 100
        Dim fOptimStarts(2) As Single
        fOptimStarts(0) = 2
        fOptimStarts(1) = 2
        fOptimStarts(2) = 2
        Dim fOptimSteps(2) As Single
        fOptimSteps(0) = 100
        fOptimSteps(1) = 100
        fOptimSteps(2) = 100
        Dim fOptimStops(2) As Single
        fOptimStops(0) = 5
        fOptimStops(1) = 5
        fOptimStops(2) = 5

        Dim bParamUseOptim(2) As Boolean
        Dim bUseRoundOff(2) As Boolean
        InitializeStop(False, True, enuPriceUnit.ATR, False, True, False, 2, False)
        InitializeDescription("CCI Flat", "CCI Flat", strDescription)
        InitializeDisplaySettings(1, strPlotNames, rgbPlotColors, nLineStyle, nLineWidth)
        ' The count of 3 must match the length of every parameter array passed here and to the two
        ' calls below.
        InitializeParameters(3, strParamNames, nParamTypes, fParamDefault)
        InitializeParameterDisplaySettings(fNumericUpDownSteps, fNumericUpDownMaximums, bUseRoundOff)
        InitializeOptimization(fOptimStarts, fOptimSteps, fOptimStops, bParamUseOptim)
    End Sub

    ''' <summary>
    ''' On input tExitInfo.nExitBar is the last bar to scan. On a signal it is overwritten with the
    ''' exit bar; with no signal it is left unchanged.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)

        ' A zero or negative window would size the high and low arrays below zero, so the method
        ' exits before they are used.
        Dim nCount As Integer = Me.ParameterValue(1)
        If nCount < 1 Then Exit Sub
        Dim fCCIHigh(nCount - 1) As Single
        Dim fCCILow(nCount - 1) As Single
        Dim fCushion As Single
        Dim fCCI() As Single
        Dim n As Integer
        Dim nCCILen As Integer
        fCushion = Me.ParameterValue(2)
        nCCILen = Me.ParameterValue(0)
        If nCCILen < 2 Then Exit Sub
        ' The first bar that may signal is after the entry and after two full CCI lengths. For
        ' example, entry 10 and length 14 give Max(11, 28) = 28.
        Dim lStart As Integer = Math.Max(lEntryRec + 1, nCCILen * 2)
        Dim fHigh() As Single = oDP.ArrHigh
        Dim fLow() As Single = oDP.ArrLow
        Dim fClose() As Single = oDP.ArrClose
        ' The CCI window starts 2*len-1 bars before the entry, clamped at 0. For entry 40 and
        ' length 14 it starts at bar 13 and runs through nExitBar.
        If oIndicators.indCCI(Math.Max(0, lEntryRec - (2 * nCCILen - 1)), tExitInfo.nExitBar - Math.Max(0, lEntryRec - (2 * nCCILen - 1)) + 1, fHigh, fLow, fClose, nCCILen, fCCI) = False Then Exit Sub
        ' The highest and lowest CCI over each nCount-bar span are taken from the entry bar
        ' onward. Any failing indicator call leaves the exit inactive.
        If oIndicators.indHighestHigh(lEntryRec, tExitInfo.nExitBar - lEntryRec + 1, fCCI, nCount, fCCIHigh) = False Then Exit Sub
        If oIndicators.indLowestLow(lEntryRec, tExitInfo.nExitBar - lEntryRec + 1, fCCI, nCount, fCCILow) = False Then Exit Sub
        ' There must be at least a full Duration window of bars after the entry, or no exit is
        ' set.
        If tExitInfo.nExitBar < lEntryRec + nCount Then Exit Sub
        tExitInfo.bActive = True
        ' Scanning starts nCount bars past lStart. With lStart 28 and Duration 5, the first bar
        ' checked is 33.
        For n = lStart + nCount To tExitInfo.nExitBar
            ' With a rolling high of 120, a low of 117 and Cushion 5, the range is 3, which is
            ' below 5, so this bar becomes the exit.
            If fCCIHigh(n) - fCCILow(n) < fCushion Then
                tExitInfo.nExitBar = n
                tExitInfo.nSigExit = enuStops.UserDefined
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The body is empty, so this stop produces no values for its Stop Level plot.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)


    End Sub

    ''' <summary>
    ''' Only the four listed units produce text. For any other Unit value, strSummary stays Nothing
    ''' and Nothing is returned.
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
