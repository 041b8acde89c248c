' Declares two COM-visible drawing contracts for rendering onto a chart, grouped into price-area,
' volume-area and full-panel calls. Horizontal positions are given as record numbers and vertical
' ones as data values, with colours as Integers and styles as enuLineStyle. Every full-panel
' drawing call also passes afScaleMinValue and afScaleMaxValue ByRef, so the scale bounds travel
' with each such call. IOTSystemPlotEx repeats most drawing members and adds a lifecycle, the
' owning graph manager, data provider and timeframe, selection and mouse handling, and its own
' list of graphs.
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid attribute fixes this interface's COM identity; clients built against it depend on that
''' value, and the Ex interface carries its own.
''' </summary>
<Guid("5F6D2D3B-79A3-4B07-BF50-E9A3D57C4D89")> _
Public Interface IOTSystemPlot
    '***************************************************************
    'These are the price plot methods
    Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    ''' <summary>
    ''' Adds an enuBarPos for each end, so a line can start and end at a chosen position within its
    ''' bar.
    ''' </summary>
    Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    ''' <summary>
    ''' Start and end records are Single here, so a line can fall between bars; for example, a start
    ''' of 10.5 sits between records 10 and 11.
    ''' </summary>
    Sub PlotPriceLineExEx(ByVal fStartRecord As Single, ByVal fStartValue As Single, ByVal fEndRecord As Single, _
                                ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, _
                                ByVal nLineWidth As Short)
    ''' <summary>
    ''' Takes a start and end record with one values array. PlotPricePolyLine below instead pairs
    ''' each value with its own record in anRecords.
    ''' </summary>
    Sub PlotPriceIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    ''' <summary>
    ''' nNumValues states how many record/value pairs to read, separately from the array lengths.
    ''' </summary>
    Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    ''' <summary>
    ''' oColor and ofont are typed Object, so the colour and font objects bind late. The
    ''' three-argument overload below omits size, colour, font and format.
    ''' </summary>
    Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)
    Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)
    ''' <summary>
    ''' The 2-D afX and afY arrays hold the points of several lines in one call. The 1-D arrays give
    ''' each line's point count, box, style index, colour, style and width, and nNumLines says how
    ''' many lines to read.
    ''' </summary>
    Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, _
        ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, _
        ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short)

    ''' <summary>
    ''' Marks a single record with a vertical span from fLow to fHigh.
    ''' </summary>
    Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    ''''''AS FAR AS NEEDED!!!! SO FAR ONLY IN THE LIB WINDOW

    ''''''''''''Also added in 1.1 :)
    Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)

    '****Volume methods
    Sub PlotVolumeSignals(ByVal oSignal As IOTSignals)
    ''' <summary>
    ''' The volume members mirror the price ones but have no Ex line variants, multi-polylines or
    ''' markers.
    ''' </summary>
    Sub PlotVolumeLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    Sub PlotVolumeIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    Sub PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)
    Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)

    '****Full plot methods
    Sub PlotFullSignals(ByVal oSignal As IOTSignals, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    ''' <summary>
    ''' The scale bounds are ByRef Single arrays, so the callee may replace the arrays the caller
    ''' holds while it draws.
    ''' </summary>
    Sub PlotFullLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotFullIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)
    Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

    '****New ISOTSystemPlot Methods for 1.1:
    Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    ''' <summary>
    ''' PlotFullScaleAuto takes only the bounds. PlotFullScaleCustom lays out nNumTicks ticks from
    ''' parallel afValues and asText arrays, with a default-label flag and a scale colour.
    ''' </summary>
    Sub PlotFullScaleAuto(ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lScaleColor As Integer)
    ''' <summary>
    ''' Uses the same layout as PlotPriceMultiPolyLine, plus the two scale-bound arrays.
    ''' </summary>
    Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, _
        ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, _
        ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, _
        ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' Takes one value between fMinValue and fMaxValue, a record range and a colour array sized by
    ''' nNumLines. Unlike the other full-panel calls, it passes no scale arrays.
    ''' </summary>
    Sub PlotFullHeatmap(ByVal fValue As Single, ByVal fMinValue As Single, ByVal fMaxValue As Single, ByVal nNumLines As Integer, ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef alLineColor() As Integer)
    ''' <summary>
    ''' X is an Integer record and Y a Single value. The arrow takes only a direction and a fill
    ''' colour, with no line style or width.
    ''' </summary>
    Sub PlotPriceEllipse(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal fRadius As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Sub PlotPriceArrow(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer)
    ''' <summary>
    ''' Parameterized read-only property that returns an Integer colour for a palette index.
    ''' </summary>
    ReadOnly Property Palette(ByVal nPalletIndex As enuPCDPalette) As Integer

End Interface

''' NEW INTERFACE ADDED IN 2.0.0'''''''''''''''''''''''''''''''
<Guid("5CC798BB-1236-4732-859B-D1A5CA3A1F31")> _
Public Interface IOTSystemPlotEx
    ''' <summary>
    ''' Initialize is the only member here that takes the manager, timeframe, caption and plot type;
    ''' Periodicity, Compression, PlotType and Caption are read-only afterwards. Unlike
    ''' IOTSystemPlot, this interface has PlotPriceSignals but lacks PlotPriceLineExEx and
    ''' PlotFullHeatmap.
    ''' </summary>
    Sub Initialize(ByVal oManager As IOTGraphManager, ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal nPlotType As enuPlotType, ByVal nPlotarea As enuPCDChartZone)
    Property DP() As IOTDP  'This allows access to the main DP at the bottom of a graph managers DP tree.
    ''' <summary>
    ''' Terminate takes a Boolean that restricts teardown to the graphs.
    ''' </summary>
    Sub Terminate(ByVal bGraphsOnly As Boolean)
    ReadOnly Property GraphManager() As IOTGraphManager  'Allows access to the managers "Graphs" collection
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ''' <summary>
    ''' GetChild and SetChild pass an untyped Object, so whatever is attached binds late.
    ''' </summary>
    Function GetChild() As Object
    Sub SetChild(ByVal oVal As Object)
    ''' <summary>
    ''' These five are read-write. PlotArea can therefore be changed after Initialize has set it.
    ''' </summary>
    Property ProgID() As String
    Property PlotArea() As enuPCDChartZone
    Property TabIndex() As Integer
    Property DisablePlotting() As Boolean
    Property Selected() As Boolean
    ''' <summary>
    ''' Because Palette is Default, VB callers can read it as plot(index) without naming the
    ''' property.
    ''' </summary>
    Default ReadOnly Property Palette(ByVal nPalletIndex As enuPCDPalette) As Integer

    '***These are the methods that have been in IOTSystemPlot.
    '***************************************************************
    'These are the price plot methods
    Sub PlotPriceSignals(ByVal oSignals As IOTSignals)
    Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    Sub PlotPriceIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)
    Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)
    Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, _
        ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, _
        ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short)
    Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    'Added to crate eliptical dots
    Sub PlotPriceEllipse(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal fRadius As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    'Added to create little arrows
    Sub PlotPriceArrow(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer)

    ''''''AS FAR AS NEEDED!!!! SO FAR ONLY IN THE LIB WINDOW

    ''''''''''''Also added in 1.1 :)
    Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
 
    '****Volume methods
    Sub PlotVolumeSignals(ByVal oSignal As IOTSignals)
    Sub PlotVolumeLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    Sub PlotVolumeIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    Sub PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)
    Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)

    '****Full plot methods
    Sub PlotFullSignals(ByVal oSignal As IOTSignals, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotFullLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotFullIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)
    Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

    '****New ISOTSystemPlot Methods for 1.1:
    Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotFullScaleAuto(ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lScaleColor As Integer)
    Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, _
      ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, _
      ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, _
      ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' PlotType and Caption are read-only and come from Initialize, while Name is read-write.
    ''' </summary>
    ReadOnly Property PlotType() As enuPlotType
    Property Name() As String
    ReadOnly Property Caption() As String

    ''' <summary>
    ''' Takes the mouse point, an origin and a width and height, and returns a Boolean telling
    ''' whether this plot handled the event.
    ''' </summary>
    Function MouseHandled(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
    Function ContainsGraph(ByVal oFindGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' AddGraph places a graph in a chart zone. ContainsGraph, NumGraphs and GetGraph let callers
    ''' test for and walk the plot's graphs by index.
    ''' </summary>
    Sub AddGraph(ByVal oGraphToAdd As IOTGraph, ByVal nZone As enuPCDChartZone)
    Function NumGraphs() As Integer
    Function GetGraph(ByVal lIndex As Integer) As IOTGraph


End Interface
