' An exit rule that trails the CCI's best level since entry and closes the trade once the CCI
' pulls back from it by a set Magnitude. The constructor registers two parameters, the CCI length
' and the Magnitude, along with their display and optimizer ranges. CalculateExit computes CCI
' over a window that starts before the entry, seeds a running peak (long) or trough (short) with
' the entry bar's CCI, and then walks forward bar by bar. Each bar either triggers the exit or
' updates the running extreme.
Imports System.Drawing
Imports CallaRo
Imports NSIndicators

Public Class CStops_WCIHook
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
        strParamNames(1) = "Magnitude"

        Dim nParamTypes(1) As enuParamType
        nParamTypes(0) = enuParamType.CCIPeriod
        nParamTypes(1) = enuParamType.Other

        Dim fParamDefault(1) As Single
        fParamDefault(0) = 14
        fParamDefault(1) = 10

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
        InitializeDescription("CCI Hook", "CCI Hook", strDescription)
        InitializeDisplaySettings(1, strPlotNames, rgbPlotColors, nLineStyle, nLineWidth)
        InitializeParameters(2, strParamNames, nParamTypes, fParamDefault)
        InitializeParameterDisplaySettings(fNumericUpDownSteps, fNumericUpDownMaximums, bUseRoundOff)
        InitializeOptimization(fOptimStarts, fOptimSteps, fOptimStops, bParamUseOptim)
    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)

        Dim n As Integer
        Dim fCCI() As Single
        Dim fClose() As Single
        Dim fHigh() As Single
        Dim fLow() As Single


        ' A CCI length below 2 leaves the exit inactive.
        Dim nCCILen As Integer = Me.ParameterValue(0)
        If nCCILen < 2 Then Exit Sub
        Dim fMagnitude As Single = Me.ParameterValue(1)
        fHigh = oDP.ArrHigh : fLow = oDP.ArrLow : fClose = oDP.ArrClose
        ' Set before scanning, so the exit is active whether or not a bar triggers.
        tExitInfo.bActive = True
        ' Bars between the entry and lStart are never tested and never raise the running peak or
        ' trough.
        Dim lStart As Integer = Math.Max(lEntryRec + 1, nCCILen * 2)
        ' The CCI is computed from 2*len-1 bars before the entry, clamped at 0, through nExitBar.
        ' This makes the value at lEntryRec available for seeding.
        oIndicators.indCCI(Math.Max(0, lEntryRec - (2 * nCCILen - 1)), tExitInfo.nExitBar - Math.Max(0, lEntryRec - (2 * nCCILen - 1)) + 1, fHigh, fLow, fClose, nCCILen, fCCI)
        Dim fHigherHigh As Single
        Dim fLowerLow As Single
        ' Both running extremes start at the entry bar's CCI value.
        fHigherHigh = fCCI(lEntryRec)
        fLowerLow = fCCI(lEntryRec)
        If bLong Then
            For n = lStart To tExitInfo.nExitBar
                ' Long: exit once CCI is Magnitude below the highest CCI seen. For example, with
                ' an entry CCI of 50 rising to 80 and Magnitude 10, a later reading of 69 is at or
                ' below 70 and exits.
                If fCCI(n) <= fHigherHigh - fMagnitude Then
                    tExitInfo.nExitBar = n
                    tExitInfo.nSigExit = enuStops.UserDefined
                    Exit For
                Else
                    ' The peak is raised only on bars that did not trigger, so the test always
                    ' compares against extremes from earlier bars.
                    If fCCI(n) > fHigherHigh Then fHigherHigh = fCCI(n)
                End If
            Next
        Else
            For n = lStart To tExitInfo.nExitBar
                ' Short: with a trough of -80 and Magnitude 10, a reading of -70 or higher exits.
                ' Lower readings move the trough down.
                If fCCI(n) >= fLowerLow + fMagnitude Then
                    tExitInfo.nExitBar = n
                    tExitInfo.nSigExit = enuStops.UserDefined
                    Exit For
                Else
                    If fCCI(n) < fLowerLow Then fLowerLow = fCCI(n)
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
    ''' Reports the CCI length with the unit label. Any unit outside the four cases returns Nothing.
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
