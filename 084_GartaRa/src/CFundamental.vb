' Plots one historical fundamental series picked by a single list parameter, and supplies that
' same series as entry-filter data. The constructor registers the parameter with twelve selectable
' fields and their names. Plot, GetEntryFilterData and Description all read the chosen field from
' parameter 0. Nothing is calculated: the series comes straight from the data provider, and when
' that returns Nothing the indicator plots nothing and reports failure.
Imports System.Drawing
Imports CallaRo
Public NotInheritable Class CFundamental
    Inherits CIndicatorBase

    ''' <summary>
    ''' The twelve list values and twelve names are in matching order, and the list count of 12
    ''' matches both arrays, so adding a field means extending both arrays and that count. The
    ''' default, EPS, is stored as its enum value in a Single.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeIndicator(enuIndicatorType.enuOther)
        InitializeDescription("Fundamental", "Fundamental", "Fundamental Field")
        'Displaysettings
        InitializeDisplaySettings(1, _
                                 New String() {"Fundamental"}, _
                                 New Color() {Color.Red}, _
                                 New enuLineStyle(0) {}, _
                                 Nothing)
        'Parameters
        InitializeParameters(1, _
                           New String() {"Fundamental"}, _
             New enuParamType() {enuParamType.enuFundamentalHistorical}, _
                            New Single() {enuFundamentalHistoricalField.enuEPS})
        'Optimization
        InitializeOptimization(New Single() {1}, New Single() {12}, New Single() {1}, New Boolean() {False})
        'Parameter display settings
        InitializeParameterDisplaySettings(New Single() {1}, New Single() {12}, New Boolean() {False}, _
                                           New Integer() {12}, _
                                           New Integer()() {New Integer() {enuFundamentalHistoricalField.enuEPS,
                                                                           enuFundamentalHistoricalField.enuNetIncome,
                                                                           enuFundamentalHistoricalField.enuOperatingIncome,
                                                                           enuFundamentalHistoricalField.enuCash_Equivelants,
                                                                           enuFundamentalHistoricalField.enuFreeCashFlow,
                                                                           enuFundamentalHistoricalField.enuNetCashfromOperatingActivities,
                                                                           enuFundamentalHistoricalField.enuDebtToEquity,
                                                                           enuFundamentalHistoricalField.enuOperatingProfit,
                                                                           enuFundamentalHistoricalField.enuOperatingIncome_BeforeDepreciation,
                                                                           enuFundamentalHistoricalField.enuGrossMargin,
                                                                           enuFundamentalHistoricalField.enuLTM_ProfitMargin,
                                                                           enuFundamentalHistoricalField.enuEstimatedEPS_Next12Q}}, _
                                           New String()() {New String() {"EPS",
                                                                         "Net Income",
                                                                         "Operating Income",
                                                                         "Cash&Equivalents",
                                                                         "Free Cash Flow",
                                                                         "Net Cash From Op Act",
                                                                         "Debt/Equity",
                                                                         "Operating Profit",
                                                                         "Oper Inc b/f Deprec",
                                                                         "Gross Margin",
                                                                         "LTM Profit Margin",
                                                                         "Earnings Estimate"}})

    End Sub

    ''' <summary>
    ''' The stored field value itself is used as the index into the base class's name table for
    ''' parameter 0, so a stored value of 3 returns element 3 of that table; a value past its end
    ''' raises an index error.
    ''' </summary>
    Public ReadOnly Property Description() As String
        Get
            Return masEnumNames(0)(CInt(mafParamValue(0)))
        End Get
    End Property

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        ' CInt rounds the Single parameter to a whole field number before the lookup; a Nothing
        ' result skips plotting.
        Dim afValues() As Single = oDP.ArrFundamentalsSingle(CInt(mafParamValue(0)))
        If (afValues Is Nothing = False) Then
            ' Covers records 0 to NumRec - 1, and the same series also fills the two trailing
            ' array arguments.
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afValues, manLineColor(0), manLineStyle(0), manLineWidth(0), afValues, afValues)
        End If
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Accepts fields 1 through 16 inclusive, which is wider than the 1 to 12 limits set in the
        ' constructor: 0 and 17 are rejected, while 14 passes.
        If (mafParamValue(0) < 1 OrElse mafParamValue(0) > 16) Then
            sErrorDescription = "Invalid fundamental field."
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        afLongIndicator = oDP.ArrFundamentalsSingle(CInt(mafParamValue(0)))
        ' Both outputs get the same array reference, not a copy, so long and short data are
        ' identical, consistent with bSeperateArrays being False.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        ' Success depends only on whether the provider returned a series; the record count is not
        ' checked.
        Return (afLongIndicator Is Nothing = False)
    End Function

End Class
