' Plots twelve exponential moving averages of the closing price as one price indicator: six short
' periods (3 to 15) and six long periods (30 to 60). The constructor registers twelve display
' lines, with blue for the short group and red for the long group. Plot computes every average
' through the indicator library before drawing any of them. It then draws the lines in the same
' order as the labels, so each line picks up its own label, colour, style and width. The indicator
' gives no entry-filter data and reports no timeframe, market vision or heatmap support.
Imports System.Drawing
Imports CallaRo

#Region "Class: CGMMAInd"
''' -----------------------------------------------------------------------------
''' Class:	CGMMAInd
''' ----------------------------------------------------------------------------- 
Public Class CGMMAInd
    Inherits CIndicatorBase

    ''' <summary>
    ''' All twelve averages are calculated before the first line is drawn, so a failed calculation
    ''' leaves the chart with no partial set of lines; only the order of the plot calls decides
    ''' which display slot each average gets.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Dim adAvg3() As Single
        Dim adAvg5() As Single
        Dim adAvg8() As Single
        Dim adAvg10() As Single
        Dim adAvg12() As Single
        Dim adAvg15() As Single

        Dim adAvg30() As Single
        Dim adAvg35() As Single
        Dim adAvg40() As Single
        Dim adAvg45() As Single
        Dim adAvg50() As Single
        Dim adAvg60() As Single

        ' calculate the moving average of the closing price.
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 60, adAvg60) Then Exit Sub
        ' The 60-period average is calculated first but drawn last; each call fills its own array
        ' from ArrClose, so the calculation order does not affect the output.
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 3, adAvg3) Then Exit Sub
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 5, adAvg5) Then Exit Sub

        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 8, adAvg8) Then Exit Sub
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 10, adAvg10) Then Exit Sub
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 12, adAvg12) Then Exit Sub

        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 15, adAvg15) Then Exit Sub
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 30, adAvg30) Then Exit Sub
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 35, adAvg35) Then Exit Sub

        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 40, adAvg40) Then Exit Sub
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 45, adAvg45) Then Exit Sub
        If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, 50, adAvg50) Then Exit Sub

        ' draw the lines out. 
        ' This plot functions are required to be called IN ORDER.
        ' The system will call the first entry (1st plot function call) as the first line.

        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg3, manLineColor(0), manLineStyle(0), manLineWidth(0))
        ' Slot index k here must match position k in sLineTexts and avColors from New: slot 1 is
        ' the 5-period line labelled "Exp-5".
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg5, manLineColor(1), manLineStyle(1), manLineWidth(1))
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg8, manLineColor(2), manLineStyle(2), manLineWidth(2))

        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg10, manLineColor(3), manLineStyle(3), manLineWidth(3))
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg12, manLineColor(4), manLineStyle(4), manLineWidth(4))
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg15, manLineColor(5), manLineStyle(5), manLineWidth(5))

        ' Slot 6 is the first of the long group, which New colours red, so the 30-period line is
        ' the first red line.
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg30, manLineColor(6), manLineStyle(6), manLineWidth(6))
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg35, manLineColor(7), manLineStyle(7), manLineWidth(7))
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg40, manLineColor(8), manLineStyle(8), manLineWidth(8))

        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg45, manLineColor(9), manLineStyle(9), manLineWidth(9))
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg50, manLineColor(10), manLineStyle(10), manLineWidth(10))
        ' The 60-period line takes the last slot, 11, which matches the last label "Exp-60" and
        ' the upper bound of the twelve-element display arrays.
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, adAvg60, manLineColor(11), manLineStyle(11), manLineWidth(11))

    End Sub

    ''' <summary>
    ''' Always returns False and never assigns the ByRef arrays or flag, so callers get no long or
    ''' short filter data from this indicator.
    ''' </summary>
    Public Overrides Function GetEntryFilterData( _
           ByVal oDP As CNSDPBase, _
           ByVal oIndicators As CIndicatorLibBase, _
           ByRef afLongIndicator() As Single, _
           ByRef afShortIndicator() As Single, _
           ByRef bSeperateArrays As Boolean _
           ) As Boolean

        GetEntryFilterData = False

    End Function

    Public Sub New()

        ' The label order sets the slot order that Plot must follow; adding or removing a line
        ' means changing this array, avColors, aLineStyle, the count passed to
        ' InitializeDisplaySettings and the Plot calls together.
        Dim sLineTexts() As String = {"Exp-3", "Exp-5", "Exp-8", "Exp-10", _
                                        "Exp-12", "Exp-15", "Exp-30", "Exp-35", _
                                        "Exp-40", "Exp-45", "Exp-50", "Exp-60"}

        Dim avColors() As Color = {Color.Blue, Color.Blue, Color.Blue, Color.Blue, _
                                        Color.Blue, Color.Blue, Color.Red, Color.Red, _
                                        Color.Red, Color.Red, Color.Red, Color.Red}

        ' Upper bound 11 gives twelve elements, all left at the default enuLineStyle value.
        Dim aLineStyle(11) As enuLineStyle

        MyBase.InitializeIndicator(enuIndicatorType.PriceIndicator)

        MyBase.InitializeDescription("GMMA Indicator", "GMMA", "")

        ' The count of 12 must equal the length of each array passed here, because Plot reads
        ' slots 0 through 11.
        MyBase.InitializeDisplaySettings(12, sLineTexts, avColors, aLineStyle, Nothing)

    End Sub

#Region "ValidParameters"
    '*******************************************************************************
    'Function: ValidParameters
    '
    'Description: Abstract class implemented by each indicator.  This is a yes or no
    ' answer based on the paramters of the created indicator.
    '
    'Parameters: sErrorDescription describes error if not found and function returned
    ' false.
    '
    'Returns: True if parameters are valid, false otherwise
    '*******************************************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' The indicator has no parameters, so there is nothing to reject and sErrorDescription is
        ' left unchanged.
        Return True
    End Function
#End Region

#Region "SupportsTimeframe"
    '*******************************************************************************
    'Property: SupportsTimeFrame
    '
    'Description: Returns True if the indicator suppors timeframe.
    '*******************************************************************************
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            ' Returns a constant False, so the result never depends on the indicator's state.
            Return False
        End Get
    End Property
#End Region

#Region "SupportsMarketVision"
    '*******************************************************************************
    'Property: SupportsMarketVision
    '
    'Description: Returns True if the indicator supports the market
    'vision feature.
    '*******************************************************************************
    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Like the two properties above, this returns a constant False.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
#End Region
