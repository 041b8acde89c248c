' Builds an overlay indicator with one Periods parameter that forecasts closing prices through the
' indicator library. The constructor registers description, display, parameter ranges and
' optimization settings with the base class. ValidParameters rejects fewer than two periods, Plot
' draws the series, and GetEntryFilterData hands the same series back for both long and short use.
Imports CallaRo

Public Class CTimeSeriesForecast
    Inherits CIndicatorBase

    Sub New()
        MyBase.New()

        Dim sString As String = "Time Series Forecast"
        Dim asDisplayType() As String = {"Indicator"}
        Dim acDisplayColor() As Color = {Color.Green}
        ' One-element array whose only entry keeps the enum's default value.
        Dim aenuDisplayLineStyle(0) As enuLineStyle
        Dim asDisplayLineWidth() As Short = {CShort(1)}
        Dim asParamName() As String = {"Periods"}
        Dim aenuParamType() As enuParamType = {enuParamType.WholeNumber_Positive}
        Dim afDefaultValue() As Single = {14}
        Dim afMinValue() As Single = {2}
        Dim afMaxValue() As Single = {100}
        ' Optimization sweeps Periods from 2 to 22 in steps of 1, or 21 trials, inside the wider
        ' allowed range of 2 to 100.
        Dim afOptMinValue() As Single = {2}
        Dim afOptMaxValue() As Single = {22}
        Dim afOptIncValue() As Single = {1}
        Dim abOptimize() As Boolean = {True}

        ' Initialize the indicator
        InitializeIndicator(enuIndicatorType.Overlay)
        InitializeDescription("Time Series Forecast", "TSF", sString)
        InitializeDisplaySettings(1, asDisplayType, acDisplayColor, aenuDisplayLineStyle, asDisplayLineWidth)
        InitializeParameters(1, asParamName, aenuParamType, afDefaultValue)
        InitializeParameterDisplaySettings(afMinValue, afMaxValue)
        InitializeOptimization(afOptMinValue, afOptMaxValue, afOptIncValue, abOptimize)
    End Sub

    Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ValidParameters = True
        ' Matches the minimum of 2 set in afMinValue.
        If ParameterValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two."
            ValidParameters = False
        End If
    End Function

    Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim nN As Integer = ParameterValue(0)
        Dim afTSF() As Single, afClose() As Single

        afClose = oDP.ArrClose()
        With oDP
            ' The series covers every record from 0 to NumRec - 1, and nothing is drawn unless the
            ' library call returns True.
            If oIndicators.indTimeSeriesForecast(0, .NumRec - 1, nN, afClose, afTSF) Then
                ' Drawing starts at index nN, so with 14 periods and 100 records indices 14
                ' through 99 are plotted.
                oPlot.PlotFullIndicator(nN, .NumRec - 1, afTSF, manLineColor(0), LineStyle(0), LineWidth(0), afTSF, afTSF)
                oPlot.PlotFullScaleAuto(afTSF, afTSF)
            End If
        End With
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim nN As Integer = ParameterValue(0)
        Dim afIndicator() As Single, afClose() As Single

        ' Get the indicators
        afClose = oDP.ArrClose()
        With oDP
            ' The function's result is the library call's success flag.
            GetEntryFilterData = oIndicators.indTimeSeriesForecast(0, .NumRec - 1, nN, afClose, afIndicator)
        End With

        ' Save the values
        afLongIndicator = CType(afIndicator.Clone, Single())
        afShortIndicator = CType(afIndicator.Clone, Single())
        bSeperateArrays = False
    End Function
End Class
