''' <summary>
''' Defines the abstract plotting surface that callers reach through IOTSystemPlot and
''' IOTSystemPlotEx, and leaves every drawing, scaling and graph-management member to concrete
''' subclasses. CSystemPlotBase declares the plot members, most of them bound straight to
''' IOTSystemPlot, and holds the data-source and ProgID fields. CSystemPlotExBase inherits those
''' members and satisfies IOTSystemPlotEx through private adapters. Each adapter forwards its call,
''' by position, to the same abstract member, so one override serves both interfaces. Where an
''' interface passes IOTSignals or IOTDP, the adapter casts it to CSignalsExBase or COTDPBase before
''' forwarding, and an object of any other class raises InvalidCastException at that point.
''' </summary>
Public MustInherit Class CSystemPlotBase
    Implements IOTSystemPlot

#Region "IOTSystemPlot derived Methods"

    ''' <summary>
    ''' Bound directly to IOTSystemPlot.Palette. The IOTSystemPlotEx version of Palette reaches this
    ''' same override through a private property in CSystemPlotExBase, so a subclass answers both
    ''' interfaces from one implementation.
    ''' </summary>
    Public MustOverride ReadOnly Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer Implements IOTSystemPlot.Palette

    ''' <summary>
    ''' Unlike most members in this region it implements nothing; its only interface exposure is
    ''' IOTSystemPlotEx.PlotType, through a private adapter in the derived class.
    ''' </summary>
    Public MustOverride ReadOnly Property PlotType() As enuPlotType

    ''' <summary>
    ''' Full members, unlike the Price and Volume members, take afScaleMinValue and afScaleMaxValue
    ''' arrays. These arrays are ByRef, so an override that assigns a new array to a parameter
    ''' replaces the caller's variable. The CSystemPlotExBase adapters pass that replacement back to
    ''' the interface caller.
    ''' </summary>
    Public MustOverride Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullHistogram

    ''' <summary>
    ''' Parameter names differ from the other Full members and from the IOTSystemPlotEx adapter, but
    ''' only position matters. The adapter's nStartRecord, nEndRecord, afValues, colour, style,
    ''' width and two scale arrays land in nStart, nEnd, ref, nColor, style, Width, arrLow and
    ''' arrHigh in that order.
    ''' </summary>
    Public MustOverride Sub PlotFullIndicator(ByVal nStart As Integer, ByVal nEnd As Integer, ByRef ref() As Single, ByVal nColor As Integer, ByVal style As enuLineStyle, ByVal Width As Short, ByRef arrLow() As Single, ByRef arrHigh() As Single) Implements IOTSystemPlot.PlotFullIndicator

    ''' <summary>
    ''' Has the same endpoint and style parameters as PlotPriceLine and PlotVolumeLine, plus the two
    ''' scale arrays that only the Full members take.
    ''' </summary>
    Public MustOverride Sub PlotFullLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullLine

    ''' <summary>
    ''' The multi-line members pack every line into shared arrays: afX and afY are two-dimensional,
    ''' and anNumPoints, anBox, anStyleIndex, alLineColor, anLineStyle and anLineWidth hold one
    ''' entry per line beside a separate nNumLines count. This class does not check that those
    ''' lengths agree with nNumLines, so callers and overrides must keep them consistent.
    ''' </summary>
    Public MustOverride Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single) Implements IOTSystemPlot.PlotFullMultiPolyLine

    ''' <summary>
    ''' Points come as parallel arrays, anRecords for positions and afValues for levels, with
    ''' nNumValues giving how many pairs to use; this class does not compare the array lengths with
    ''' that count.
    ''' </summary>
    Public MustOverride Sub PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullPolyLine

    ''' <summary>
    ''' Takes only the two scale arrays, ByRef, so an override may fill or replace them and the
    ''' caller sees the result.
    ''' </summary>
    Public MustOverride Sub PlotFullScaleAuto(ByRef arrLow() As Single, ByRef arrHigh() As Single) Implements IOTSystemPlot.PlotFullScaleAuto
    ''' <summary>
    ''' The IOTSystemPlotEx adapter forwards all seven arguments unchanged, including bDefaultLabels
    ''' and lScaleColor, so both interfaces share this one override.
    ''' </summary>
    Public MustOverride Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lScaleColor As Integer) Implements IOTSystemPlot.PlotFullScaleCustom
    ''' <summary>
    ''' Bound to no interface because it takes the concrete CSignalsExBase. The IOTSystemPlot and
    ''' IOTSystemPlotEx versions take IOTSignals and reach it only through the casting adapters at
    ''' the end of each class.
    ''' </summary>
    Public MustOverride Sub PlotFullSignals(ByVal oSignals As CSignalsExBase, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

    ''' <summary>
    ''' Takes a start and end record and a high and low value; like every Price member here, it has
    ''' no scale arrays.
    ''' </summary>
    Public MustOverride Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceEngulfRect

    ''' <summary>
    ''' This overload and the shorter one below each implement one overload of
    ''' IOTSystemPlot.PlotFullText. oFont is ByRef, so an override may hand a different font object
    ''' back to the caller.
    ''' </summary>
    Public MustOverride Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlot.PlotFullText
    Public MustOverride Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullText
    ''' <summary>
    ''' Unlike the other Full members, PlotFullHeatmap takes its limits as two Singles, not scale arrays.
    ''' </summary>
    Public MustOverride Sub PlotFullHeatmap(ByVal fValue As Single, ByVal fMinValue As Single, ByVal fMaxValue As Single, ByVal nNumLines As Integer, ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef alLineColor() As Integer) Implements IOTSystemPlot.PlotFullHeatmap

    ''' <summary>
    ''' Has the same parameter list as PlotVolumeIndicator, so only the member a caller invokes
    ''' decides which of the two overrides runs.
    ''' </summary>
    Public MustOverride Sub PlotPriceIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceIndicator

    ''' <summary>
    ''' Same parameters as PlotVolumeLine and, apart from the two scale arrays, PlotFullLine.
    ''' </summary>
    Public MustOverride Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceLine
    ''' <summary>
    ''' Extends PlotPriceLine with an enuBarPos for each endpoint, placed right after that
    ''' endpoint's value, so the argument order runs record, value, bar position twice.
    ''' </summary>
    Public MustOverride Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceLineEx

    ''' <summary>
    ''' This member takes record positions as Single rather than Integer, unlike PlotPriceLine. A
    ''' caller can therefore pass a position between two records.
    ''' </summary>
    Public MustOverride Sub PlotPriceLineExEx(ByVal fStartRecord As Single, ByVal fStartValue As Single, ByVal fEndRecord As Single, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceLineExEx

    ''' <summary>
    ''' Same packed-array layout as PlotFullMultiPolyLine, without the scale arrays.
    ''' </summary>
    Public MustOverride Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short) Implements IOTSystemPlot.PlotPriceMultiPolyLine

    ''' <summary>
    ''' Same parallel-array convention as PlotFullPolyLine: nNumValues pairs taken from anRecords
    ''' and afValues.
    ''' </summary>
    Public MustOverride Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPricePolyLine
    ''' <summary>
    ''' Both PlotPriceText overloads implement IOTSystemPlot.PlotPriceText. The long one adds size,
    ''' colour, a ByRef font and an enuTextFormat; the short one takes only record, value and text.
    ''' </summary>
    Public MustOverride Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlot.PlotPriceText
    Public MustOverride Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlot.PlotPriceText
    ''' <summary>
    ''' This six-argument form is the one bound to IOTSystemPlot and IOTSystemPlotEx. The
    ''' four-argument overload below belongs to neither interface, so only a caller holding a
    ''' CSystemPlotBase or derived reference can use it.
    ''' </summary>
    Public MustOverride Sub PlotPriceVerticalMarker(ByVal lRecord As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceVerticalMarker
    ''' <summary>A solid vertical marker one pixel wide over the record's range</summary>
    Public Sub PlotPriceVerticalMarker(ByVal lRecord As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer)
        ' The S suffix makes the width a Short literal, so it matches nLineWidth without
        ' conversion.
        PlotPriceVerticalMarker(lRecord, fHigh, fLow, lLineColor, enuLineStyle.enuLineStyleSolid, 1S)
    End Sub
    ''' <summary>
    ''' Position is an Integer nX1 with a Single fY1, plus one fRadius; PlotPriceArrow below uses
    ''' the same nX1 and fY1 pair.
    ''' </summary>
    Public MustOverride Sub PlotPriceEllipse(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal fRadius As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceEllipse
    ''' <summary>
    ''' bArrowUp selects between two arrow directions, and nFillColor is the only colour; there is
    ''' no line style or width.
    ''' </summary>
    Public MustOverride Sub PlotPriceArrow(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer) Implements IOTSystemPlot.PlotPriceArrow

    ''' <summary>
    ''' The Volume text overloads mirror PlotPriceText one for one, each bound to
    ''' IOTSystemPlot.PlotVolumeText.
    ''' </summary>
    Public MustOverride Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlot.PlotVolumeText
    Public MustOverride Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlot.PlotVolumeText
    Public MustOverride Sub PlotVolumeLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotVolumeLine

    ''' <summary>
    ''' Same parallel-array contract as PlotPricePolyLine.
    ''' </summary>
    Public MustOverride Sub PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotVolumePolyLine

    Public MustOverride Sub PlotVolumeIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotVolumeIndicator
    ''' <summary>
    ''' Like PlotFullSignals, it takes the concrete CSignalsExBase and is reached from both
    ''' interfaces only through casting adapters.
    ''' </summary>
    Public MustOverride Sub PlotVolumeSignals(ByVal oSignals As CSignalsExBase)


    ''' <summary>
    ''' The WithColors members are bound to no interface, so only callers holding this class or a
    ''' subclass can use them. Each takes an alLineColor array in place of a single colour. That
    ''' array is always ByVal: an override may change its elements, which the caller shares, but
    ''' cannot swap in a new array.
    ''' </summary>
    Public MustOverride Sub PlotFullDotsWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, _
                                                   ByVal alLineColor() As Integer, ByVal nLineWidth As Short, _
                                                   ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)

    ''' <summary>
    ''' Unlike PlotFullHistogram, afValues and the scale arrays are ByVal here, so a replaced array
    ''' never reaches the caller.
    ''' </summary>
    Public MustOverride Sub PlotFullHistogramWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, _
                                                        ByVal afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, _
                                                        ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)

    ''' <summary>
    ''' Same ByVal array convention as PlotFullHistogramWithColors.
    ''' </summary>
    Public MustOverride Sub PlotFullIndicatorWithColors(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByVal afValues() As Single, ByVal alLineColor() As Integer, _
                                                        ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, _
                                                        ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)

    ''' <summary>
    ''' nNumRec plays the role that nNumValues has in PlotFullPolyLine.
    ''' </summary>
    Public MustOverride Sub PlotFullPolyLineWithColors(ByVal anRecords() As Integer, ByVal afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, _
                                                       ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, _
                                                       ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)

    ''' <summary>
    ''' afValues stays ByRef here, as in PlotPriceIndicator, while alLineColor is ByVal; the Price
    ''' and Volume WithColors members all follow that split.
    ''' </summary>
    Public MustOverride Sub PlotPriceIndicatorWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, _
                                                         ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)

    Public MustOverride Sub PlotPricePolyLineWithColors(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, _
                                                        ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)

    Public MustOverride Sub PlotVolumeIndicatorWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal alLineColor() As Integer, _
                                                       ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)

    Public MustOverride Sub PlotVolumePolyLineWithColors(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, _
                                                       ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)

    ''' <summary>
    ''' Private, so subclasses can neither override nor call it. It casts the interface's IOTSignals
    ''' to CSignalsExBase and forwards the call. Nothing passes through as Nothing, but an
    ''' IOTSignals of any other class throws InvalidCastException before the override runs.
    ''' </summary>
    Private Sub IOTSystemPlot_PlotFullSignals(ByVal oSignals As IOTSignals, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullSignals
        PlotFullSignals(CType(oSignals, CSignalsExBase), afScaleMinValue, afScaleMaxValue)
    End Sub

    ''' <summary>
    ''' Same cast-and-forward rule as the PlotFullSignals adapter above.
    ''' </summary>
    Private Sub IOTSystemPlot_PlotVolumeSignals(ByVal oSignals As IOTSignals) Implements IOTSystemPlot.PlotVolumeSignals
        PlotVolumeSignals(CType(oSignals, CSignalsExBase))
    End Sub

