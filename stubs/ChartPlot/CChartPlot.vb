Option Strict Off
Option Explicit On

Imports CallaRo

''' <summary>
''' Stand-in for the platform's chart, written for this project: the plot surface that systems,
''' indicators and stops draw on (CSystemPlotBase/CSystemPlotExBase). It draws nothing; it records
''' what is plotted, each line as its values per bar and each marker, text or level as a mark, so
''' that the start can print it.
''' </summary>
Public Class CChartPlot
    Inherits CSystemPlotExBase

    ''' <summary>A plotted line: the value at each bar it covers, and its colour there where it has one</summary>
    Public Class CLine
        Public Name As String
        Public ReadOnly Values As New SortedDictionary(Of Integer, Single)
        Public ReadOnly Colors As New Dictionary(Of Integer, Integer)
    End Class

    ''' <summary>A mark: a line segment, text, level, arrow ... at a bar</summary>
    Public Class CMark
        Public Name As String
        Public Record As Integer
        Public Text As String
    End Class

    Public ReadOnly Lines As New List(Of CLine)
    Public ReadOnly Marks As New List(Of CMark)

    Private moManager As IOTGraphManager
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    Private msCaption As String = ""
    Private mnPlotType As enuPlotType
    Private mnPlotArea As enuPCDChartZone
    Private mbDisablePlotting As Boolean
    Private msName As String = ""
    Private mnTabIndex As Integer
    Private mbSelected As Boolean
    Private moChild As Object
    Private ReadOnly moGraphs As New List(Of IOTGraph)

    Private Sub AddLine(ByVal sName As String, ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afValues() As Single, Optional ByVal alColors() As Integer = Nothing)
        Dim oLine As New CLine With {.Name = sName & " " & (Lines.Count + 1)}
        For n As Integer = Math.Max(lStart, 0) To Math.Min(lEnd, afValues.Length - 1)
            oLine.Values(n) = afValues(n)
            If alColors IsNot Nothing AndAlso n < alColors.Length Then oLine.Colors(n) = alColors(n)
        Next
        Lines.Add(oLine)
    End Sub

    Private Sub AddPoints(ByVal sName As String, ByVal anRecords() As Integer, ByVal afValues() As Single, ByVal nNum As Integer)
        Dim oLine As New CLine With {.Name = sName & " " & (Lines.Count + 1)}
        For n As Integer = 0 To nNum - 1
            oLine.Values(anRecords(n)) = afValues(n)
        Next
        Lines.Add(oLine)
    End Sub

    ' Each line of a multi-polyline: its points (x the bar), in the colour of its style
    Private Sub AddMultiPolyLine(ByVal sName As String, ByVal afX(,) As Single, ByVal afY(,) As Single, ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, ByVal nNumLines As Integer, ByVal alLineColor() As Integer)
        For n As Integer = 0 To nNumLines - 1
            Dim oLine As New CLine With {.Name = sName & " " & (Lines.Count + 1)}
            For nPoint As Integer = 0 To anNumPoints(n) - 1
                oLine.Values(CInt(afX(n, nPoint))) = afY(n, nPoint)
                oLine.Colors(CInt(afX(n, nPoint))) = alLineColor(If(anStyleIndex IsNot Nothing AndAlso anStyleIndex(n) < alLineColor.Length, anStyleIndex(n), n))
            Next
            Lines.Add(oLine)
        Next
    End Sub

    Private Sub AddMark(ByVal sName As String, ByVal nRecord As Integer, ByVal sFormat As String, ByVal ParamArray aoArgs() As Object)
        Marks.Add(New CMark With {.Name = sName, .Record = nRecord, .Text = String.Format(sFormat, aoArgs)})
    End Sub

    Public Overrides ReadOnly Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer
        Get
            Return QBColor(nPaletteIndex And 15)
        End Get
    End Property

    Public Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Return mnPlotType
        End Get
    End Property

    Public Overrides Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        AddLine("PlotFullHistogram", lStartRecord, lEndRecord, afValues)
    End Sub

    Public Overrides Sub PlotFullIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        AddLine("PlotFullIndicator", lStartRecord, lEndRecord, afValues)
    End Sub

    Public Overrides Sub PlotFullLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        AddMark("PlotFullLine", lStartRecord, "{0}={1} to {2}={3}", lStartRecord, fStartValue, lEndRecord, fEndValue)
    End Sub

    Public Overrides Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        AddMultiPolyLine("PlotFullMultiPolyLine", afX, afY, anNumPoints, anStyleIndex, nNumLines, alLineColor)
    End Sub

    Public Overrides Sub PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        AddPoints("PlotFullPolyLine", anRecords, afValues, nNumValues)
    End Sub

    Public Overrides Sub PlotFullScaleAuto(ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        AddMark("PlotFullScaleAuto", 0, "scale")
    End Sub

    Public Overrides Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lScaleColor As Integer)
        AddMark("PlotFullScaleCustom", 0, "scale")
    End Sub

    Public Overrides Sub PlotFullSignals(ByVal oSignals As CSignalsExBase, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        AddMark("PlotFullSignals", 0, "signals")
    End Sub

    Public Overrides Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddMark("PlotPriceEngulfRect", lStartRec, "{0} to {1}, {2} to {3}", lStartRec, lEndRec, fLowValue, fHighValue)
    End Sub

    Public Overrides Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat)
        AddMark("PlotFullText", lRecord, "{0} at {1}", sText, fValue)
    End Sub

    Public Overrides Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        AddMark("PlotFullText", lRecord, "{0} at {1}", sText, fValue)
    End Sub

    Public Overrides Sub PlotFullHeatmap(ByVal fValue As Single, ByVal fMinValue As Single, ByVal fMaxValue As Single, ByVal nNumLines As Integer, ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef alLineColor() As Integer)
        AddLine("PlotFullHeatmap", lStartRecord, lEndRecord, Enumerable.Repeat(fValue, lEndRecord + 1).ToArray(), alLineColor)
    End Sub

    Public Overrides Sub PlotPriceIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddLine("PlotPriceIndicator", lStartRecord, lEndRecord, afValues)
    End Sub

    Public Overrides Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddMark("PlotPriceLine", lStartRecord, "{0}={1} to {2}={3}", lStartRecord, fStartValue, lEndRecord, fEndValue)
    End Sub

    Public Overrides Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddMark("PlotPriceLineEx", lStartRecord, "{0}={1} to {2}={3}", lStartRecord, fStartValue, lEndRecord, fEndValue)
    End Sub

    Public Overrides Sub PlotPriceLineExEx(ByVal fStartRecord As Single, ByVal fStartValue As Single, ByVal fEndRecord As Single, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddMark("PlotPriceLineExEx", CInt(fStartRecord), "{0}={1} to {2}={3}", fStartRecord, fStartValue, fEndRecord, fEndValue)
    End Sub

    Public Overrides Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short)
        AddMultiPolyLine("PlotPriceMultiPolyLine", afX, afY, anNumPoints, anStyleIndex, nNumLines, alLineColor)
    End Sub

    Public Overrides Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddPoints("PlotPricePolyLine", anRecords, afValues, nNumValues)
    End Sub

    Public Overrides Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat)
        AddMark("PlotPriceText", lRecord, "{0} at {1}", sText, fValue)
    End Sub

    Public Overrides Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)
        AddMark("PlotPriceText", lRecord, "{0} at {1}", sText, fValue)
    End Sub

    Public Overrides Sub PlotPriceVerticalMarker(ByVal lRecord As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddMark("PlotPriceVerticalMarker", lRecord, "{0} to {1}", fLow, fHigh)
    End Sub

    Public Overrides Sub PlotPriceEllipse(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal fRadius As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddMark("PlotPriceEllipse", nX1, "{0}", fY1)
    End Sub

    Public Overrides Sub PlotPriceArrow(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer)
        AddMark("PlotPriceArrow", nX1, "{0}", fY1)
    End Sub

    Public Overrides Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat)
        AddMark("PlotVolumeText", lRecord, "{0} at {1}", sText, fValue)
    End Sub

    Public Overrides Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)
        AddMark("PlotVolumeText", lRecord, "{0} at {1}", sText, fValue)
    End Sub

    Public Overrides Sub PlotVolumeLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddMark("PlotVolumeLine", lStartRecord, "{0}={1} to {2}={3}", lStartRecord, fStartValue, lEndRecord, fEndValue)
    End Sub

    Public Overrides Sub PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddPoints("PlotVolumePolyLine", anRecords, afValues, nNumValues)
    End Sub

    Public Overrides Sub PlotVolumeIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddLine("PlotVolumeIndicator", lStartRecord, lEndRecord, afValues)
    End Sub

    Public Overrides Sub PlotVolumeSignals(ByVal oSignals As CSignalsExBase)
        AddMark("PlotVolumeSignals", 0, "signals")
    End Sub

    Public Overrides Sub PlotFullDotsWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByVal alLineColor() As Integer, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
        AddMark("PlotFullDotsWithColors", lStartRecord, "{0} to {1} at {2}", lStartRecord, lEndRecord, fLevel)
    End Sub

    Public Overrides Sub PlotFullHistogramWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByVal afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
        AddLine("PlotFullHistogramWithColors", lStartRecord, lEndRecord, afValues, alLineColor)
    End Sub

    Public Overrides Sub PlotFullIndicatorWithColors(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByVal afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
        AddLine("PlotFullIndicatorWithColors", nStartRecord, nEndRecord, afValues)
    End Sub

    Public Overrides Sub PlotFullPolyLineWithColors(ByVal anRecords() As Integer, ByVal afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
        AddPoints("PlotFullPolyLineWithColors", anRecords, afValues, nNumRec)
    End Sub

    Public Overrides Sub PlotPriceIndicatorWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddLine("PlotPriceIndicatorWithColors", lStartRecord, lEndRecord, afValues)
    End Sub

    Public Overrides Sub PlotPricePolyLineWithColors(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddPoints("PlotPricePolyLineWithColors", anRecords, afValues, nNumRec)
    End Sub

    Public Overrides Sub PlotVolumeIndicatorWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddLine("PlotVolumeIndicatorWithColors", lStartRecord, lEndRecord, afValues)
    End Sub

    Public Overrides Sub PlotVolumePolyLineWithColors(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        AddPoints("PlotVolumePolyLineWithColors", anRecords, afValues, nNumRec)
    End Sub

    Public Overrides Sub AddGraph(ByVal oGraphToAdd As IOTGraph, ByVal nZone As enuPCDChartZone)
        moGraphs.Add(oGraphToAdd)
    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            Return msCaption
        End Get
    End Property

    Public Overrides Function GetChild() As Object
        Return moChild
    End Function

    Public Overrides Sub SetChild(ByVal oVal As Object)
        moChild = oVal
    End Sub

    Public Overrides ReadOnly Property Compression() As Short
        Get
            Return mnCompression
        End Get
    End Property

    Public Overrides Function ContainsGraph(ByVal oFindGraph As IOTGraph) As Boolean
        Return moGraphs.Contains(oFindGraph)
    End Function

    Public Overrides Property DisablePlotting() As Boolean
        Get
            Return mbDisablePlotting
        End Get
        Set(ByVal value As Boolean)
            mbDisablePlotting = value
        End Set
    End Property

    Public Overrides Function GetGraph(ByVal lIndex As Integer) As IOTGraph
        Return moGraphs(lIndex)
    End Function

    Public Overrides ReadOnly Property GraphManager() As IOTGraphManager
        Get
            Return moManager
        End Get
    End Property

    Public Overrides Sub Initialize(ByVal oManager As IOTGraphManager, ByVal oDP As COTDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal nPlotType As enuPlotType, ByVal nPlotArea As enuPCDChartZone)
        moManager = oManager
        DP = oDP
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        msCaption = sCaption
        mnPlotType = nPlotType
        mnPlotArea = nPlotArea
    End Sub

    Public Overrides Function MouseHandled(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Return False
    End Function

    Public Overrides Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal value As String)
            msName = value
        End Set
    End Property

    Public Overrides Function NumGraphs() As Integer
        Return moGraphs.Count
    End Function

    Public Overrides ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Public Overrides Property PlotArea() As enuPCDChartZone
        Get
            Return mnPlotArea
        End Get
        Set(ByVal value As enuPCDChartZone)
            mnPlotArea = value
        End Set
    End Property

    Public Overrides Property TabIndex() As Integer
        Get
            Return mnTabIndex
        End Get
        Set(ByVal value As Integer)
            mnTabIndex = value
        End Set
    End Property

    ' Each signal handed: its bar, date, signal (SignalName) and the price it is drawn at
    Public Overrides Sub PlotPriceSignals(ByVal oSignals As CSignalsExBase)
        For n As Integer = 0 To oSignals.NumberOfSignals - 1
            AddMark("PlotPriceSignals", oSignals.ArrRecordNumbers(n), "{0:yyyy-MM-dd} {1} at {2}", DP.Date(oSignals.ArrRecordNumbers(n)), SignalName(oSignals.ArrSignals(n)), oSignals.ArrPlotAtValues(n))
        Next
    End Sub

    ' The signal's own name (its first member; the later ones are other names for the same value), as the start prints a system's
    Public Shared Function SignalName(ByVal nSignal As enuSignals) As String
        For Each oField As Reflection.FieldInfo In GetType(enuSignals).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            If CType(oField.GetValue(Nothing), enuSignals) = nSignal Then Return oField.Name.Replace("enuSignals", "")
        Next
        Return nSignal.ToString()
    End Function

    Public Overrides Property Selected() As Boolean
        Get
            Return mbSelected
        End Get
        Set(ByVal value As Boolean)
            mbSelected = value
        End Set
    End Property

    Public Overrides Sub Terminate(ByVal bGraphsOnly As Boolean)
        moGraphs.Clear()
    End Sub
End Class
