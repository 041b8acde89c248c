' Defines an exit stop that ends a trade at the first bar where the close crosses a Fibonacci
' moving average: above it for longs, below it for shorts. The constructor registers one period
' parameter with the stop base. CalculateExit fetches the average through GetMovingAvg and scans
' bars from entry. A crossing bar replaces the exit bar in the shared exit record. Plot draws
' nothing, and Summary returns the short label.
Imports System.Drawing
Imports CallaRo

Public Class CFibonacciMATargetStop
    Inherits CStopBase


    Public Sub New()
        Dim sLongDescription As String = ("Signals an exit for the Fibonacci Moving Average profit target stop")
        Dim asLineNames() As String = New String(-1) {}
        Dim amLineColor() As Color = New Color(-1) {}
        Dim amLineStyle() As enuLineStyle = New enuLineStyle(-1) {}
        Dim amLineWidth() As Short = New Short(-1) {}
        Dim asParameterNames() As String = {"Periods"}
        Dim amParameterType() As enuParamType = {enuParamType.Period_Max}
        Dim amParamValue() As Single = {5}
        Dim amParamNumSteps() As Single = {2}
        Dim amParamStepSize() As Single = {100}
        Dim amParamDefaultNumSteps() As Single = {2}
        Dim amParamDefaultStepSize() As Single = {34}
        Dim amParamMinimumStepSize() As Single = {4}
        Dim abParamOrder(0) As Boolean
        Dim abParamDisplayFlag(0) As Boolean
        Dim bLong As Boolean, bUseExitOnClose As Boolean

        bLong = False
        bUseExitOnClose = True

        ' Registered as a short-side stop that uses exit-on-close, with percent price units and
        ' entry-relative calculation; the other flags are passed as False.
        MyBase.InitializeStop(bLong, bUseExitOnClose, CallaRo.enuPriceUnit.Percent, False, False, False, CallaRo.INorriVo.enuEntryCalcOptions.FromEntry, False)

        MyBase.InitializeDescription("Fibonacci Moving Average Profit Target Stop", "FMAPT Stop", sLongDescription, "FMAPT")
        MyBase.InitializeDisplaySettings(asLineNames.Length, asLineNames, amLineColor, amLineStyle, amLineWidth)
        ' The parameter count comes from the names array, so every parallel parameter array must
        ' hold exactly one entry per name.
        MyBase.InitializeParameters(asParameterNames.Length, asParameterNames, amParameterType, amParamValue)
        MyBase.InitializeParameterDisplaySettings(amParamDefaultNumSteps, amParamDefaultStepSize, abParamDisplayFlag)
        MyBase.InitializeOptimization(amParamNumSteps, amParamStepSize, amParamMinimumStepSize, abParamOrder)
    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryPrice As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        Dim nPeriods As Integer
        Dim nCurRec As Integer
        Dim afClose() As Single
        Dim afMovAvg() As Single = Nothing

        ' CInt rounds the stored Single to a whole period count, for example 5.
        nPeriods = CInt(Me.ParameterValue(0)) 'get first indicator period

        ' Without more records than periods, or with no positive entry bar, tExitInfo is left
        ' untouched, including bActive.
        If oDP.NumRec <= nPeriods Then Exit Sub
        If lEntryRec <= 0 Then Exit Sub

        afClose = oDP.ArrClose
        GetMovingAvg(oDP, nPeriods, afMovAvg)

        ' Bars before nPeriods have no full average, so the scan starts no earlier than the
        ' period: with Periods 5 and entry at bar 2, the first bar checked is 5.
        If lEntryRec < nPeriods Then lEntryRec = nPeriods

        ' The exit is marked active even when no crossing is found in the loops below.
        tExitInfo.bActive = True
        If bLong Then
            ' The loop ends at the exit bar already in tExitInfo, so this stop can only pull the
            ' exit earlier or leave it unchanged; the first close above the average wins.
            For nCurRec = lEntryRec To tExitInfo.nExitBar
                If afClose(nCurRec) > afMovAvg(nCurRec) Then
                    ' Exit Signal
                    tExitInfo.nExitBar = nCurRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                    Exit Sub
                End If
            Next
        Else
            ' Mirror of the long case: the first close below the average sets the exit, and Exit
            ' For also ends the Sub because nothing follows the loop.
            For nCurRec = lEntryRec To tExitInfo.nExitBar
                If afClose(nCurRec) < afMovAvg(nCurRec) Then
                    ' Exit Signal
                    tExitInfo.nExitBar = nCurRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                    Exit For
                End If
            Next
        End If

    End Sub

    Private Shared Sub GetMovingAvg(ByVal oDP As CallaRo.CNSDPBase, ByVal nParam As Integer, ByRef afMovAvg() As Single)

        Dim oCalc As CCalculationsBase

        ' CType throws InvalidCastException unless the provider is a COTDPBase; the long-term
        ' Fibonacci average is requested with the arguments {period, 4}.
        oCalc = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.Fibb_Moving_Average, enuTerm.LTerm, New Single() {nParam, 4})

        ' Only the first Single array of the calculation is used, indexed by bar in the same way
        ' as the close array.
        afMovAvg = oCalc.ArraySingleData(0)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "FMAPT Stop"
        End Get
    End Property
End Class