#End Region


    ''' <summary>
    ''' Protected, so subclasses read it directly. CSystemPlotExBase exposes it through DP, and the
    ''' IOTSystemPlotEx.DP adapter reads and writes it through that property.
    ''' </summary>
    Protected moDP As COTDPBase

    ''' <summary>
    ''' Backing field for ProgID in CSystemPlotExBase; being Protected, subclasses may also set it
    ''' directly.
    ''' </summary>
    Protected msProgID As String

End Class


Partial Public MustInherit Class CSystemPlotExBase
    Inherits CSystemPlotBase
    Implements IOTSystemPlotEx

#Region "IOTSystemPlotEx Methods"


    ''' <summary>
    ''' Every member in this region is abstract, and this class stores no graphs, caption, name, tab
    ''' index or selection flag, so each concrete subclass must keep that state itself.
    ''' </summary>
    Public MustOverride Sub AddGraph(ByVal oGraphToAdd As IOTGraph, ByVal nZone As enuPCDChartZone) Implements IOTSystemPlotEx.AddGraph
    Public MustOverride ReadOnly Property Caption() As String Implements IOTSystemPlotEx.Caption
    ''' <summary>
    ''' The child is typed Object, so this class places no type rule on it; GetChild and SetChild
    ''' form the pair a subclass implements to hold it.
    ''' </summary>
    Public MustOverride Function GetChild() As Object Implements IOTSystemPlotEx.GetChild
    Public MustOverride Sub SetChild(ByVal oVal As Object) Implements IOTSystemPlotEx.SetChild
    Public MustOverride ReadOnly Property Compression() As Short Implements IOTSystemPlotEx.Compression
    Public MustOverride Function ContainsGraph(ByVal oFindGraph As IOTGraph) As Boolean Implements IOTSystemPlotEx.ContainsGraph
    ''' <summary>
    ''' Read-write, whereas Caption, Compression, GraphManager and Periodicity are read-only here;
    ''' whether setting it stops drawing is decided by the override.
    ''' </summary>
    Public MustOverride Property DisablePlotting() As Boolean Implements IOTSystemPlotEx.DisablePlotting
    Public MustOverride Function GetGraph(ByVal lIndex As Integer) As IOTGraph Implements IOTSystemPlotEx.GetGraph
    Public MustOverride ReadOnly Property GraphManager() As IOTGraphManager Implements IOTSystemPlotEx.GraphManager
    ''' <summary>
    ''' Reached from IOTSystemPlotEx.Initialize through IOTSystemPlotEx_Initialize, which first
    ''' casts the IOTDP argument to COTDPBase. Nothing in this class copies oDP into moDP, so DP
    ''' reflects it only if the override stores it.
    ''' </summary>
    Public MustOverride Sub Initialize(ByVal oManager As IOTGraphManager, ByVal oDP As COTDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal nPlotType As enuPlotType, ByVal nPlotArea As enuPCDChartZone)
    Public MustOverride Function MouseHandled(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTSystemPlotEx.MouseHandled
    Public MustOverride Property Name() As String Implements IOTSystemPlotEx.Name
    ''' <summary>
    ''' NumGraphs and GetGraph are both abstract, so whether lIndex starts at zero or one is decided
    ''' by the subclass.
    ''' </summary>
    Public MustOverride Function NumGraphs() As Integer Implements IOTSystemPlotEx.NumGraphs
    Public MustOverride ReadOnly Property Periodicity() As enuPeriodicity Implements IOTSystemPlotEx.Periodicity
    Public MustOverride Property PlotArea() As enuPCDChartZone Implements IOTSystemPlotEx.PlotArea
    Public MustOverride Property TabIndex() As Integer Implements IOTSystemPlotEx.TabIndex
    ''' <summary>
    ''' CSystemPlotBase declares no price-signals member, so this one exists only from this class
    ''' down. IOTSystemPlotEx reaches it through the casting adapter
    ''' IOTSystemPlotEx_PlotPriceSignals.
    ''' </summary>
    Public MustOverride Sub PlotPriceSignals(ByVal oSignals As CSignalsExBase)
    Public MustOverride Property Selected() As Boolean Implements IOTSystemPlotEx.Selected
    ''' <summary>
    ''' bGraphsOnly goes straight to the override, which decides what each value releases.
    ''' </summary>
    Public MustOverride Sub Terminate(ByVal bGraphsOnly As Boolean) Implements IOTSystemPlotEx.Terminate


#End Region

    ''' <summary>
    ''' Not Overridable, so every read and write through DP, including the IOTSystemPlotEx.DP
    ''' adapter, goes to the moDP field.
    ''' </summary>
    Public Property DP() As COTDPBase
        Get
            Return (moDP)
        End Get
        Set(ByVal oDP As COTDPBase)
            moDP = oDP
        End Set
    End Property

    ''' <summary>
    ''' Bound directly to IOTSystemPlotEx.ProgID and backed by msProgID; the setter stores any
    ''' string, Nothing included, as given.
    ''' </summary>
    Public Property ProgID() As String Implements IOTSystemPlotEx.ProgID
        Get
            Return (msProgID)
        End Get
        Set(ByVal sProgID As String)
            msProgID = sProgID
        End Set
    End Property

    ''' <summary>
    ''' Palette in the base is bound only to IOTSystemPlot.Palette, so IOTSystemPlotEx.Palette is
    ''' satisfied here by a private property that returns the same override.
    ''' </summary>
    Private ReadOnly Property IOTSystemPlotEx_Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer Implements IOTSystemPlotEx.Palette
        Get
            Return Palette(nPaletteIndex)
        End Get
    End Property

    ''' <summary>
    ''' Each private IOTSystemPlotEx adapter from here on forwards its arguments by position to the
    ''' abstract member of the same name. Reordering parameters in one signature but not the other
    ''' would silently swap same-typed arguments such as record numbers or scale arrays. ByRef
    ''' parameters stay ByRef through the forward.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullHistogram
        PlotFullHistogram(lStartRecord, lEndRecord, fLevel, afValues, lLineColor, nLineStyle, nLineWidth, afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullIndicator
        PlotFullIndicator(nStartRecord, nEndRecord, afValues, lLineColor, nLineStyle, nLineWidth, afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullLine
        PlotFullLine(lStartRecord, fStartValue, lEndRecord, fEndValue, lLineColor, nLineStyle, nLineWidth, afScaleMinValue, afScaleMaxValue)
    End Sub

    ''' <summary>
    ''' Passes afMinScaleValue and afMaxScaleValue into the same slots that the other Full members
    ''' call afScaleMinValue and afScaleMaxValue.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single) Implements IOTSystemPlotEx.PlotFullMultiPolyLine
        PlotFullMultiPolyLine(afX, afY, anBox, anNumPoints, anStyleIndex, nNumLines, alLineColor, anLineStyle, anLineWidth, afMinScaleValue, afMaxScaleValue)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullPolyLine
        PlotFullPolyLine(anRecords, afValues, nNumValues, lLineColor, nLineStyle, nLineWidth, afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullScaleAuto(ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullScaleAuto
        PlotFullScaleAuto(afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub IOTSystemPlotEx_PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lScaleColor As Integer) Implements IOTSystemPlotEx.PlotFullScaleCustom
        PlotFullScaleCustom(nNumTicks, afValues, asText, afScaleMinValue, afScaleMaxValue, bDefaultLabels, lScaleColor)
    End Sub

    ''' <summary>
    ''' Two adapters implement the two IOTSystemPlotEx.PlotFullText overloads, and each reaches the
    ''' matching base overload purely by argument count.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullText
        PlotFullText(lRecord, fValue, sText, afScaleMinValue, afScaleMaxValue)
    End Sub

    ''' <summary>
    ''' ofont is ByRef here and in the abstract member, so a font object replaced by the override
    ''' reaches the interface caller.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotFullText
        PlotFullText(lRecord, fValue, sText, afScaleMinValue, afScaleMaxValue, fWidth, fHeight, oColor, ofont, nFormat)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceEngulfRect
        PlotPriceEngulfRect(lStartRec, lEndRec, fHighValue, fLowValue, lLineColor, nLineStyle, nLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceIndicator
        PlotPriceIndicator(lStartRecord, lEndRecord, afValues, lLineColor, nLineStyle, nLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceLine
        PlotPriceLine(lStartRecord, fStartValue, lEndRecord, fEndValue, lLineColor, nLineStyle, nLineWidth)
    End Sub

    ''' <summary>
    ''' Forwards to the six-argument abstract overload, not the four-argument form, so style and
    ''' width come from the caller.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotPriceVerticalMarker(ByVal lRecord As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceVerticalMarker
        PlotPriceVerticalMarker(lRecord, fHigh, fLow, lLineColor, nLineStyle, nLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceEllipse(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal fRadius As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceEllipse
        PlotPriceEllipse(nX1, fY1, fRadius, nLineColor, nLineStyle, nLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceArrow(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer) Implements IOTSystemPlotEx.PlotPriceArrow
        PlotPriceArrow(nX1, fY1, bArrowUp, nFillColor)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceLineEx
        PlotPriceLineEx(lStartRecord, fStartValue, nStartBarPos, lEndRecord, fEndValue, nEndBarPos, lLineColor, nLineStyle, nLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short) Implements IOTSystemPlotEx.PlotPriceMultiPolyLine
        PlotPriceMultiPolyLine(afX, afY, anBox, anNumPoints, anStyleIndex, nNumLines, alLineColor, anLineStyle, anLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPricePolyLine
        PlotPricePolyLine(anRecords, afValues, nNumValues, lLineColor, nLineStyle, nLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotPriceText
        PlotPriceText(lRecord, fValue, sText, fWidth, fHeight, oColor, oFont, nFormat)
    End Sub

    Private Sub IOTSystemPlotEx_PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlotEx.PlotPriceText
        PlotPriceText(lRecord, fValue, sText)
    End Sub

    Private ReadOnly Property IOTSystemPlotEx_PlotType() As enuPlotType Implements IOTSystemPlotEx.PlotType
        Get
            Return PlotType
        End Get
    End Property

    Private Sub IOTSystemPlotEx_PlotVolumeIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumeIndicator
        PlotVolumeIndicator(lStartRecord, lEndRecord, afValues, lLineColor, nLineStyle, nLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotVolumeLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumeLine
        PlotVolumeLine(lStartRecord, fStartValue, lEndRecord, fEndValue, lLineColor, nLineStyle, nLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumePolyLine
        PlotVolumePolyLine(anRecords, afValues, nNumValues, lLineColor, nLineStyle, nLineWidth)
    End Sub

    Private Sub IOTSystemPlotEx_PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotVolumeText
        PlotVolumeText(lRecord, fValue, sText, fWidth, fHeight, oColor, oFont, nFormat)
    End Sub

    Private Sub IOTSystemPlotEx_PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlotEx.PlotVolumeText
        PlotVolumeText(lRecord, fValue, sText)
    End Sub

    ''' <summary>
    ''' Reads return the COTDPBase as IOTDP. Writes cast the incoming IOTDP to COTDPBase, so Nothing
    ''' clears moDP, while an IOTDP of any other class throws InvalidCastException and leaves moDP
    ''' unchanged.
    ''' </summary>
    Private Property IOTSystemPlotEx_DP() As IOTDP Implements IOTSystemPlotEx.DP
        Get
            Return DP
        End Get
        Set(ByVal value As IOTDP)
            DP = CType(value, COTDPBase)
        End Set
    End Property

    ''' <summary>
    ''' The base class's adapter is Private and bound only to IOTSystemPlot, so IOTSystemPlotEx
    ''' needs this second one; both end in the same PlotFullSignals override.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotFullSignals(ByVal oSignals As IOTSignals, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullSignals
        PlotFullSignals(CType(oSignals, CSignalsExBase), afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub IOTSystemPlotEx_PlotVolumeSignals(ByVal oSignals As IOTSignals) Implements IOTSystemPlotEx.PlotVolumeSignals
        PlotVolumeSignals(CType(oSignals, CSignalsExBase))
    End Sub

    ''' <summary>
    ''' Same cast rule as the other signals adapters; this one serves only IOTSystemPlotEx.
    ''' </summary>
    Private Sub IOTSystemPlotEx_PlotPriceSignals(ByVal oSignals As IOTSignals) Implements IOTSystemPlotEx.PlotPriceSignals
        PlotPriceSignals(CType(oSignals, CSignalsExBase))
    End Sub

    ''' <summary>
    ''' Every argument except oDP is forwarded as is. oDP is cast to COTDPBase first, so an
    ''' incompatible IOTDP fails here before the override sees any argument.
    ''' </summary>
    Private Sub IOTSystemPlotEx_Initialize(ByVal oManager As IOTGraphManager, ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal nPlotType As enuPlotType, ByVal nPlotArea As enuPCDChartZone) Implements IOTSystemPlotEx.Initialize
        Initialize(oManager, CType(oDP, COTDPBase), nPeriodicity, nCompression, sCaption, nPlotType, nPlotArea)
    End Sub

End Class 'CSystemPlotExBase
