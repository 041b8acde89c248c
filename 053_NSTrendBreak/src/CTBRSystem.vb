Imports System.Drawing
Imports CallaRo
''' <summary>
''' Reversal system that always holds one side and flips between buy and sell when the close crosses
''' the trend break line from CTBIndicator.
''' </summary>
Public Class CTBRSystem
    Inherits CSystemBase

    '===========================================================================
    Sub New()
        ' Both directions are needed because every signal after the first reverses the previous
        ' one.
        Call MyBase.InitializeSystem(enuSystemClass.BothDirections)

        '=========================================================================
        '    Here you will initialize your trading system:
        '-------------------------------------------------------------------------
        '           * initialize general description
        '           * define number of parameters and corresponding paramater names in this system
        '           * enter default values for parameters
        '           * decide which parameters are optimizable and how
        '=========================================================================

        '------------------------------------------------------------
        '   Initialize General Description
        '------------------------------------------------------------
        Dim sDesc As String
        sDesc = "The Trend Break Reversal system genrates signals, if the price is above/below the trend line determined by a specified look back period when trending down/up"
        Call MyBase.InitializeDescription("TBR system", "TBR", sDesc)

        '------------------------------------------------------------
        '   Initialize Display Settings
        '------------------------------------------------------------
        Dim anLineColor(0) As Color
        Dim anLineStyle(0) As enuLineStyle

        anLineColor(0) = Color.DarkRed

        ' One plotted line in dark red, with its style left at the enum's default value.
        Call MyBase.InitializeDisplaySettings(1, Nothing, anLineColor, anLineStyle, Nothing)


        '------------------------------------------------------------
        '   Initialize Parameters
        '------------------------------------------------------------
        Dim asParamName(0) As String
        Dim aiParamType(0) As enuParamType
        Dim afParamValue(0) As Single

        asParamName(0) = "Look back Period"
        aiParamType(0) = enuParamType.IntegerNumber

        ' The look back defaults to 3 bars, and that many records are skipped before the first
        ' signal.
        afParamValue(0) = 3
        Call MyBase.InitializeParameters(1, asParamName, aiParamType, afParamValue)

        '------------------------------------------------------------
        '   Initialize Optimization Settings
        '------------------------------------------------------------
        Dim alOptimStartValue(0) As Single
        Dim alOptimStopValue(0) As Single
        Dim alOptimStepValue(0) As Single
        Dim abOptimBool(0) As Boolean

        alOptimStartValue(0) = 1
        alOptimStopValue(0) = 30
        alOptimStepValue(0) = 1
        abOptimBool(0) = False

        Call MyBase.InitializeOptimization(alOptimStartValue, alOptimStopValue, alOptimStepValue, abOptimBool)

    End Sub


    '=================================================================================
    Public Overrides Function WarmupPeriod(ByRef afMaxParm As Single()) As Integer
        '-------------------------------------------------------------------------
        'This function should return the number of records that are required to
        'create valid signals.
        'computes the number of records required given these periods
        'use MyBase.Params to identify which parameters apply
        '=================================================================================

        Return afMaxParm(0)

    End Function

    '=================================================================================
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        '-------------------------------------------------------------------------------------------------------------------------
        'this function gives OptionTrader the opportunity to requery the current parameter values
        'and then create signals for the trading system
        'do not use CNSDP to get data, only use CNSDPBase and its derivatives
        'do not use CIndicatorLib to get data, only use CIndicatorLibBase and its derivatives
        '=================================================================================

        Call RunSignals(lStartRec, lEndRec - lStartRec + 1, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    '=================================================================================
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        '-------------------------------------------------------------------------
        'OptionTrader will call the CreatePlot procedure if the system has defined
        'custom indicators that could not be captured in the signals alone.
        ' (For instance spread charts that Create the spread chart for plotting purposes)
        ' It is here where the custom charts are ceated and displayed
        '=================================================================================
        Call RunSignals(0, oDP.NumRec, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, _
                        ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        ' Runsignal procedure performs the signal creation and plots the custom charts

        Dim oTBIndicator As CTBIndicator
        Dim alTBIndicator As Single()
        Dim lStart As Integer, lEnd As Integer
        Dim lRec As Integer
        Dim lSignal As Integer

        ' A fresh indicator per run, since it keeps its working arrays in fields.
        oTBIndicator = New CTBIndicator()

        ' The look back must leave at least one bar after the warm up, because the indicator reads
        ' the bar just before it. For example, a look back of 3 with 3 records gives nothing.
        If Me.mafParamValue(0) >= lNumRec Then Exit Sub
        ' Record numbers are absolute. With lStartRec 100 and a look back of 3, signals run from
        ' record 103 to 100 + lNumRec - 1.
        lStart = lStartRec + CInt(Me.mafParamValue(0))
        lEnd = lStartRec + lNumRec - 1

        ' The cast requires the data object to be a CNSDPBase. The line is indexed by absolute
        ' record, so alTBIndicator(lRec) matches oDP.Close(lRec).
        If Not oTBIndicator.indTBIndicator(lStartRec, lNumRec, CType(oDP, CNSDPBase), Me.mafParamValue(0), alTBIndicator) Then Exit Sub

        For lRec = lStart To lEnd
            ' Both tests use the signal read here, and a close cannot be both above and below the
            ' line, so at most one signal is added per bar.
            lSignal = oSignals.LastSignal
            ' With no prior signal, the first cross in either direction opens a position; after
            ' that only the opposite cross reverses it.
            If (lSignal = enuSignals.Sell Or lSignal = enuSignals.NoSignal) _
               And (oDP.Close(lRec) > alTBIndicator(lRec)) Then
                oSignals.AddSignal(enuSignals.Buy, lRec)
            End If

            If (lSignal = enuSignals.Buy Or lSignal = enuSignals.NoSignal) _
               And (oDP.Close(lRec) < alTBIndicator(lRec)) Then
                oSignals.AddSignal(enuSignals.Sell, lRec)
            End If
        Next lRec
        If bPlot Then
            ' Plotting starts at lStart, past the seed value at lStart - 1.
            oPlot.PlotPriceIndicator(lStart, lEnd, alTBIndicator, Me.manLineColor(0), Me.manLineStyle(0), 1)
        End If

    End Sub

    '=================================================================================

End Class
