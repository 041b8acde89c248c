' Plots three net-long series from the date-keyed futures COT calculation: commercials, large
' speculators and small speculators, inside a shared min/max envelope. Plot and GetEntryFilterData
' both go through indCOTNetLongs, which copies dimensions 0 to 4 of the calculation and the record
' counts of the first three. The entry filter uses only the commercial series. There are no
' parameters, so ValidParameters always accepts.
Imports System.Drawing
Imports CallaRo

Public NotInheritable Class CCOTNetLongs
    Inherits CIndicatorBase
    Public Sub New()
        MyBase.New()
        Dim asDisplayLineNames() As String = New String() {"Commercials", _
                                                           "Large speculators (Non Commercial)", _
                                                           "Small speculators (Unreportable)"}
        Dim aclrDisplayLineDefaultColors() As Color = New Color() {System.Drawing.Color.LightGreen, _
                                                                   System.Drawing.Color.LightPink, _
                                                                   System.Drawing.Color.Purple}
        ' Three line styles, one per display line, left at the enum's default value.
        Dim aenuLineStyles(2) As enuLineStyle

        ' Registered as fundamental data with three display lines and no parameter or optimization
        ' settings.
        InitializeIndicator(enuIndicatorType.FundamentalData)
        InitializeDescription("COT Net Longs (Futures)", _
                              "COT_NET", _
                              "")
        InitializeDisplaySettings(3, _
                                  asDisplayLineNames, _
                                  aclrDisplayLineDefaultColors, _
                                  aenuLineStyles, _
                                  Nothing)

    End Sub
    ''' <summary>
    ''' The commercial series, dimension 0, is written straight into afLongIndicator and reused as
    ''' the short array. The other two series and the envelope are computed but discarded.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, _
                                                 oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim afNetLongNonCommercial() As Single
        Dim nNumLongCommercial As Integer
        Dim nNumLongNonCommercial As Integer
        Dim afNetLongUnreportable() As Single
        Dim nNumLongUnreportable As Integer
        Dim afMin() As Single
        Dim afMax() As Single
        Dim bRetVal As Boolean = indCOTNetLongs(CType(oDP, COTDPBase), _
                                                afLongIndicator, _
                                                nNumLongCommercial, _
                                                afNetLongNonCommercial, _
                                                nNumLongNonCommercial, _
                                                afNetLongUnreportable, _
                                                nNumLongUnreportable, _
                                                afMin, _
                                                afMax)
        If bRetVal Then afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return bRetVal
    End Function
    Public Overrides Sub Plot(oDP As CallaRo.CNSDPBase, _
                              oIndicators As CallaRo.CIndicatorLibBase, _
                              oPlot As CallaRo.CSystemPlotExBase, _
                              oSignals As CallaRo.CVoteLineBase)
        Dim afNetLongCommercial() As Single
        Dim afNetLongNonCommercial() As Single
        Dim afNetLongUnreportable() As Single
        Dim nNumLongCommercial As Integer
        Dim nNumLongNonCommercial As Integer
        Dim nNumLongUnreportable As Integer
        Dim afMin() As Single
        Dim afMax() As Single
        If Not indCOTNetLongs(CType(oDP, COTDPBase), _
                              afNetLongCommercial, _
                              nNumLongCommercial, _
                              afNetLongNonCommercial, _
                              nNumLongNonCommercial, _
                              afNetLongUnreportable, _
                              nNumLongUnreportable, _
                              afMin, _
                              afMax) Then Exit Sub

        ' Each line ends at its own record count, so the three may cover different numbers of
        ' bars. All three share afMin and afMax, which also set the automatic scale.
        oPlot.PlotFullIndicator(0, nNumLongCommercial - 1, _
                                afNetLongCommercial, manLineColor(0), manLineStyle(0), manLineWidth(0), afMin, afMax)
        oPlot.PlotFullIndicator(0, nNumLongNonCommercial - 1, _
                                afNetLongNonCommercial, manLineColor(1), manLineStyle(1), manLineWidth(1), afMin, afMax)
        oPlot.PlotFullIndicator(0, nNumLongUnreportable - 1, _
                                afNetLongUnreportable, manLineColor(2), manLineStyle(2), manLineWidth(2), afMin, afMax)
        oPlot.PlotFullScaleAuto(afMin, afMax)
    End Sub
    ''' <summary>
    ''' There are no parameters to reject.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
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
    ''' <summary>
    ''' Fills every output from one calculation request. Returns False if the provider has no
    ''' calculation or if any of the five copied arrays is Nothing. The record counts are assigned
    ''' before that check, so they are set even when False is returned.
    ''' </summary>
    Public Function indCOTNetLongs(ByVal oDP As COTDPBase, _
                                   ByRef afNetLongCommercial() As Single, _
                                   ByRef nNumLongCommercial As Integer, _
                                   ByRef afNetLongNonCommercial() As Single, _
                                   ByRef nNumLongNonCommercial As Integer, _
                                   ByRef afNetLongUnreportable() As Single, _
                                   ByRef nNumLongUnreportable As Integer, _
                                   ByRef afMin() As Single, _
                                   ByRef afMax() As Single) As Boolean
        'get the data.
        Dim oCalcs As CallaRo.CCalculationsBase = oDP.GetDPCalculation(enuDPCalculationType.DatabyDate, _
                                                                      enuTerm.Futures, New Single(0) {})
        If oCalcs Is Nothing Then Return False

        'get the data that is on the chart.
        afNetLongCommercial = modMain.CopyArray(oCalcs.ArraySingleData(0))
        afNetLongNonCommercial = modMain.CopyArray(oCalcs.ArraySingleData(1))
        afNetLongUnreportable = modMain.CopyArray(oCalcs.ArraySingleData(2))
        afMin = modMain.CopyArray(oCalcs.ArraySingleData(3))
        afMax = modMain.CopyArray(oCalcs.ArraySingleData(4))
        nNumLongCommercial = oCalcs.ArrayNumRec(0)
        nNumLongNonCommercial = oCalcs.ArrayNumRec(1)
        nNumLongUnreportable = oCalcs.ArrayNumRec(2)

        If afNetLongCommercial Is Nothing Or _
           afNetLongNonCommercial Is Nothing Or _
           afNetLongUnreportable Is Nothing Or _
           afMin Is Nothing Or _
           afMax Is Nothing Then Return False
        Return True
    End Function
End Class
