' An exit rule, the "hook from extreme", that closes a trade when the CCI turns sharply back from
' an extreme level. The constructor registers the CCI length, the Extreme threshold and the
' Magnitude of the turn, along with their display and optimizer settings. CalculateExit computes
' CCI from shortly before the entry through the last scanned bar. It stops at the first bar whose
' drop, or rise for shorts, from the previous bar meets Magnitude while the previous bar was
' beyond the extreme.
Imports System.Drawing
Imports CallaRo
Imports NSIndicators

Public Class CStops_WCIHFEStop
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

        Dim strParamNames(2) As String
        strParamNames(0) = "CCI Periods"
        ' Extreme is used as a positive level: the long test compares against +Extreme and the
        ' short test against -Extreme.
        strParamNames(1) = "Extreme"
        strParamNames(2) = "Magnitude"

        Dim nParamTypes(2) As enuParamType
        nParamTypes(0) = enuParamType.CCIPeriod
        nParamTypes(1) = enuParamType.Other
        nParamTypes(2) = enuParamType.Other

        Dim fParamDefault(2) As Single
        fParamDefault(0) = 14
        fParamDefault(1) = 200
        fParamDefault(2) = 10

        Dim fNumericUpDownSteps(2) As Single
        fNumericUpDownSteps(0) = 1
        ' The spin control for Extreme moves in steps of 50 up to 200.
        fNumericUpDownSteps(1) = 50
        fNumericUpDownSteps(2) = 1
        Dim fNumericUpDownMaximums(2) As Single
        fNumericUpDownMaximums(0) = 100
        fNumericUpDownMaximums(1) = 200
        fNumericUpDownMaximums(2) = 100
        Dim fOptimStarts(2) As Single
        fOptimStarts(0) = 2
        fOptimStarts(1) = 50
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
        InitializeDescription("CCI HFE Stop", "CCI Hook from Extreme", strDescription)
        InitializeDisplaySettings(1, strPlotNames, rgbPlotColors, nLineStyle, nLineWidth)
        InitializeParameters(3, strParamNames, nParamTypes, fParamDefault)
        InitializeParameterDisplaySettings(fNumericUpDownSteps, fNumericUpDownMaximums, bUseRoundOff)
        InitializeOptimization(fOptimStarts, fOptimSteps, fOptimStops, bParamUseOptim)
    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)

        Dim n As Integer
        Dim fCCI() As Single
        Dim fClose() As Single
        Dim fHigh() As Single
        Dim fLow() As Single


        ' A CCI length below 2 disables the stop before bActive is set.
        Dim nCCILen As Integer = Me.ParameterValue(0)
        If nCCILen < 2 Then Exit Sub
        Dim fExtreme As Single = Me.ParameterValue(1)
        Dim fMagnitude As Single = Me.ParameterValue(2)
        fHigh = oDP.ArrHigh : fLow = oDP.ArrLow : fClose = oDP.ArrClose
        ' The exit is marked active before any bar is tested, so it stays active even when no bar
        ' triggers.
        tExitInfo.bActive = True
        ' lStart is at least entry+1 and at least 2*len. This keeps n-1 at or after the entry, or
        ' past the first full CCI span.
        Dim lStart As Integer = Math.Max(lEntryRec + 1, nCCILen * 2)
        ' The CCI window begins 2*len-1 bars before the entry, clamped at bar 0, and ends at the
        ' current nExitBar.
        oIndicators.indCCI(Math.Max(0, lEntryRec - (2 * nCCILen - 1)), tExitInfo.nExitBar - Math.Max(0, lEntryRec - (2 * nCCILen - 1)) + 1, fHigh, fLow, fClose, nCCILen, fCCI)
        If bLong Then
            For n = lStart To tExitInfo.nExitBar
                ' Long exit: the previous CCI was above Extreme and the current CCI fell by at
                ' least Magnitude. For example, with previous 230, current 215, Extreme 200 and
                ' Magnitude 10, 215 <= 220 holds, so the trade exits.
                If fCCI(n) <= fCCI(n - 1) - fMagnitude And fCCI(n - 1) > fExtreme Then
                    tExitInfo.nExitBar = n
                    tExitInfo.nSigExit = enuStops.UserDefined
                    Exit For
                End If
            Next
        Else
            For n = lStart To tExitInfo.nExitBar
                ' Short exit mirrors the long test. With previous -230, current -215, Extreme 200
                ' and Magnitude 10, -215 >= -220 and -230 < -200 both hold, so the trade exits.
                If (fCCI(n) >= fCCI(n - 1) + fMagnitude And fCCI(n - 1) < -fExtreme) Then
                    tExitInfo.nExitBar = n
                    tExitInfo.nSigExit = enuStops.UserDefined
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The body is empty, so no plot values are produced for this stop.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

    End Sub

    ''' <summary>
    ''' The text uses only the CCI length, ParameterValue(0), labelled with the stop's unit.
    ''' Unlisted units return Nothing.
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
