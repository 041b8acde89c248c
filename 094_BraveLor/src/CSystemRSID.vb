Option Explicit On
Option Strict On

Imports CallaRo

''' <summary>
''' Divergence system. RSI peaks and troughs from a zig-zag pass are compared against closing prices
''' by the shared divergence routine. Parameters are read into lPeriods, lMaxLookback and
''' lPriceLookHalf, in that order.
''' </summary>
Public Class CSystemRSID
    Inherits CSystemBase

    Public Sub New()
        MyBase.New()

        Dim sDescription As String = "This system trades when the Relative Strength Index diverges from price: " & _
        "long when the price makes lower valleys while the RSI makes higher valleys, short when the price " & _
        "makes higher peaks while the RSI makes lower peaks."
        Dim pColor() As System.Drawing.Color = {System.Drawing.Color.DarkGray, System.Drawing.Color.DarkGray, System.Drawing.Color.Cyan}
        Dim pStyle(2) As enuLineStyle
        Dim szLineName() As String = {"RSI", "Pivot Points", "Divergence"}
        Dim szParamCap() As String = {"Periods", "Indicator Slope", "Price Slope"}
        Dim pParamType() As enuParamType = {enuParamType.PercentPd, enuParamType.Slope, enuParamType.Slope}
        Dim afParamDefault() As Single = {13, 0, 0}
        Dim afOptMin() As Single = {5, 0, 0}
        Dim afOptMax() As Single = {21, 1, 1}
        Dim afOptStep() As Single = {4, 1, 1}
        Dim afOptimize() As Boolean = {True, False, False}

        Call InitializeSystem(enuSystemClass.Divergence)
        Call InitializeDescription("Relative Strength Index Divergence", "RSI-D", sDescription)
        Call InitializeDisplaySettings(3, szLineName, pColor, pStyle, Nothing)
        Call InitializeParameters(3, szParamCap, pParamType, afParamDefault)
        Call InitializeOptimization(afOptMin, afOptMax, afOptStep, afOptimize)

    End Sub

' public override string AdvisorText
' Returned string in sentence format to be inserted into the string generated
' by CSystemBase.CreateAdvisor().

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Relative Strength Divergence"
        End Get
    End Property


' public override int WarmupPeriod
' Generically defined across all systems. return the first Maximum parameter.

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(afMaxParm(0))
    End Function

' public override void CreateSignals
' Calcualte and place Signals into the COscSignals object

    Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

' public override void CreatePlot
' Draws Plot on Scaling Chart using CPlot procs

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        ' Plotting always covers every record, 0 to NumRec - 1, and regenerates the signals in the
        ' same pass.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean)
        Dim lPeriods As Integer     'Period to generate the RSI over
        Dim lMaxLookback As Integer 'Maximum number of records to look back
        Dim lPriceLookHalf As Integer
        Dim afRSI() As Single       'Relative Strength Index array
        Dim lCount As Integer       'Number of records to be used in the calculation
        Dim afMinArray() As Single
        Dim afMaxArray() As Single
        Dim afDataPoints(2) As Single
        Dim asDataPoints(2) As String
        Dim fDPMin As Single      'Data Point Min
        Dim fDPMax As Single      'Data Point Max

        Dim alPeakIndex() As Integer
        Dim alTroughIndex() As Integer

        Dim fPeakThresh As Single

        ' This level is fixed, not a tunable parameter. Changing it changes which RSI swings count
        ' as peaks in every run.
        fPeakThresh = 25    'Min 25% Thresh required for a Peak in RSI

        If lEndRec < lStartRec Then Exit Sub

        lPeriods = CInt(mafParamValue(0))
        lMaxLookback = CInt(mafParamValue(1))
        lPriceLookHalf = CInt(mafParamValue(2))
        lCount = lEndRec - lStartRec + 1

        ' There must be more records than RSI periods. A zero or negative period count exits
        ' before any indicator call.
        If lCount <= 0 Or lPeriods < 1 Or lCount <= lPeriods Then Exit Sub
        If Not oIndicators.indRelStrengthIndex(lStartRec, lCount, oDP.ArrClose, lPeriods, afRSI) Then Exit Sub
        ' The zig-zag scans lStartRec through lEndRec, the range the RSI was computed over. The RSI
        ' is passed as both series, so peaks and troughs come from the same line.
        If Not oIndicators.indZigZagOld(lStartRec, lCount, afRSI, afRSI, fPeakThresh, alPeakIndex, alTroughIndex) Then Exit Sub
        If bPlot = True Then
            ' The scale arrays exist only when plotting. Otherwise they are still Nothing when
            ' handed to GenericDivergence.
            ReDim afMinArray(lEndRec)
            ReDim afMaxArray(lEndRec)
            afMinArray = oIndicators.indMinArray(lStartRec, lCount, afMinArray, afRSI)
            afMaxArray = oIndicators.indMaxArray(lStartRec, lCount, afMaxArray, afRSI)
        End If

        modSystemSignals.GenericDivergence(lStartRec, lEndRec, lMaxLookback, lPriceLookHalf, alPeakIndex, alTroughIndex, oDP.ArrClose, afRSI, bPlot, afMinArray, afMaxArray, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)


        If bPlot = True Then
            'Plot stuff.
            ' price high and price low plotted
            Dim lSTI As Integer
            lSTI = modSystemSignals.GetStartIndex(afRSI)
            ' The minimum skips the first lSTI entries so the RSI warm-up does not set the bottom
            ' of the scale. The maximum still spans the whole range.
            fDPMin = oIndicators.indMin(lStartRec + lSTI, lCount - lSTI, afMinArray)
            fDPMax = oIndicators.indMax(lStartRec, lCount, afMaxArray)
            afDataPoints(0) = fDPMin
            asDataPoints(0) = ""
            afDataPoints(1) = fDPMax
            asDataPoints(1) = ""
            oPlot.PlotFullScaleCustom(CShort(2), afDataPoints, asDataPoints, afMinArray, afMaxArray, True, oPlot.Palette(enuPCDPalette.Indicator))
            oPlot.PlotFullIndicator(lStartRec + lSTI, lEndRec, afRSI, manLineColor(0), manLineStyle(0), manLineWidth(0), afMinArray, afMaxArray)
            oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afRSI, afRSI) 'use these 2 RSI arrays as dummy vars
        End If

    End Sub

End Class
