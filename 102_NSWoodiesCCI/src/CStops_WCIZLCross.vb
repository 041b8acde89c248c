' An exit rule that closes a trade when the CCI crosses the zero line against the position:
' downward for longs and upward for shorts. The constructor registers the single CCI length and
' its display and optimizer settings. CalculateExit requires the entry to sit at least two CCI
' lengths into the data and computes CCI over a window starting before the entry. It then takes
' the first bar after the entry where the zero crossing occurs.
Imports System.Drawing
Imports CallaRo
Imports NSIndicators

Public Class CStops_WCIZLCross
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

        Dim strParamNames(0) As String
        strParamNames(0) = "CCI Periods"

        Dim nParamTypes(0) As enuParamType
        nParamTypes(0) = enuParamType.CCIPeriod

        Dim fParamDefault(0) As Single
        fParamDefault(0) = 14

        Dim fNumericUpDownSteps(0) As Single
        fNumericUpDownSteps(0) = 1

        Dim fNumericUpDownMaximums(0) As Single
        fNumericUpDownMaximums(0) = 100

        Dim fOptimStarts(0) As Single
        fOptimStarts(0) = 2

        Dim fOptimSteps(0) As Single
        fOptimSteps(0) = 100

        Dim fOptimStops(0) As Single
        fOptimStops(0) = 5

        Dim bParamUseOptim(0) As Boolean
        Dim bUseRoundOff(0) As Boolean
        InitializeStop(False, True, enuPriceUnit.ATR, False, True, False, 2, False)
        InitializeDescription("CCI Crossing ZL", "CCI Crossing ZL", strDescription)
        InitializeDisplaySettings(1, strPlotNames, rgbPlotColors, nLineStyle, nLineWidth)
        InitializeParameters(1, strParamNames, nParamTypes, fParamDefault)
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
        Dim lStart As Integer = Math.Max(lEntryRec + 1, nCCILen * 2)
        fHigh = oDP.ArrHigh : fLow = oDP.ArrLow : fClose = oDP.ArrClose
        ' Entries earlier than bar 2*len are skipped entirely. With length 14, an entry at bar 20
        ' gets no exit from this stop, and any accepted entry makes lStart equal entry+1.
        If lEntryRec < 2 * nCCILen Then Exit Sub
        ' Set only after both guards pass, so skipped entries stay inactive.
        tExitInfo.bActive = True
        ' Because the entry is at least 2*len, the window start is always entry-(2*len-1) and
        ' never clamped. For entry 40 and length 14 that is bar 13.
        oIndicators.indCCI(Math.Max(0, lEntryRec - (2 * nCCILen - 1)), tExitInfo.nExitBar - lEntryRec + 2 * nCCILen + 1, fHigh, fLow, fClose, nCCILen, fCCI)
        If bLong Then
            For n = lStart To tExitInfo.nExitBar
                ' Long: the previous CCI was above zero and the current CCI is zero or below. For
                ' example, 15 followed by -3 exits.
                If fCCI(n) <= 0 And fCCI(n - 1) > 0 Then
                    tExitInfo.nExitBar = n
                    tExitInfo.nSigExit = enuStops.UserDefined
                    Exit For
                End If
            Next
        Else
            For n = lStart To tExitInfo.nExitBar
                ' Short: the previous CCI was below zero and the current CCI is zero or above.
                If (fCCI(n) >= 0 And fCCI(n - 1) < 0) Then
                    tExitInfo.nExitBar = n
                    tExitInfo.nSigExit = enuStops.UserDefined
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The body is empty, so this stop adds nothing to its Stop Level plot.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

    End Sub

    ''' <summary>
    ''' Formats the CCI length with the unit label. Units outside the four cases return Nothing.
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
