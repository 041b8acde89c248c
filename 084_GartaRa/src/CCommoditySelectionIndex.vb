''' <summary>
''' Commodity Selection Index, computed only for futures, CFD and FX symbols. It needs the symbol's
''' margin and price factor, so any other symbol type gets no series.
''' </summary>
Public NotInheritable Class CCommoditySelectionIndex
    Inherits CallaRo.CIndicatorBase

    ''' <summary>
    ''' These indexes into mafParamValue must follow the order of asParamNames and the other
    ''' parameter arrays.
    ''' </summary>
    Private Const mnPARAM_PERIODS As Integer = 0
    Private Const mnPARAM_COMMISSION As Integer = 1

    Public Sub New()

        Dim asIO() As String = {"Indicator"} 'Series Names
        Dim aColors() As System.Drawing.Color = {Color.Orange}     'Series Colors
        Dim aLineStyle(0) As CallaRo.enuLineStyle                    'Series Styles -shorter array results in 
        '                                                             'remaining series being filled with the
        '                                                             'first item within the array.
        Dim asParamNames() As String = {"Periods", "Commission"}
        Dim anParamTypes() As CallaRo.enuParamType = {CallaRo.enuParamType.Period, CallaRo.enuParamType.Value}
        Dim afParamValues() As Single = {14.0, 1.0} 'Default
        Dim afParamMinimum() As Single = {2.0, 0.0} 'Minimum
        Dim afParamMaximum() As Single = {22.0, 100.0} 'Maximum
        ' The optimizer tries periods 2, 6, 10, 14, 18 and 22. Commission is marked not to
        ' optimize, so it stays fixed.
        Dim afParamStepSize() As Single = {4.0, 5.0} 'Optimization Step Size
        Dim abOptimize() As Boolean = {True, False} 'Optimization Use

        Dim afParamAmendStep As Single() = {2.0, 0.0}
        Dim afParamMaximumAmend As Single() = {22.0, 100.0}

        'Initialization
        InitializeIndicator(CallaRo.enuIndicatorType.SeparateWindow)
        InitializeDescription("Commodity Selection Index (Futures)", "CSI")
        InitializeDisplaySettings(1, asIO, aColors, aLineStyle)
        InitializeParameters(2, asParamNames, anParamTypes, afParamValues)
        InitializeParameterDisplaySettings(afParamAmendStep, afParamMaximumAmend, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afParamMinimum, afParamMaximum, afParamStepSize, abOptimize)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Periods is checked before commission, so only the first failing rule is reported.
        If mafParamValue(mnPARAM_PERIODS) < 1 Then
            sErrorDescription = "Periods must be greater than or equal to one (1)."
            Return False

        ElseIf mafParamValue(mnPARAM_COMMISSION) < 0 Then
            sErrorDescription = "Commisison must be greater than or equal to zero (0)."
            Return False

        End If

        Return True

    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        Call PlotIndicator(oDP, Nothing, oIndicators, oPlot, True)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' This is set before the calculation, so it is False even when the method returns False.
        bSeperateArrays = False
        If PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) = False Then Return False

        ' The short side shares the long array rather than copying it.
        afShortIndicator = afLongIndicator

        Return True

    End Function


    ''' <summary>
    ''' Shared by Plot and GetEntryFilterData. When bShouldPlot is False, oPlot may be Nothing
    ''' because it is never used.
    ''' </summary>
    Private Function PlotIndicator(ByVal oDP As CallaRo.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

        Dim oSymbol As CallaRo.LandeBex
        Dim bResult As Boolean
        Dim dMargin As Double
        Dim dPriceFactor As Double

        'Make sure the DP is on a futures symbol (return false if not)
        If (oDP.SymbolType <> CallaRo.enuSymbolType.FUTURES _
                    And oDP.SymbolType <> CallaRo.enuSymbolType.CFD _
                    And oDP.SymbolType <> CallaRo.enuSymbolType.FX) = True Then
            ' Exit Function here returns the default, False.
            Exit Function
        End If

        ' Periods below 1, a negative commission, an empty series, or more periods than records
        ' all return False. For example, 14 periods over 10 records stop here.
        If mafParamValue(0) < 1 Then Return False

        'Valid Periods

        If mafParamValue(1) < 0 Then Return False

        'Valid Commissions

        If oDP.NumRec < 1 Then Return False

        'Enough Records

        If mafParamValue(0) > oDP.NumRec Then Return False

        'Enough Records to Calculate the Indicator

        'All futures symbols will be on the new system at this point with migration of existing systems
        'complete.  All IMD & OTD files are no longer an issue for this indicator.  However, it can cause
        'problems with tick data still being accumulated.

        With CType(oDP, CallaRo.COTDPBase)

            oSymbol = .GetSymbolObject

            ' Margin and price factor come only from the symbol object, so without it there is
            ' nothing to calculate.
            If IsNothing(oSymbol) = True Then Return False

        End With

        dMargin = oSymbol.Margin
        dPriceFactor = oSymbol.PriceFactor
        ' Margin and price factor are read into locals first, because the symbol object is
        ' disposed before the calculation runs.
        oSymbol.Dispose()

        bResult = oIndicators.indCommoditySelectionIndex(0, _
            oDP.NumRec, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), _
            dMargin, _
            dPriceFactor, _
            CInt(mafParamValue(mnPARAM_PERIODS)), _
            mafParamValue(mnPARAM_COMMISSION), _
            afIndicator)

        ' Drawing happens only when the calculation succeeded and the caller asked for a plot.
        If bResult = True And bShouldPlot = True Then
            'Plot price indicator as a simple line
            '(see CSystemPlotBase for more indicator plotting options)
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref:=afIndicator, nColor:=manLineColor(0), style:=manLineStyle(0), Width:=manLineWidth(0), arrHigh:=afIndicator, arrLow:=afIndicator)
            oPlot.PlotFullScaleAuto(arrHigh:=afIndicator, arrLow:=afIndicator)
        End If

        Return bResult

    End Function

    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
