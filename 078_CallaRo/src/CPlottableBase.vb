' Serves as the abstract base of chart plottables that implement INSPlottable. It holds a
' description, per-line drawing settings, numeric and string parameters with display and
' optimization ranges, heatmap and market vision modes, and a symbol and timeframe binding.
' Derived classes fill it through the Initialize methods. InitializeParameters derives placeholder
' display and optimization ranges from each fixed value for whatever
' InitializeParameterDisplaySettings and InitializeOptimization have not yet supplied, steered by
' private set flags. Compare gives a field-by-field ordering, so two plottables with the same
' settings compare as equal. A data reference taken from goIDataServer in AdjustDP is held until
' Dispose or the next symbol resolution.
Imports PrilaVikTypes
Imports NSPluginSDK
Imports PelviLix.ModuleConstant
Imports PelviLix.ModuleParsing
Imports PelviLix.VBSpecials

''' <summary>
''' Implements IComparer and IComparable through one Compare method, and IDisposable to give back
''' the data reference. Most members are Overridable, so calls made from inside the class, such as
''' NumLines in the constructor, go to a derived override when one exists.
''' </summary>
Public MustInherit Class CPlottableBase
	Implements INSPlottable, IComparable, IComparer, IDisposable

#Region "Variables"

#Region "Data"

	''' <summary>
	''' When a library is assigned through Library, LibraryID, Proprietary and MenuCategory read
	''' from it instead of the local fields mnLibraryId, mbProprietary and msMenuCategory.
	''' </summary>
	Private moLibrary As CLibraryBase
	Protected mnLibraryId As Integer

	Protected mbProprietary As Boolean
	''' <summary>
	''' mbHeatMap and mbMarketVision are switched on by MakeHeatmap and MakeMarketVision, which also
	''' load default settings; nothing in this class switches them off again.
	''' </summary>
	Protected mbHeatMap As Boolean
	Protected mbMarketVision As Boolean
	Protected mbCloud As Boolean
	Protected mbHidden As Boolean


	Protected msName As String
	Protected msShortName As String
	Protected msAbbreviation As String
	Protected msSummary As String ' Used for the Chart Explorer
	Protected msDescription As String
	Protected msMenuCategory As String = ""
	Protected mbEnabled As Boolean
	Private mbDescriptionSet As Boolean
	Protected mbSignalsBased As Boolean

	Protected mbDisplayCaption As Boolean = True

	Protected moParent As CSystemPlotBase

	'Crosshair
	Protected mfCrosshairValue As Single = 0

#End Region

#Region "Display - Lines"

	''' <summary>
	''' mnNumLines is the count the rest of the class loops over. InitializeDisplaySettings sizes
	''' the line arrays below to it, and ResetLines sets it to zero with empty arrays.
	''' </summary>
	Protected mnNumLines As Integer
	Protected masLineName() As String
	Protected manLineColorDefault() As Integer
	Protected manLineStyleDefault() As enuLineStyle
	Protected manLineWidthDefault() As Short
	''' <summary>
	''' Current colors are held as Win32 color integers produced by ColorTranslator.ToWin32, which
	''' carry no alpha; LineColor converts to and from Color at the boundary.
	''' </summary>
	Protected manLineColor() As Integer
	Protected manLineStyle() As enuLineStyle
	Protected manLineWidth() As Short

	''' <summary>
	''' The Changed arrays are seeded with the defaults in InitializeDisplaySettings. Apart from
	''' ResetLines, they are touched only by the LineColorChanged, LineWidthChanged and
	''' LineStyleChanged properties, separately from the current values.
	''' </summary>
	Protected manLineColorChanged() As Integer
	Protected manLineWidthChanged() As Short
	Protected manLineStyleChanged() As enuLineStyle 'these are not set from the chart but rather from the image on the dialog

	Protected moDescriptiveImage As Image

	Private mbDisplaySettingsSet As Boolean

#End Region

#Region "Display - Parameter"

	''' <summary>
	''' Per-parameter display ranges, indexed by parameter number; when one of these arrays is
	''' Nothing, ParameterDisplayMin and ParameterDisplayMax fall back to the optimization range.
	''' </summary>
	Protected mafMinDisplayValue() As Single
	Protected mafMaxDisplayValue() As Single
	''' <summary>
	''' manEnumCount(i) gives how many entries of manEnumValues(i) and masEnumNames(i) belong to
	''' enum parameter i; the jagged arrays pair each numeric value with its display name by
	''' position.
	''' </summary>
	Protected manEnumCount() As Integer
	Protected manEnumValues()() As Integer
	Protected masEnumNames()() As String

	''' <summary>
	''' Set once display ranges have been supplied. InitializeParameters then resizes the existing
	''' ranges instead of replacing them with placeholders, and InitializeOptimization no longer
	''' copies its ranges into them.
	''' </summary>
	Private mbParamDisplaySet As Boolean
#End Region

#Region "Parameters"

	''' <summary>
	''' mnNumParameters drives every per-parameter loop, and the arrays are expected to hold at
	''' least this many entries; the NumParameters setter changes only the count.
	''' </summary>
	Protected mnNumParameters As Integer
	Protected masParamName() As String
	Protected manParamType() As enuParamType
	Protected mabParamUsesUnit() As Boolean
	''' <summary>
	''' Current values; string parameters keep 0 here and carry their text in masParamValueString
	''' instead.
	''' </summary>
	Protected mafParamValue() As Single

	''' <summary>
	''' Set by InitializeParameters; until then ParameterType reports Float for any index and
	''' WarmupPeriod throws.
	''' </summary>
	Private mbParamSet As Boolean

	Protected mnNumParametersString As Integer
	''' <summary>
	''' Maps each string slot to the parameter index it belongs to. For example, with string
	''' parameters at indices 1 and 3 it holds {1, 3}, and ParameterValueString(3) reads
	''' masParamValueString(1).
	''' </summary>
	Protected manParamIndexString() As Integer
	Protected masParamValueString() As String
	Protected masParamFixValueString() As String

	Private mbParamStringSet As Boolean

	' Used by Optimization
	Protected mafParamMinValue() As Single
	''' <summary>
	''' Optimization range per parameter: minimum, maximum and step, plus whether the parameter
	''' takes part (mabParamOptimized) and the value chosen for it during a run (mafParamOptimize,
	''' zeroed by InitializeOptimization).
	''' </summary>
	Protected mafParamMaxValue() As Single
	Protected mafParamIncValue() As Single
	Protected mafParamFixValue() As Single
	Protected mafParamOptimize() As Single
	Protected mabParamOptimized() As Boolean

	''' <summary>
	''' Set by InitializeOptimization. While False, InitializeParameters and
	''' InitializeParameterDisplaySettings rebuild the optimization arrays from scratch; once True,
	''' InitializeParameters only resizes them.
	''' </summary>
	Private mbParamOptimizationSet As Boolean
#End Region

#Region "Heatmap"

	''' <summary>
	''' Heatmap sweep settings: which parameter is varied, and the range and step it runs over.
	''' While mbHeatMap is set, ShortNameParam and ParametersDescription show that parameter as "min
	''' to max" instead of its value.
	''' </summary>
	Protected mnHeatmapParameterIndex As Integer
	Protected mfHeatmapParameterMinimum As Single
	Protected mfHeatmapParameterMaximum As Single
	Protected mfHeatmapParameterIncrement As Single
	''' <summary>
	''' These three colors are shared by heatmap and market vision modes; MakeHeatmap and
	''' MakeMarketVision each load their own defaults into them.
	''' </summary>
	Protected moHeatmapLowColor As Color
	Protected moHeatmapMiddleColor As Color
	Protected moHeatmapHighColor As Color

#End Region

#Region "Market Vision"

	''' <summary>
	''' Market vision binning settings, loaded with defaults by MakeMarketVision and compared field
	''' by field in Compare.
	''' </summary>
	Protected mnMTVisionBinMethod As enuMTVisionBinMethod
	Protected mfMTVBinMin As Single
	Protected mfMTVBinMax As Single
	Protected mnMTVBinNumbers As Integer
	Protected msMTVBinCustom As String

#End Region

#Region "Symbol and Timeframe"

	''' <summary>
	''' mnPlotType is the first key Compare sorts on; this class only reads it, so any other value
	''' has to come from a derived class.
	''' </summary>
	Protected mnPlotType As enuPlotType = enuPlotType.enuPlotTypeNone
	Protected msSymbol As String = ""
	Protected msCountry As String = ""
	Protected msExchange As String = ""
	Protected mnSymbolType As enuSymbolType = enuSymbolType.enuSymbolTypeInvalid
	''' <summary>
	''' Timeframe and timeframe method take part in Compare; the fixed timeframe string is only
	''' stored and returned.
	''' </summary>
	Protected mnTimeframe As Integer = 0
	Protected msFixedTimeframe As String = String.Empty
	Protected mnTimeframeMethod As enuHigherTimeframesMethod = enuHigherTimeframesMethod.enuAlign
    ''' <summary>
    ''' mbSymbolResolved records that AdjustDP has looked up country, exchange and type for msSymbol
    ''' and holds moDataReference for it. SetSymbol and Dispose clear it, so the next AdjustDP
    ''' resolves again.
    ''' </summary>
    Protected mbSymbolResolved As Boolean
    Protected moDataReference As IOTRTData
#End Region

#Region "Plot Property"

	' The enumerator defines, which parameter exist
	<System.Runtime.InteropServices.Guid("11BD5515-21A8-4231-8220-9CA90D2353BC")>
	Public Enum GivenProperty As Integer
		''' <summary>
		''' Values run 0 to 4 in declaration order. One GivenProperty per line is kept in
		''' manPlotProperty and reset to None by the constructor and by InitializeDisplaySettings.
		''' </summary>
		None = 0
		Color
		ColorWidth
		All
		ColorWidthStyle = 4
	End Enum

	Protected manPlotProperty() As GivenProperty

#End Region

#Region "Strategy"

	''' <summary>
	''' Stored and returned by StrategyBlock and StrategyName; nothing else in this class reads
	''' them.
	''' </summary>
	Private moStrategyBlock As CStrategyBlockBase
	Private msStrategyName As String

    ''' <summary>
    ''' Whether the Plottable was clicked with the right mouse button
    ''' </summary>
    Private mbRightClickGraph As Boolean

#End Region

#End Region

#Region "New / Dispose"
	''' <summary>
	''' NumLines is Overridable and returns mnNumLines, which is still zero here. Unless a derived
	''' class overrides it, these arrays are created empty and the loop does not run.
	''' </summary>
	Public Sub New()

		ReDim manLineColor(NumLines - 1)
		ReDim manLineWidth(NumLines - 1)
		ReDim manLineStyle(NumLines - 1)
		ReDim manPlotProperty(NumLines - 1)

		For i As Integer = 0 To NumLines - 1
			manLineColor(i) = ColorTranslator.ToWin32(LineColorDefault(i))
			manLineStyle(i) = LineStyleDefault(i)
			manLineWidth(i) = 1
			manPlotProperty(i) = GivenProperty.None
		Next
		mbSignalsBased = False
		mbHidden = False

	End Sub

	''' <summary>
	''' ReDim with an upper bound of -1 leaves zero-length arrays rather than Nothing, so Length
	''' checks and For loops over them stay valid. InitializeDisplaySettings is then needed to give
	''' the plottable lines again.
	''' </summary>
	Public Overridable Sub ResetLines()
		mnNumLines = 0

		ReDim masLineName(-1)
		ReDim manLineColorDefault(-1)
		ReDim manLineStyleDefault(-1)
		ReDim manLineWidthDefault(-1)
		ReDim manLineColor(-1)
		ReDim manLineStyle(-1)
		ReDim manLineWidth(-1)
		ReDim manLineColorChanged(-1)
		ReDim manLineWidthChanged(-1)
		ReDim manLineStyleChanged(-1)
	End Sub

	''' <summary>
	''' Clears all four parameter set flags, so a following InitializeParameters takes the branch
	''' that rebuilds display and optimization ranges from placeholders instead of resizing existing
	''' ones.
	''' </summary>
	Public Overridable Sub ResetParameters()
		ReDim mafMinDisplayValue(-1)
		ReDim mafMaxDisplayValue(-1)
		ReDim manEnumCount(-1)
		ReDim manEnumValues(-1)
		masEnumNames = Nothing
		mbParamDisplaySet = False

		mnNumParameters = 0

		ReDim masParamName(-1)
		ReDim manParamType(-1)
		ReDim mabParamUsesUnit(-1)
		ReDim mafParamValue(-1)

		mbParamSet = False

		mnNumParametersString = 0

		ReDim manParamIndexString(-1)
		ReDim masParamValueString(-1)
		ReDim masParamFixValueString(-1)

		mbParamStringSet = False

		ReDim mafParamMinValue(-1)
		ReDim mafParamMaxValue(-1)
		ReDim mafParamIncValue(-1)
		ReDim mafParamFixValue(-1)
		ReDim mafParamOptimize(-1)
		ReDim mabParamOptimized(-1)

		mbParamOptimizationSet = False
	End Sub

#End Region

	''' <summary>
	''' Hands the data reference back to goIDataServer and clears mbSymbolResolved, so a later
	''' AdjustDP resolves the symbol and takes a new reference. A second call does nothing because
	''' the reference is already Nothing.
	''' </summary>
	Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If Not moDataReference Is Nothing Then
            goIDataServer.FreeDataReference(moDataReference, Nothing, Nothing)
            moDataReference = Nothing
            mbSymbolResolved = False
        End If
    End Sub

#Region "IComparer"
	''' <summary>
	''' Orders two plottables by a fixed chain of keys and returns at the first difference. The keys
	''' are plot type, name, parameter count and line count; then each parameter's type and value;
	''' then the heatmap and market vision flags, symbol, timeframe and timeframe method. Last come
	''' either the heatmap or market vision settings with the shared colors, or each line's color,
	''' style and width. A result of 0 means every compared setting matches.
	''' </summary>
	Public Overridable Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
		Dim oLayerX As CPlottableBase
		Dim oLayerY As CPlottableBase
		Dim i As Integer

		' Both arguments must derive from CPlottableBase; any other type raises ArgumentException
		' with both objects' text in the message.
		If Not (TypeOf x Is CPlottableBase) Or
		 Not (TypeOf y Is CPlottableBase) Then
			Throw New ArgumentException("Invalid object type (!=CPlottableBase).", x.ToString() & "; " & y.ToString)
		End If

		oLayerX = CType(x, CPlottableBase)
		oLayerY = CType(y, CPlottableBase)

		' Enum keys are subtracted, so the sign follows their numeric order; for example, plot
		' types 3 and 1 give 2.
		If oLayerX.PlotType <> oLayerY.PlotType Then
			Return CInt(oLayerX.PlotType - oLayerY.PlotType)
		ElseIf String.Compare(oLayerX.Name, oLayerY.Name) <> 0 Then
			Return String.Compare(oLayerX.Name, oLayerY.Name)
        ElseIf oLayerX.NumParameters <> oLayerY.NumParameters Then
            Return oLayerX.NumParameters - oLayerY.NumParameters
        ElseIf oLayerX.NumLines <> oLayerY.NumLines Then
            Return oLayerX.NumLines - oLayerY.NumLines
        Else
            ' The parameter counts are equal at this point, so indexing oLayerY with X's parameter
            ' indices stays in range.
            For i = 0 To oLayerX.NumParameters - 1
                If oLayerX.ParameterType(i) <> oLayerY.ParameterType(i) Then
                    Return CInt(oLayerX.ParameterType(i) - oLayerY.ParameterType(i))
                Else
                    Select Case oLayerX.ParameterType(i)
                        Case enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod
                            ' When X is a heatmap, the swept parameter's own value is skipped; its
                            ' sweep range, compared further down when both are heatmaps, stands in
                            ' for it.
                            If Not oLayerX.Heatmap OrElse Not i = oLayerX.HeatmapParameterIndex Then
                                If oLayerX.ParameterValue(i) > oLayerY.ParameterValue(i) Then
                                    Return 1
                                ElseIf oLayerX.ParameterValue(i) < oLayerY.ParameterValue(i) Then
                                    Return -1
                                End If
                            End If

                        Case enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypePlot
                            If oLayerX.ParameterValue(i) > oLayerY.ParameterValue(i) Then
                                Return 1
                            ElseIf oLayerX.ParameterValue(i) < oLayerY.ParameterValue(i) Then
                                Return -1
                            End If

                        ' String parameters compare their text with String.Compare, which is
                        ' culture-sensitive and case-sensitive by default.
                        Case enuParamType.enuParamTypeString
                            If String.Compare(oLayerX.ParameterValueString(i), oLayerY.ParameterValueString(i)) <> 0 Then
                                Return String.Compare(oLayerX.ParameterValueString(i), oLayerY.ParameterValueString(i))
                            End If
                    End Select
                End If
            Next

            ' These differences order the study whose flag is set, or whose value is larger,
            ' after the other one.
            If oLayerX.Heatmap <> oLayerY.Heatmap Then
                Return If(oLayerX.Heatmap, 1, -1)
            ElseIf oLayerX.MarketVision <> oLayerY.MarketVision Then
                Return If(oLayerX.MarketVision, 1, -1)
            ElseIf String.Compare(oLayerX.Symbol, oLayerY.Symbol) <> 0 Then
                ' Symbols compare case-sensitively here, while AdjustDP matches them ignoring
                ' case.
                Return String.Compare(oLayerX.Symbol, oLayerY.Symbol)
            ElseIf oLayerX.Timeframe <> oLayerY.Timeframe Then
                Return If(oLayerX.Timeframe > oLayerY.Timeframe, 1, -1)
            ElseIf oLayerX.TimeframeMethod <> oLayerY.TimeframeMethod Then
                Return CInt(oLayerX.TimeframeMethod - oLayerY.TimeframeMethod)
            Else
                ' Only X's flags are tested here. The flag comparisons above have already returned
                ' for any mismatch, so Y is in the same mode.
                If oLayerX.Heatmap OrElse oLayerX.MarketVision Then
                    If oLayerX.Heatmap Then
                        If oLayerX.HeatmapParameterIndex > oLayerY.HeatmapParameterIndex Then
                            Return 1
                        ElseIf oLayerX.HeatmapParameterIndex < oLayerY.HeatmapParameterIndex Then
                            Return -1
                        ElseIf oLayerX.HeatmapParameterMinimum > oLayerY.HeatmapParameterMinimum Then
                            Return 1
                        ElseIf oLayerX.HeatmapParameterMinimum < oLayerY.HeatmapParameterMinimum Then
                            Return -1
                        ElseIf oLayerX.HeatmapParameterMaximum > oLayerY.HeatmapParameterMaximum Then
                            Return 1
                        ElseIf oLayerX.HeatmapParameterMaximum < oLayerY.HeatmapParameterMaximum Then
                            Return -1
                        ElseIf oLayerX.HeatmapParameterIncrement > oLayerY.HeatmapParameterIncrement Then
                            Return 1
                        ElseIf oLayerX.HeatmapParameterIncrement < oLayerY.HeatmapParameterIncrement Then
                            Return -1
                        End If
                    ElseIf oLayerX.MarketVision Then
                        If oLayerX.MTVBinMethod <> oLayerY.MTVBinMethod Then
                            Return If(oLayerX.MTVBinMethod > oLayerY.MTVBinMethod, 1, -1)
                        ElseIf oLayerX.MTVBinMinimum <> oLayerY.MTVBinMinimum Then
                            Return If(oLayerX.MTVBinMinimum > oLayerY.MTVBinMinimum, 1, -1)
                        ElseIf oLayerX.MTVBinMaximum <> oLayerY.MTVBinMaximum Then
                            Return If(oLayerX.MTVBinMaximum > oLayerY.MTVBinMaximum, 1, -1)
                        ElseIf oLayerX.MTVBinNumbers <> oLayerY.MTVBinNumbers Then
                            Return If(oLayerX.MTVBinNumbers > oLayerY.MTVBinNumbers, 1, -1)
                        ElseIf oLayerX.msMTVBinCustom <> oLayerY.msMTVBinCustom Then
                            Return If(oLayerX.msMTVBinCustom > oLayerY.msMTVBinCustom, 1, -1)
                        End If
                    End If

                    ' Heatmap and market vision both use the three shared colors, so the colors
                    ' are compared for either mode; ToArgb turns each Color into one integer for
                    ' ordering.
                    If oLayerX.HeatmapLowColor.ToArgb <> oLayerY.HeatmapLowColor.ToArgb Then
                        If oLayerX.HeatmapLowColor.ToArgb > oLayerY.HeatmapLowColor.ToArgb Then
                            Return 1
                        Else
                            Return -1
                        End If
                    ElseIf oLayerX.HeatmapMiddleColor.ToArgb <> oLayerY.HeatmapMiddleColor.ToArgb Then
                        If oLayerX.HeatmapMiddleColor.ToArgb > oLayerY.HeatmapMiddleColor.ToArgb Then
                            Return 1
                        Else
                            Return -1
                        End If
                    ElseIf oLayerX.HeatmapHighColor.ToArgb <> oLayerY.HeatmapHighColor.ToArgb Then
                        If oLayerX.HeatmapHighColor.ToArgb > oLayerY.HeatmapHighColor.ToArgb Then
                            Return 1
                        Else
                            Return -1
                        End If
                    End If
                Else
                    ' Plain plottables compare line by line. LineColor rebuilds a Color from the
                    ' stored Win32 integer, so only red, green and blue take part in the color
                    ' comparison.
                    For i = 0 To oLayerX.NumLines - 1
                        If oLayerX.LineColor(i).ToArgb <> oLayerY.LineColor(i).ToArgb Then
                            If oLayerX.LineColor(i).ToArgb > oLayerY.LineColor(i).ToArgb Then
                                Return 1
                            Else
                                Return -1
                            End If
                        ElseIf oLayerX.LineStyle(i) <> oLayerY.LineStyle(i) Then
                            Return oLayerX.LineStyle(i) - oLayerY.LineStyle(i)
                        ElseIf oLayerX.LineWidth(i) <> oLayerY.LineWidth(i) Then
                            Return oLayerX.LineWidth(i) - oLayerY.LineWidth(i)
                        End If
                    Next
                End If

                ' Reached when every key matched, including the case where both are heatmaps or
                ' market vision plots with identical settings and colors.
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' CompareTo and CompareTo1 both pass Me as the first argument, so a positive result means this
    ''' instance sorts after obj.
    ''' </summary>
    Public Overridable Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return Compare(Me, obj)
    End Function

#End Region

#Region "Initialization"
    ''' <summary>
    ''' Core overload that the others forward to. It always clears the summary and leaves the
    ''' abbreviation untouched, which is why the abbreviation overload sets msAbbreviation after
    ''' forwarding.
    ''' </summary>
    Public Overridable Sub InitializeDescription(nLibraryId As Integer, ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)

        mnLibraryId = nLibraryId
        msName = sName
        msShortName = sShortName
        msDescription = sDescription
        msSummary = ""

        mbDescriptionSet = True

    End Sub

    ''' <summary>
    ''' Overloads without a library id pass 0, which LibraryID returns while no library object is
    ''' attached.
    ''' </summary>
    Public Overridable Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        InitializeDescription(0, sName, sShortName, sDescription)
    End Sub

    Public Overridable Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String, ByVal sAbbreviation As String)
        InitializeDescription(0, sName, sShortName, sDescription)
        msAbbreviation = sAbbreviation
    End Sub

    Public Overridable Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String)
        InitializeDescription(0, sName, sShortName, "")
    End Sub

    Public Overridable Sub InitializeMenuCategory(ByVal sMenuCategory As String)
        msMenuCategory = sMenuCategory
    End Sub

#Region "Display - Lines"

    ''' <summary>
    ''' Sizes every per-line array to nNumLines and fills defaults and current values from the
    ''' optional arrays; each array that is given needs at least nNumLines entries. Line names are
    ''' kept as the caller's array reference, not copied. Rebuilding resets every current value,
    ''' changed value and line property to its default.
    ''' </summary>
    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As Color, ByVal anLineStyleDefault() As enuLineStyle, ByVal anLineWidthDefault() As Short, ByVal oDescriptiveImage As Image)
        Dim i As Integer

        mnNumLines = nNumLines

        masLineName = asLineName

        ReDim manLineColorDefault(nNumLines - 1)
        ReDim manLineStyleDefault(nNumLines - 1)
        ReDim manLineWidthDefault(nNumLines - 1)
        ReDim manLineColor(nNumLines - 1)
        ReDim manLineStyle(nNumLines - 1)
        ReDim manLineWidth(nNumLines - 1)
        ReDim manPlotProperty(nNumLines - 1)


        ReDim manLineColorChanged(nNumLines - 1)
        ReDim manLineWidthChanged(nNumLines - 1)
        ReDim manLineStyleChanged(nNumLines - 1)

        For i = 0 To mnNumLines - 1
            'not each CPlottableBase must have a DefaultStyle
            'and DefaultWidth

            If Not anLineStyleDefault Is Nothing Then
                manLineStyleDefault(i) = anLineStyleDefault(i)
            Else
                manLineStyleDefault(i) = enuLineStyle.enuLineStyleFirst
            End If

            If Not anLineWidthDefault Is Nothing Then
                manLineWidthDefault(i) = anLineWidthDefault(i)
            Else
                manLineWidthDefault(i) = 1
            End If

            If Not anLineColorDefault Is Nothing Then
                manLineColorDefault(i) = ColorTranslator.ToWin32(anLineColorDefault(i))
            Else
                ' Without colors, lines cycle through red, green, blue and purple by index; six
                ' lines get red, green, blue, purple, red, green.
                Select Case i Mod 4
                    Case 0
                        manLineColorDefault(i) = ColorTranslator.ToWin32(Color.Red)
                    Case 1
                        manLineColorDefault(i) = ColorTranslator.ToWin32(Color.Green)
                    Case 2
                        manLineColorDefault(i) = ColorTranslator.ToWin32(Color.Blue)
                    Case 3
                        manLineColorDefault(i) = ColorTranslator.ToWin32(Color.Purple)
                End Select
            End If

            ' Current and changed values start equal to the defaults and are independent
            ' afterwards; writing LineColorChanged does not alter LineColor.
            manLineColor(i) = manLineColorDefault(i)
            manLineStyle(i) = manLineStyleDefault(i)
            manLineWidth(i) = manLineWidthDefault(i)
            manPlotProperty(i) = GivenProperty.None


            manLineColorChanged(i) = manLineColorDefault(i)
            manLineStyleChanged(i) = manLineStyleDefault(i)
            manLineWidthChanged(i) = manLineWidthDefault(i)
        Next

        moDescriptiveImage = oDescriptiveImage

        mbDisplaySettingsSet = True
    End Sub

    ''' <summary>
    ''' The shorter overloads pass Nothing for whatever they omit, which selects the defaults in the
    ''' loop above; the descriptive image then defaults to none.
    ''' </summary>
    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As Color, ByVal anLineStyleDefault() As enuLineStyle, ByVal anLineWidthDefault() As Short)
        InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, anLineStyleDefault, anLineWidthDefault, Nothing)
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As Color, ByVal anLineStyleDefault() As enuLineStyle)
        InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, anLineStyleDefault, Nothing, Nothing)
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As Color)
        InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, Nothing, Nothing, Nothing)
    End Sub
    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String)
        InitializeDisplaySettings(nNumLines, asLineName, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer)
        InitializeDisplaySettings(nNumLines, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Colors without names: LineName then falls back to its ordinal names such as "First Line".
    ''' </summary>
    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal anLineColorDefault() As Color)
        InitializeDisplaySettings(nNumLines, Nothing, anLineColorDefault, Nothing, Nothing, Nothing)
    End Sub

#End Region

#Region "Display - Parameter"

    ''' <summary>
    ''' Stores the display range and enum arrays by reference. While no optimization data has been
    ''' given, it also seeds the optimization arrays: the ranges become copies of the display
    ''' ranges, and every non-string parameter gets step 1 and is not optimized. afMinDisplayValue
    ''' and afMaxDisplayValue must not be Nothing here, because their lengths are read.
    ''' </summary>
    Public Overridable Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, ByVal afMaxDisplayValue() As Single, ByVal abParamUsesUnit() As Boolean, ByVal anEnumCount() As Integer, ByVal anEnumValues()() As Integer, ByVal asEnumNames()() As String)
        mafMinDisplayValue = afMinDisplayValue
        mafMaxDisplayValue = afMaxDisplayValue
        mabParamUsesUnit = abParamUsesUnit
        manEnumCount = anEnumCount
        manEnumValues = anEnumValues
        masEnumNames = asEnumNames

        'give them a default value 
        'neu 29.08.2008, Performanceverbesserung
        'wenn nicht hier initialisiert, muss sie im GetOptimSummary
        ' geschehen
        If mbParamOptimizationSet = False Then
            ' The step, flag and chosen-value arrays follow mnNumParameters and read manParamType.
            ' Calling this after InitializeParameters therefore gives the optimization ranges the
            ' display ranges. Called before it, mnNumParameters is still 0, and
            ' InitializeParameters later replaces these arrays with placeholder ranges.
            ReDim mafParamIncValue(mnNumParameters - 1)
            ReDim mabParamOptimized(mnNumParameters - 1)
            ReDim mafParamOptimize(mnNumParameters - 1)

            ReDim mafParamMinValue(afMinDisplayValue.Length - 1)
            ReDim mafParamMaxValue(afMaxDisplayValue.Length - 1)
            ' Array.Copy gives the optimization ranges their own arrays, so later edits through
            ' SetParameterMinValue or SetParameterMaxValue do not move the display range.
            Array.Copy(afMinDisplayValue, mafParamMinValue, afMinDisplayValue.Length)
            Array.Copy(afMaxDisplayValue, mafParamMaxValue, afMaxDisplayValue.Length)
            For i As Integer = 0 To mnNumParameters - 1
                If manParamType(i) <> enuParamType.enuParamTypeString Then
                    mafParamIncValue(i) = 1.0F
                    mabParamOptimized(i) = False
                End If
            Next
        End If

        mbParamDisplaySet = True
    End Sub
    Public Overridable Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, ByVal afMaxDisplayValue() As Single, ByVal abParamUsesUnit() As Boolean)
        InitializeParameterDisplaySettings(afMinDisplayValue, afMaxDisplayValue, abParamUsesUnit, Nothing, Nothing, Nothing)
    End Sub

    Public Overridable Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, ByVal afMaxDisplayValue() As Single)
        InitializeParameterDisplaySettings(afMinDisplayValue, afMaxDisplayValue, Nothing, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Grows both display arrays with ReDim Preserve when nParamID is past their end, so the arrays
    ''' must already exist; entries in between become 0. It then reruns the full overload on the
    ''' member arrays, which repeats the optimization seeding while none has been set.
    ''' </summary>
    Public Overridable Sub InitializeParameterDisplaySettings(ByVal nParamID As Integer, ByVal fMinDisplayValue As Single, ByVal fMaxDisplayValue As Single)
        If nParamID >= mafMinDisplayValue.Length OrElse nParamID >= mafMaxDisplayValue.Length Then
            ReDim Preserve mafMinDisplayValue(nParamID), mafMaxDisplayValue(nParamID)
        End If
        mafMinDisplayValue(nParamID) = fMinDisplayValue
        mafMaxDisplayValue(nParamID) = fMaxDisplayValue

        InitializeParameterDisplaySettings(mafMinDisplayValue, mafMaxDisplayValue, mabParamUsesUnit, manEnumCount, manEnumValues, masEnumNames)
    End Sub

#End Region

#Region "Parameters"

    ''' <summary>
    ''' Grows the name, type, fixed and current arrays to include nParamID, then reruns the full
    ''' overload on the member arrays. That rerun reallocates mafParamValue and sets every
    ''' non-string parameter back to its fixed value, so values set earlier through ParameterValue
    ''' do not survive adding a parameter.
    ''' </summary>
    Public Overridable Sub InitializeParameters(ByVal nParamID As Integer, ByVal sParamName As String, ByVal nParamType As enuParamType, ByVal fParamFixValue As Single)
        If nParamID >= mnNumParameters Then
            mnNumParameters = nParamID + 1

            ReDim Preserve masParamName(mnNumParameters - 1)
            ReDim Preserve manParamType(mnNumParameters - 1)
            ReDim Preserve mafParamFixValue(mnNumParameters - 1)
            ReDim Preserve mafParamValue(mnNumParameters - 1)
        End If

        masParamName(nParamID) = sParamName
        manParamType(nParamID) = nParamType
        mafParamFixValue(nParamID) = fParamFixValue
        mafParamValue(nParamID) = fParamFixValue

        InitializeParameters(mnNumParameters, masParamName, manParamType, mafParamFixValue)
    End Sub

    ''' <summary>
    ''' Stores the arrays by reference, sets each non-string current value to its fixed value, and
    ''' computes placeholder ranges from the fixed values via InitializeMinMaxIncArray. The flags
    ''' then decide what happens to display and optimization data. Anything not yet set is rebuilt
    ''' wholly from the placeholders; anything already set is resized to the parameter count, with
    ''' placeholders filled in only for newly added entries.
    ''' </summary>
    Public Overridable Sub InitializeParameters(ByVal nNumParameters As Integer, ByVal asParamName() As String, ByVal anParamType() As enuParamType, ByVal afParamFixValue() As Single)
        Dim i As Integer
        Dim afDummyMin() As Single = Nothing
        Dim afDummyMax() As Single = Nothing
        Dim afDummyInc() As Single = Nothing

        mnNumParameters = nNumParameters
        masParamName = asParamName
        manParamType = anParamType
        mafParamFixValue = afParamFixValue

        ' ReDim gives zeros, so string parameters end with value 0 while their text lives in
        ' masParamValueString.
        ReDim mafParamValue(nNumParameters - 1)
        For i = 0 To mnNumParameters - 1
            ' With no type array, every parameter is treated as numeric.
            If anParamType Is Nothing OrElse anParamType(i) <> enuParamType.enuParamTypeString Then
                mafParamValue(i) = mafParamFixValue(i)
            End If
        Next

        InitializeMinMaxIncArray(anParamType, afDummyMin, afDummyMax, afDummyInc)

        If mbParamDisplaySet = False Or mbParamOptimizationSet = False Then
            If mbParamDisplaySet = False Then
                ReDim mafMinDisplayValue(mnNumParameters - 1)
                ReDim mafMaxDisplayValue(mnNumParameters - 1)

                For i = 0 To mnNumParameters - 1
                    If anParamType(i) <> enuParamType.enuParamTypeString Then
                        mafMinDisplayValue(i) = afDummyMin(i)
                        mafMaxDisplayValue(i) = afDummyMax(i)
                    End If
                Next
            ElseIf mafMinDisplayValue.Length <> mnNumParameters Then
                Dim nLength As Integer = mafMinDisplayValue.Length
                ReDim Preserve mafMinDisplayValue(mnNumParameters - 1)
                ReDim Preserve mafMaxDisplayValue(mnNumParameters - 1)

                If nLength < mnNumParameters Then
                    For i = nLength To mnNumParameters - 1
                        If anParamType Is Nothing OrElse anParamType(i) <> enuParamType.enuParamTypeString Then
                            mafMinDisplayValue(i) = afDummyMin(i)
                            mafMaxDisplayValue(i) = afDummyMax(i)
                        End If
                    Next
                End If
            End If

            ' Without explicit optimization data, every non-string parameter gets the placeholder
            ' range and step and is not optimized; string parameters keep zeros.
            If mbParamOptimizationSet = False Then
                ReDim mafParamIncValue(mnNumParameters - 1)
                ReDim mabParamOptimized(mnNumParameters - 1)
                ReDim mafParamOptimize(mnNumParameters - 1)
                ReDim mafParamMinValue(mnNumParameters - 1)
                ReDim mafParamMaxValue(mnNumParameters - 1)

                For i = 0 To mnNumParameters - 1
                    If anParamType Is Nothing OrElse anParamType(i) <> enuParamType.enuParamTypeString Then
                        mafParamIncValue(i) = afDummyInc(i)
                        mabParamOptimized(i) = False
                        mafParamMinValue(i) = afDummyMin(i)
                        mafParamMaxValue(i) = afDummyMax(i)
                    End If
                Next
            End If

        ElseIf mbParamDisplaySet AndAlso mbParamOptimizationSet Then

            'neu, Bemerkung
            'evtl Problem mit String-Parames in einem Strategie entsteht dadurch,
            'dass dann die Size der Arrays nicht für alle Parameter ausreicht

            'neu 31.12.2008
            If mafMinDisplayValue.Length <> mnNumParameters Then
                Dim nLength As Integer = mafMinDisplayValue.Length
                ReDim Preserve mafMinDisplayValue(mnNumParameters - 1)
                ReDim Preserve mafMaxDisplayValue(mnNumParameters - 1)

                If nLength < mnNumParameters Then
                    For i = nLength To mnNumParameters - 1
                        If (anParamType Is Nothing OrElse anParamType(i) <> enuParamType.enuParamTypeString) Then
                            mafMinDisplayValue(i) = afDummyMin(i)
                            mafMaxDisplayValue(i) = afDummyMax(i)
                        End If
                    Next
                End If
            End If

            ' The same resize rule applies to the optimization arrays, with the step array's
            ' length taken as the length of the whole group.
            If mafParamIncValue.Length <> mnNumParameters Then
                Dim nLength As Integer = mafParamIncValue.Length
                ReDim Preserve mafParamIncValue(mnNumParameters - 1)
                ReDim Preserve mabParamOptimized(mnNumParameters - 1)
                ReDim Preserve mafParamOptimize(mnNumParameters - 1)
                ReDim Preserve mafParamMinValue(mnNumParameters - 1)
                ReDim Preserve mafParamMaxValue(mnNumParameters - 1)

                If nLength < mnNumParameters Then
                    For i = nLength To mnNumParameters - 1
                        If anParamType Is Nothing OrElse anParamType(i) <> enuParamType.enuParamTypeString Then
                            mafParamIncValue(i) = afDummyInc(i)
                            mabParamOptimized(i) = False
                            mafParamMinValue(i) = afDummyMin(i)
                            mafParamMaxValue(i) = afDummyMax(i)
                        End If
                    Next
                End If
            End If

        End If


        mbParamSet = True
    End Sub

    ''' <summary>
    ''' Picks a placeholder range and step from each fixed value. Below 1 gives 0 to 1 by 0.25;
    ''' below 10 gives 1 to 50 by 10; below 100 gives 1 to 100 by 25; otherwise 1 to twice the value
    ''' by a quarter of that. The ByRef arrays are reallocated to mnNumParameters, and string
    ''' parameters keep zeros.
    ''' </summary>
    Public Overridable Sub InitializeMinMaxIncArray(ByVal anParamType() As enuParamType, ByRef afMin() As Single, ByRef afMax() As Single, ByRef afInc() As Single)
        ReDim afMin(mnNumParameters - 1)
        ReDim afMax(mnNumParameters - 1)
        ReDim afInc(mnNumParameters - 1)

        For i As Integer = 0 To mnNumParameters - 1
            If anParamType Is Nothing OrElse anParamType(i) <> enuParamType.enuParamTypeString Then
                If mafParamFixValue(i) < 1 Then
                    afMin(i) = 0
                    afMax(i) = 1
                    afInc(i) = 0.25
                ElseIf mafParamFixValue(i) < 10 Then
                    afMin(i) = 1
                    afMax(i) = 50
                    afInc(i) = 10
                ElseIf mafParamFixValue(i) < 100 Then
                    afMin(i) = 1
                    afMax(i) = 100
                    afInc(i) = 25
                Else
                    afMin(i) = 1
                    afMax(i) = mafParamFixValue(i) * 2
                    ' CInt rounds half to even. A fixed value of 150 gives max 300 and step 75,
                    ' while 101 gives max 202, and 202 / 4 = 50.5 becomes a step of 50.
                    afInc(i) = CInt(afMax(i) / 4)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Stores the caller's arrays by reference. The count limits how many slots of
    ''' manParamIndexString the string lookups search.
    ''' </summary>
    Public Overridable Sub InitializeParametersString(ByVal nNumParametersString As Integer, ByVal anParamIndexString() As Integer, ByVal asParamFixValueString() As String)
        mnNumParametersString = nNumParametersString
        manParamIndexString = anParamIndexString
		masParamValueString = asParamFixValueString
		masParamFixValueString = asParamFixValueString
		mbParamStringSet = True
	End Sub

	''' <summary>
	''' Writes one parameter's range, step and flag when nParamID is inside the parameter count, and
	''' otherwise writes nothing. In both cases it then reruns the full overload on the member
	''' arrays, which zeroes every chosen optimization value.
	''' </summary>
	Public Overridable Sub InitializeOptimization(ByVal nParamID As Integer, ByVal fParamMinValue As Single, ByVal fParamMaxValue As Single, ByVal fParamIncValue As Single, ByVal bParamOptimized As Boolean)
		If nParamID < mnNumParameters Then
			mafParamMinValue(nParamID) = fParamMinValue
			mafParamMaxValue(nParamID) = fParamMaxValue
			mafParamIncValue(nParamID) = fParamIncValue
			mabParamOptimized(nParamID) = bParamOptimized
		End If

		InitializeOptimization(mafParamMinValue, mafParamMaxValue, mafParamIncValue, mabParamOptimized)
	End Sub

	''' <summary>
	''' Stores the arrays by reference and marks optimization as set. While no display ranges exist,
	''' the display fields take these same arrays, so until InitializeParameterDisplaySettings
	''' replaces them, SetParameterMinValue and SetParameterMaxValue also move ParameterDisplayMin
	''' and ParameterDisplayMax.
	''' </summary>
	Public Overridable Sub InitializeOptimization(ByVal afParamMinValue() As Single, ByVal afParamMaxValue() As Single, ByVal afParamIncValue() As Single, ByVal abParamOptimized() As Boolean)
		mafParamMinValue = afParamMinValue
		mafParamMaxValue = afParamMaxValue
		mafParamIncValue = afParamIncValue
		mabParamOptimized = abParamOptimized

		If mbParamDisplaySet = False Then
			mafMinDisplayValue = afParamMinValue
			mafMaxDisplayValue = afParamMaxValue
		End If

		' The chosen values are reallocated to the parameter count and start at 0 each time this
		' runs.
		ReDim mafParamOptimize(mnNumParameters - 1)

		mbParamOptimizationSet = True
    End Sub

#End Region


#End Region

#Region "Visible Properties"


#End Region

#Region "Properties for INSPlottable"

    Public Overridable ReadOnly Property LibraryID() As Integer Implements INSPlottable.LibraryID
        Get
            If moLibrary Is Nothing Then
                Return mnLibraryId
            Else
                Return moLibrary.LibraryID
            End If
        End Get
    End Property
	Public Overridable ReadOnly Property Proprietary() As Boolean Implements INSPlottable.Proprietary
		Get
			If moLibrary Is Nothing Then
				Return mbProprietary
			Else
				Return moLibrary.Proprietary
			End If
		End Get
	End Property

	Public Overridable ReadOnly Property Cloud() As Boolean Implements INSPlottable.Cloud
		Get
			Return mbCloud
		End Get
	End Property

	Public Overridable ReadOnly Property Heatmap() As Boolean Implements INSPlottable.Heatmap
		Get
			Return mbHeatMap
		End Get
	End Property

	Public Overridable ReadOnly Property MarketVision() As Boolean Implements INSPlottable.MarketVision
		Get
			Return mbMarketVision
		End Get
	End Property

    Public Overridable Property Hidden() As Boolean Implements INSPlottable.Hidden
        Get
            Return mbHidden
        End Get
        Set(value As Boolean)
            mbHidden = value
        End Set
    End Property

	Public Overridable ReadOnly Property MenuCategory() As String
		Get
			If moLibrary Is Nothing Then
				Return msMenuCategory
			Else
				Return moLibrary.MenuCategory
			End If

		End Get
	End Property

	Public Overridable ReadOnly Property Name() As String Implements INSPlottable.Name
		Get
			Return msName
		End Get
	End Property

	Public Overridable ReadOnly Property ShortName() As String Implements INSPlottable.ShortName
		Get
			Return msShortName
		End Get
	End Property

    ''' <summary>
    ''' The interface's Dispose is routed to the overridable Dispose, so derived overrides also run
    ''' when it is called through INSPlottable.
    ''' </summary>
    Public Sub Dispose1() Implements INSPlottable.Dispose
        Dispose()
    End Sub

    Public Overridable ReadOnly Property Abbreviation() As String Implements INSPlottable.Abbreviation
        Get
            Return msAbbreviation
        End Get
    End Property

    ''' <summary>
    ''' Appends the parameter list in parentheses to the short name, using GetParamValue for each
    ''' parameter and "min to max" for the heatmap parameter. For example, short name "MA" with
    ''' values 14 and 3 gives "MA (14, 3)", and as a heatmap on parameter 0 from 6 to 50 gives "MA
    ''' (6 to 50, 3)". A missing or empty short name, or zero parameters, returns the short name
    ''' unchanged.
    ''' </summary>
    Public Overridable ReadOnly Property ShortNameParam() As String Implements INSPlottable.ShortNameParam
        Get
            Dim sShortName As String

            sShortName = msShortName
            If Not sShortName Is Nothing AndAlso sShortName.Length > 0 AndAlso mnNumParameters > 0 Then
                sShortName = sShortName & " ("

                For i As Integer = 0 To mnNumParameters - 1
                    If mbHeatMap AndAlso i = mnHeatmapParameterIndex Then
                        sShortName = sShortName & CStr(mfHeatmapParameterMinimum) & " to " & CStr(mfHeatmapParameterMaximum)
                    Else
                        sShortName = sShortName & GetParamValue(i)
                    End If

                    If i < mnNumParameters - 1 Then
                        sShortName = sShortName & ", "
                    End If
                Next
                sShortName = sShortName & ")"
            End If

            Return sShortName
        End Get
    End Property

    ''' <summary>
    ''' Strings come from the string slot table, and enums as the name matching the stored value.
    ''' Everything else is formatted by CStr in the current culture, so 2.5 may show as "2,5".
    ''' </summary>
    Private Function GetParamValue(ByVal nIndex As Integer) As String
        Select Case manParamType(nIndex)
            Case enuParamType.enuParamTypeString
                Return ParameterValueString(nIndex)
            Case enuParamType.enuParamTypeEnum
                Return ParameterValueEnum(nIndex)
            Case Else
                Return CStr(ParameterValue(nIndex))
        End Select
    End Function

	Public Overridable ReadOnly Property Summary() As String Implements INSPlottable.Summary
		Get
			Return msSummary
		End Get
	End Property

    Public Overridable ReadOnly Property Description() As String Implements INSPlottable.Description
        Get
            Return msDescription
        End Get
    End Property

	Public Overridable Property Enabled() As Boolean Implements INSPlottable.Enabled
		Get
			Return mbEnabled
		End Get
		Set(ByVal Value As Boolean)
			mbEnabled = Value
		End Set
	End Property

	Public Overridable Property Parent() As CSystemPlotBase Implements INSPlottable.Parent
		Get
			Return moParent
		End Get
		Set(ByVal oParent As CSystemPlotBase)
			moParent = oParent
		End Set
	End Property

	Public Overridable Property CrosshairValue() As Single Implements INSPlottable.CrosshairValue
		Get
			Return mfCrosshairValue
		End Get
		Set(ByVal fValue As Single)
			mfCrosshairValue = fValue
		End Set
	End Property

#End Region

#Region "Properties Not Available For NeuronLink"

    ''' <summary>
    ''' Changing the symbol clears mbSymbolResolved, so the next AdjustDP looks the symbol up again
    ''' and swaps the data reference; that lookup replaces the country, exchange and type given
    ''' here.
    ''' </summary>
    Public Overridable Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements INSPlottable.SetSymbol
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        mbSymbolResolved = False
    End Sub

    Public Overridable Sub SetTimeframe(ByVal nTimeframe As Integer) Implements INSPlottable.SetTimeframe
        mnTimeframe = nTimeframe
    End Sub

    Public Overridable Sub SetFixedTimeframe(ByVal sFixedTimeframe As String) Implements INSPlottable.SetFixedTimeframe
        msFixedTimeframe = sFixedTimeframe
    End Sub

    Public Overridable Sub SetTimeframeMethod(ByVal nTimeframeMethod As enuHigherTimeframesMethod) Implements INSPlottable.SetTimeframeMethod
        mnTimeframeMethod = nTimeframeMethod
    End Sub

    Public Overridable ReadOnly Property Symbol() As String Implements INSPlottable.Symbol
        Get
            Return msSymbol
        End Get
    End Property

    Public Overridable ReadOnly Property Country() As String Implements INSPlottable.Country
        Get
            Return msCountry
        End Get
    End Property

    Public Overridable ReadOnly Property Exchange() As String Implements INSPlottable.Exchange
        Get
            Return msExchange
        End Get
    End Property

    Public Overridable ReadOnly Property SymbolType() As enuSymbolType Implements INSPlottable.SymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    Public Overridable ReadOnly Property Timeframe() As Integer Implements INSPlottable.Timeframe
        Get
            Return mnTimeframe
        End Get
    End Property

    Public Overridable ReadOnly Property FixedTimeframe() As String Implements INSPlottable.FixedTimeframe
        Get
            Return msFixedTimeframe
        End Get
    End Property

    Public Overridable ReadOnly Property TimeframeMethod() As enuHigherTimeframesMethod Implements INSPlottable.TimeframeMethod
        Get
            Return mnTimeframeMethod
        End Get
    End Property

    ''' <summary>
    ''' Points oDP at the data for this plottable's own symbol when one is set. On the first call
    ''' after a symbol change, it looks the symbol up through GetDPEx with only the name, takes
    ''' country, exchange and type from the result, and swaps the data reference for one matching
    ''' them. It returns True with oDP unchanged when there is no symbol or oDP already shows the
    ''' same instrument, True with oDP replaced by the matching data otherwise, and False when a
    ''' lookup fails.
    ''' </summary>
    Public Overridable Function AdjustDP(ByRef oDP As CNSDPBase) As Boolean
        Dim oDPEx As CNSDPBase = Nothing

        ' An empty symbol leaves oDP as it is.
        If msSymbol.Length = 0 Then Return True

        If Not mbSymbolResolved Then
            ' Periodicity and compression come from oDP, so the substitute data keeps the bar size
            ' of the data it replaces.
            oDPEx = oDP.GetDPEx(msSymbol, "", "", enuSymbolType.enuSymbolTypeInvalid, oDP.Periodicity, oDP.Compression)
            ' A failed lookup returns before anything is cached, so the next call tries again.
            If oDPEx Is Nothing Then Return False
            msCountry = oDPEx.Country
            msExchange = oDPEx.Exchange
            mnSymbolType = oDPEx.SymbolType
            mbSymbolResolved = True
            ' The old reference is given back before a new one is taken, so the single field never
            ' drops a reference that is still held.
            If Not moDataReference Is Nothing Then
                goIDataServer.FreeDataReference(moDataReference, Nothing, Nothing)
            End If
            moDataReference = goIDataServer.GetDataReference(msSymbol, msCountry, msExchange, mnSymbolType, Nothing, Nothing)
            If moDataReference Is Nothing Then Return False
        End If
        ' Names compare ignoring case; the symbol type must match exactly.
        If String.Compare(oDP.Symbol, msSymbol, True) = 0 And
         String.Compare(oDP.Country, msCountry, True) = 0 And
         String.Compare(oDP.Exchange, msExchange, True) = 0 And
         oDP.SymbolType = mnSymbolType Then
            Return True
        Else
            ' oDPEx is reused when the lookup above has just run; otherwise a fresh GetDPEx asks
            ' for the fully resolved instrument.
            If oDPEx Is Nothing Then
                oDPEx = oDP.GetDPEx(msSymbol, msCountry, msExchange, mnSymbolType, oDP.Periodicity, oDP.Compression)
                If oDPEx Is Nothing Then Return False
            End If
            oDP = oDPEx
            Return True
        End If
    End Function

    ''' <summary>
    ''' Maps a timeframe code, in any letter case, to display and base periodicity with compression
    ''' 1. D, W, M, Q and Y give daily, weekly, monthly, quarterly and yearly for both, and HD gives
    ''' Heikin Ashi bars over a daily base. The required outputs are set to invalid and -1 before
    ''' the code is examined, so they hold those values on every return. For an unknown code it
    ''' returns False and leaves the other outputs as the caller passed them.
    ''' </summary>
    Private Function ParseTimeframe(ByVal sTimeframe As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short, ByRef nRequiredPeriodicity As enuPeriodicity, ByRef nRequiredCompression As Short) As Boolean
        nRequiredPeriodicity = enuPeriodicity.enuPeriodInvalid
        nRequiredCompression = -1
        Select Case sTimeframe.ToUpper

            Case "D"
                nPeriodicity = enuPeriodicity.enuPeriodDaily
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodDaily
                nBaseCompression = 1

            Case "W"
                nPeriodicity = enuPeriodicity.enuPeriodWeekly
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodWeekly
                nBaseCompression = 1

            Case "M"
                nPeriodicity = enuPeriodicity.enuPeriodMonthly
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodMonthly
                nBaseCompression = 1

            Case "Q"
                nPeriodicity = enuPeriodicity.enuPeriodQuarterly
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodQuarterly
                nBaseCompression = 1

            Case "Y"
                nPeriodicity = enuPeriodicity.enuPeriodYearly
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodYearly
                nBaseCompression = 1

            Case "HD"
                nPeriodicity = enuPeriodicity.enuPeriodHeikinAshi
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodDaily
                nBaseCompression = 1

            Case Else
                Return False

        End Select
        Return True
    End Function

#End Region

#Region "Properties (Dual Part)"

#Region "Display - Lines"


    'Changed Properties to Line Functions
    Default Public Overridable Property LineColorChanged(ByVal nIndex As Integer) As Integer

        Get
            ' As the class's default property, an indexer such as oPlottable(2) reads and writes
            ' this entry; the value is a Win32 color integer, like the other stored colors.
            Return manLineColorChanged(nIndex)
        End Get
        Set(ByVal value As Integer)
            manLineColorChanged(nIndex) = value
        End Set
    End Property

    Public Overridable Property LineWidthChanged(ByVal nIndex As Integer) As Short
        Get
            Return manLineWidthChanged(nIndex)
        End Get
        Set(ByVal nWidth As Short)
            manLineWidthChanged(nIndex) = nWidth
        End Set
    End Property

    Public Overridable Property LineStyleChanged(ByVal nIndex As Integer) As enuLineStyle
        Get
            Return manLineStyleChanged(nIndex)
        End Get
        Set(ByVal nStyle As enuLineStyle)
            manLineStyleChanged(nIndex) = nStyle
        End Set
    End Property
    Public Overridable ReadOnly Property NumLines() As Integer Implements INSPlottable.NumLines
        Get
            Return mnNumLines
        End Get
    End Property

    ''' <summary>
    ''' With no name array, the first nine indices get ordinal words and later ones a generated
    ''' text, so index 9 gives "9-th Line". Once an array exists, its entries are returned as
    ''' stored, including Nothing.
    ''' </summary>
    Public Overridable ReadOnly Property LineName(ByVal nIndex As Integer) As String Implements INSPlottable.LineName
        Get
            If Not masLineName Is Nothing Then
                Return masLineName(nIndex)
            Else
                Select Case nIndex
                    Case 0
                        Return "First Line"
                    Case 1
                        Return "Second Line"
                    Case 2
                        Return "Third Line"
                    Case 3
                        Return "Fourth Line"
                    Case 4
                        Return "Fifth Line"
                    Case 5
                        Return "Sixth Line"
                    Case 6
                        Return "Seventh Line"
                    Case 7
                        Return "Eighth Line"
                    Case 8
                        Return "Nineth Line"
                    Case Else
                        Return nIndex.ToString & "-th Line"
                End Select
            End If
        End Get
    End Property

    ''' <summary>
    ''' Creates or grows the name array to reach nIndex, keeping earlier names; growing from 2 names
    ''' to index 4 adds Nothing at indices 2 and 3.
    ''' </summary>
    Public Overridable WriteOnly Property SetLineName(ByVal nIndex As Integer) As String
        Set(ByVal sName As String)
            If Not masLineName Is Nothing Then
                If nIndex < masLineName.Length Then
                    masLineName(nIndex) = sName
                Else
                    ReDim Preserve masLineName(nIndex)
                    masLineName(nIndex) = sName
                End If
            Else
                ReDim masLineName(nIndex)
                masLineName(nIndex) = sName
            End If
        End Set
    End Property


    ''' <summary>
    ''' Converts the stored Win32 integer back to Color. FromWin32 yields an opaque color, so any
    ''' alpha given to InitializeDisplaySettings is not kept.
    ''' </summary>
    Public Overridable ReadOnly Property LineColorDefault(ByVal nIndex As Integer) As Color
        Get
            Return ColorTranslator.FromWin32(manLineColorDefault(nIndex))
        End Get
    End Property

    Public Overridable ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottable.LineStyleDefault
        Get
            Return manLineStyleDefault(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short Implements INSPlottable.LineWidthDefault
        Get
            Return 1
        End Get
    End Property


    ''' <summary>
    ''' Round-trips through a Win32 color integer, so a color set with transparency reads back
    ''' opaque.
    ''' </summary>
    Public Overridable Property LineColor(ByVal nIndex As Integer) As Color
        Get
            Return ColorTranslator.FromWin32(manLineColor(nIndex))
        End Get
        Set(ByVal nColor As Color)
            manLineColor(nIndex) = ColorTranslator.ToWin32(nColor)
        End Set
    End Property

    Public Overridable Property LineProperty(ByVal nIndex As Integer) As GivenProperty
        Get
            Return manPlotProperty(nIndex)
        End Get
        Set(ByVal nProperty As GivenProperty)
            manPlotProperty(nIndex) = nProperty
        End Set
    End Property

    Public Overridable Property LineStyle(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottable.LineStyle
        Get
            Return manLineStyle(nIndex)
        End Get
        Set(ByVal nLineStyle As enuLineStyle)
            manLineStyle(nIndex) = nLineStyle
        End Set
    End Property

    Public Overridable Property LineWidth(ByVal nIndex As Integer) As Short Implements INSPlottable.LineWidth
        Get
            Return manLineWidth(nIndex)
        End Get
        Set(ByVal nLineWidth As Short)
            manLineWidth(nIndex) = nLineWidth
        End Set
    End Property

    Public Overridable ReadOnly Property DescriptiveImage() As Image
        Get
            Return moDescriptiveImage
        End Get
    End Property

    ''' <summary>
    ''' These return the live arrays, so a caller that changes their elements changes this
    ''' plottable's lines.
    ''' </summary>
    Public Overridable ReadOnly Property ArrLineColor() As Integer()
        Get
            Return manLineColor
        End Get
    End Property

    Public Overridable ReadOnly Property ArrLineStyle() As enuLineStyle()
        Get
            Return manLineStyle
        End Get
    End Property

    Public Overridable ReadOnly Property ArrLineWidth() As Short()
        Get
            Return manLineWidth
        End Get
    End Property

#End Region

#Region "Display - Parameter"
    ''' <summary>
    ''' Hands out the value and name arrays for enum parameter nIndex along with their count, or 0
    ''' and Nothing when no enum data was supplied.
    ''' </summary>
    Public Overridable Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer
        If manEnumCount Is Nothing Then
            anValues = Nothing
            asNames = Nothing
            Return 0
        Else
            anValues = manEnumValues(nIndex)
            asNames = masEnumNames(nIndex)
            Return manEnumCount(nIndex)
        End If
    End Function

    ''' <summary>
    ''' Falls back to the optimization minimum when no display array exists; the maximum below works
    ''' the same way.
    ''' </summary>
    Public Overridable ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterDisplayMin
        Get
            If mafMinDisplayValue Is Nothing Then
                Return ParameterMinValue(nIndex)
            Else
                Return mafMinDisplayValue(nIndex)
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterDisplayMax
        Get
            If mafMaxDisplayValue Is Nothing Then
                Return ParameterMaxValue(nIndex)
            Else
                Return mafMaxDisplayValue(nIndex)
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean Implements INSPlottable.ParameterUsesUnit

        Get
			If mabParamUsesUnit Is Nothing Then
				Return False
			Else
				Return mabParamUsesUnit(nIndex)
			End If
		End Get
    End Property

#End Region

#End Region

#Region "Properties for NeuronLink"

    ''' <summary>
    ''' The base version accepts every setting and leaves sErrorDescription unchanged.
    ''' </summary>
    Public Overridable Function ValidParameters(ByRef sErrorDescription As String) As Boolean Implements INSPlottable.ValidParameters
        Return True
    End Function

#Region "Parameters"

    Public Overridable Property NumParameters() As Integer Implements INSPlottable.NumParameters
        Get
            Return mnNumParameters
        End Get
        Set(ByVal nNumParameters As Integer)
            mnNumParameters = nNumParameters
        End Set
    End Property

    Public Overridable ReadOnly Property ParameterName(ByVal nIndex As Integer) As String Implements INSPlottable.ParameterName
        Get
            Return masParamName(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType Implements INSPlottable.ParameterType
        Get
            If Not mbParamSet Then
                Return enuParamType.enuParamTypeFloat
            Else
                Return manParamType(nIndex)
            End If
        End Get
    End Property


    ''' <summary>
    ''' Changes only the fixed value; the current value and placeholder ranges stay as they were
    ''' until InitializeParameters runs again.
    ''' </summary>
    Public Overridable Sub SetParameterFixedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamFixValue(nIndex) = fValue
    End Sub

    Public Overridable ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterFixedValue
        Get
            Return mafParamFixValue(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property ArrayParameterFixedValue() As Single()
        Get
            Return mafParamFixValue
        End Get
    End Property

    Public Overridable Property ParameterValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterValue
        Get
            Return mafParamValue(nIndex)
        End Get
        Set(ByVal fValue As Single)
            mafParamValue(nIndex) = fValue
        End Set
    End Property

	''' <summary>
	''' The setter copies the elements into the class's own array, reallocating it when the lengths
	''' differ, so the caller can reuse its array afterwards; the getter returns the live array.
	''' </summary>
	Public Overridable Property ArrParameterValue() As Single()
		Get
			Return mafParamValue
		End Get
		Set(ByVal arrModuleParams As Single())
			If Not Me.mafParamValue.Length = arrModuleParams.Length Then
				ReDim Me.mafParamValue(arrModuleParams.Length - 1)
			End If
			Array.Copy(arrModuleParams, Me.mafParamValue, arrModuleParams.Length)
		End Set
	End Property

    ''' <summary>
    ''' The getter searches the enum entries for the one whose value equals the stored Single and
    ''' returns its name, or Nothing if none matches. The setter takes the first entry with the
    ''' given name and stores its value; an unknown name leaves the value unchanged.
    ''' </summary>
    Public Overridable Property ParameterValueEnum(ByVal nIndex As Integer) As String
        Get
            For i As Integer = 0 To manEnumCount(nIndex) - 1
                If manEnumValues(nIndex)(i) = mafParamValue(nIndex) Then
                    Return masEnumNames(nIndex)(i)
                End If
            Next

            Return Nothing
        End Get
        Set(ByVal sValue As String)

            For i As Integer = 0 To manEnumCount(nIndex) - 1
                If masEnumNames(nIndex)(i) = sValue Then
                    mafParamValue(nIndex) = manEnumValues(nIndex)(i)
                    Exit For
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Finds the string slot whose entry in manParamIndexString equals nIndex and reads or writes
    ''' that slot, so nIndex is a parameter index, not a slot number.
    ''' </summary>
    Public Overridable Property ParameterValueString(ByVal nIndex As Integer) As String Implements INSPlottable.ParameterValueString
        Get
            Dim i As Integer

            For i = 0 To mnNumParametersString - 1
                If manParamIndexString(i) = nIndex Then
                    Exit For
                End If
            Next

            Return masParamValueString(i)
        End Get
        Set(ByVal sValue As String)
            Dim i As Integer

            For i = 0 To mnNumParametersString - 1
                If manParamIndexString(i) = nIndex Then
                    Exit For
                End If
            Next

            masParamValueString(i) = sValue
        End Set
    End Property

    ''' <summary>
    ''' Uses the same slot lookup as ParameterValueString, reading the fixed text instead.
    ''' </summary>
    Public Overridable ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String Implements INSPlottable.ParameterFixedValueString
        Get
            Dim i As Integer

            For i = 0 To mnNumParametersString - 1
                If manParamIndexString(i) = nIndex Then
                    Exit For
                End If
            Next

            Return masParamFixValueString(i)
        End Get
    End Property

    ''' <summary>
    ''' Builds " (a, b, c)", with a leading space, from the current values, in formats similar to
    ''' ShortNameParam but using ToString for numbers. Every item is followed by ", " and the last
    ''' two characters are then cut off, so values 14 and 3 give " (14, 3)". No parameters give an
    ''' empty string.
    ''' </summary>
    Public Overridable Function ParametersDescription() As String
        Dim i As Integer
        Dim msParameterList As String = ""

        If mnNumParameters = 0 Then
            Return ""
        Else
            For i = 0 To mnNumParameters - 1
                Select Case manParamType(i)
                    Case enuParamType.enuParamTypeEnum
                        msParameterList = msParameterList &
                         ParameterValueEnum(i) & ", "
                    Case enuParamType.enuParamTypeString
                        msParameterList = msParameterList &
                         ParameterValueString(i) & ", "
                    Case Else
                        If mbHeatMap AndAlso
                         mnHeatmapParameterIndex = i Then
                            msParameterList = msParameterList &
                             mfHeatmapParameterMinimum.ToString &
                             " to " &
                             mfHeatmapParameterMaximum.ToString &
                             ", "
                        Else
                            msParameterList = msParameterList &
                             mafParamValue(i).ToString & ", "
                        End If
                End Select
            Next
            msParameterList = msParameterList.Substring(0,
             msParameterList.Length - 2)
            Return " (" & msParameterList & ")"
        End If
    End Function

#End Region

#Region "Plottable Specific"

#Region "Heatmap"

    Public Overridable Property HeatmapParameterIndex() As Integer Implements INSPlottable.HeatmapParameterIndex
        Get
            Return mnHeatmapParameterIndex
        End Get
        Set(ByVal nIndex As Integer)
            mnHeatmapParameterIndex = nIndex
        End Set
    End Property

    Public Overridable Property HeatmapParameterMinimum() As Single Implements INSPlottable.HeatmapParameterMinimum
        Get
            Return mfHeatmapParameterMinimum
        End Get
        Set(ByVal fMinimum As Single)
            mfHeatmapParameterMinimum = fMinimum
        End Set
    End Property

    Public Overridable Property HeatmapParameterMaximum() As Single Implements INSPlottable.HeatmapParameterMaximum
        Get
            Return mfHeatmapParameterMaximum
        End Get
        Set(ByVal fMaximum As Single)
            mfHeatmapParameterMaximum = fMaximum
        End Set
    End Property

    Public Overridable Property HeatmapParameterIncrement() As Single Implements INSPlottable.HeatmapParameterIncrement
        Get
            Return mfHeatmapParameterIncrement
        End Get
        Set(ByVal fIncrement As Single)
            mfHeatmapParameterIncrement = fIncrement
        End Set
    End Property

    Public Overridable Property HeatmapLowColor() As Color Implements INSPlottable.HeatmapLowColor
        Get
            Return moHeatmapLowColor
        End Get
        Set(ByVal oColor As Color)
            moHeatmapLowColor = oColor
        End Set
    End Property

    Public Overridable Property HeatmapMiddleColor() As Color Implements INSPlottable.HeatmapMiddleColor
        Get
            Return moHeatmapMiddleColor
        End Get
        Set(ByVal oColor As Color)
            moHeatmapMiddleColor = oColor
        End Set
    End Property

    Public Overridable Property HeatmapHighColor() As Color Implements INSPlottable.HeatmapHighColor
        Get
            Return moHeatmapHighColor
        End Get
        Set(ByVal oColor As Color)
            moHeatmapHighColor = oColor
        End Set
    End Property

#End Region

#Region "Market Vision"

    Public Overridable Property MTVBinMethod() As enuMTVisionBinMethod Implements INSPlottable.MTVBinMethod
        Get
            Return mnMTVisionBinMethod
        End Get
        Set(ByVal value As enuMTVisionBinMethod)
            mnMTVisionBinMethod = value
        End Set
    End Property

    Public Overridable Property MTVBinMinimum() As Single Implements INSPlottable.MTVBinMinimum
        Get
            Return mfMTVBinMin
        End Get
        Set(ByVal value As Single)
            mfMTVBinMin = value
        End Set
    End Property

    Public Overridable Property MTVBinMaximum() As Single Implements INSPlottable.MTVBinMaximum
        Get
            Return mfMTVBinMax
        End Get
        Set(ByVal value As Single)
            mfMTVBinMax = value
        End Set
    End Property

    Public Overridable Property MTVBinNumbers() As Integer Implements INSPlottable.MTVBinNumbers
        Get
            Return mnMTVBinNumbers
        End Get
        Set(ByVal value As Integer)
            mnMTVBinNumbers = value
        End Set
    End Property

    Public Overridable Property MTVBinCustom() As String Implements INSPlottable.MTVBinCustom
        Get
            Return msMTVBinCustom
        End Get
        Set(ByVal value As String)
            msMTVBinCustom = value
        End Set
    End Property

#End Region

#End Region

#Region "Parameter Optimized"
    ''' <summary>
    ''' These setters write single entries of the optimization arrays, which must already be sized
    ''' by InitializeParameters, InitializeParameterDisplaySettings or InitializeOptimization.
    ''' </summary>
    Public Overridable Sub SetParameterMinValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamMinValue(nIndex) = fValue
    End Sub

    Public Overridable Sub SetParameterMaxValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamMaxValue(nIndex) = fValue
    End Sub

    Public Overridable Sub SetParameterIncrementValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamIncValue(nIndex) = fValue
    End Sub

    Public Overridable Sub SetParameterOptimized(ByVal nIndex As Integer, ByVal bOptimized As Boolean)
        mabParamOptimized(nIndex) = bOptimized
    End Sub

    Public Overridable Sub SetParameterOptimizedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamOptimize(nIndex) = fValue
    End Sub

    Public Overridable ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterMinValue
        Get
            Return mafParamMinValue(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property ArrayParameterMinValue() As Single()
        Get
            Return mafParamMinValue
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterMaxValue
        Get
            Return mafParamMaxValue(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property ArrayParameterMaxValue() As Single()
        Get
            Return mafParamMaxValue
        End Get
    End Property
    Public Overridable ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterIncrementValue
        Get
            Return mafParamIncValue(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property ArrayParameterIncrementValue() As Single()
        Get
            Return mafParamIncValue
        End Get
    End Property

    Public Overridable Property ParameterOptimizeValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamOptimize(nIndex)
        End Get
        Set(ByVal fValue As Single)
            mafParamOptimize(nIndex) = fValue
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the caller's array itself, unlike ArrParameterValue, which copies.
    ''' </summary>
    Public Overridable Property ArrayParameterOptimizeValue() As Single()
        Get
            Return mafParamOptimize
        End Get
        Set(ByVal afParamValue() As Single)
            mafParamOptimize = afParamValue
        End Set

    End Property


    Public Overridable ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean Implements INSPlottable.ParameterOptimized
        Get
            Return mabParamOptimized(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property ArrayParameterOptimized() As Boolean()
        Get
            Return mabParamOptimized
        End Get
    End Property

    ''' <summary>
    ''' Returns the largest entry of afMaxParam among Period-type parameters, with afMaxParam
    ''' indexed by parameter number, or 0 when there are none. CInt rounds half to even, so a
    ''' largest period of 12.5 gives 12 and 13.5 gives 14.
    ''' </summary>
    Public Overridable Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Dim i As Integer
        Dim fWarmupPeriod As Single

        If mbParamSet = False Then Throw New ApplicationException("WarmupPeriod called without to set the parameters first.")

        For i = 0 To mnNumParameters - 1
            If manParamType(i) = enuParamType.enuParamTypePeriod Then
                If afMaxParam(i) > fWarmupPeriod Then fWarmupPeriod = afMaxParam(i)
            End If
        Next
        Return CInt(fWarmupPeriod)
    End Function

#End Region

#Region "Symbol and Timeframe"
    Public Overridable ReadOnly Property PlotType() As enuPlotType Implements INSPlottable.PlotType
        Get
            Return mnPlotType
        End Get
    End Property

#End Region

#End Region

#Region "Own Properties"

    Public Overridable Property RightClickGraph As Boolean
        Get
            Return mbRightClickGraph
        End Get
        Set(value As Boolean)
            mbRightClickGraph = value
        End Set
    End Property

    ''' <summary>
    ''' True as soon as one parameter is Integer, Float or Period. Before InitializeParameters every
    ''' index reads as Float, so any non-zero count then reports True.
    ''' </summary>
    Public Overridable ReadOnly Property SupportsHeatmap() As Boolean Implements INSPlottable.SupportsHeatmap
        Get
            For i As Integer = 0 To mnNumParameters - 1
                If Me.ParameterType(i) = enuParamType.enuParamTypeInteger OrElse
                   Me.ParameterType(i) = enuParamType.enuParamTypeFloat OrElse
                   Me.ParameterType(i) = enuParamType.enuParamTypePeriod Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsMarketVision() As Boolean Implements INSPlottable.SupportsMarketVision
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A heatmap plottable reports no timeframe support; any other plottable does unless a derived
    ''' class overrides this.
    ''' </summary>
    Public Overridable ReadOnly Property SupportsTimeframe() As Boolean Implements INSPlottable.SupportsTimeframe
        Get
            Return Not Me.Heatmap
        End Get
    End Property

    Public Overridable Function CompareTo1(ByVal oPlottable As INSPlottable) As Integer Implements INSPlottable.CompareTo
		Return Compare(Me, oPlottable)
	End Function

	Public Overridable Property Library() As CLibraryBase
		Get
			Return moLibrary
		End Get
		Set(ByVal Value As CLibraryBase)
			moLibrary = Value
		End Set
	End Property

	Public Overridable Property DisplayCaption() As Boolean
		Get
			Return mbDisplayCaption
		End Get
		Set(ByVal Value As Boolean)
			mbDisplayCaption = Value
		End Set
	End Property

	Public Overridable ReadOnly Property SignalsBased() As Boolean Implements INSPlottable.SignalsBased
		Get
			Return mbSignalsBased
		End Get
	End Property
	Public Overridable ReadOnly Property Compiled() As Boolean
		Get
			Return True
		End Get
	End Property


#End Region

#Region "Prodecures"

	''' <summary>
	''' Has no visible effect on Proprietary while a library is attached, because the property then
	''' reads the library's flag.
	''' </summary>
	Public Overridable Sub MakeProperietary()
		mbProprietary = True
	End Sub

#End Region

#Region "Strategy"

	Public Overridable Property StrategyBlock() As CStrategyBlockBase
		Get
			Return moStrategyBlock
		End Get
		Set(ByVal value As CStrategyBlockBase)
			moStrategyBlock = value
		End Set
	End Property

	Public Overridable Property StrategyName() As String
		Get
			Return msStrategyName
		End Get
		Set(ByVal value As String)
			msStrategyName = value
		End Set
	End Property

    'all methods which are dafined public can NOT overridden,
    'but because they are dafined private in their parent classes,
    'It is no problem to define classes with the same signatures
    'in inherited classes
    Public Function WarmupPeriod1(ByRef afMaxParam() As Single) As Integer Implements INSPlottable.WarmupPeriod
        ' Routes the interface call to the overridable WarmupPeriod, so derived overrides apply
        ' through INSPlottable too.
        Return WarmupPeriod(afMaxParam)
    End Function

#End Region

#Region "Neuron Link"

    ''' <summary>
    ''' Gives an INSPlottableSettings view of one plottable. The array properties hand out the
    ''' plottable's live arrays and the indexed ones read through it, so the view reflects current
    ''' settings and writes to its arrays change the plottable.
    ''' </summary>
    Public Class CPlottableSettings
        Implements INSPlottableSettings

        Private moPlottable As CPlottableBase

        Public Sub New(ByVal oPlottable As CPlottableBase)
            moPlottable = oPlottable
        End Sub

        Public ReadOnly Property ArrLineColor() As Integer() Implements INSPlottableSettings.ArrLineColor
            Get
                Return moPlottable.manLineColor
            End Get
        End Property

        Public ReadOnly Property ArrLineStyle() As enuLineStyle() Implements INSPlottableSettings.ArrLineStyle
            Get
                Return moPlottable.manLineStyle
            End Get
        End Property

        Public ReadOnly Property ArrLineWidth() As Short() Implements INSPlottableSettings.ArrLineWidth
            Get
                Return moPlottable.manLineWidth
            End Get
        End Property

        Public ReadOnly Property ArrParameterType() As enuParamType() Implements INSPlottableSettings.ArrParameterType
            Get
                Return moPlottable.manParamType
            End Get
        End Property

        Public ReadOnly Property ArrParameterValue() As Single() Implements INSPlottableSettings.ArrParameterValue
            Get
                Return moPlottable.mafParamValue
            End Get
        End Property

        Public ReadOnly Property ArrParameterValueString() As String() Implements INSPlottableSettings.ArrParameterValueString
            Get
                Return moPlottable.masParamValueString
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored Win32 integer directly, unlike the outer LineColor, which returns a
        ''' Color.
        ''' </summary>
        Public ReadOnly Property LineColor(nIndex As Integer) As Integer Implements INSPlottableSettings.LineColor
            Get
                Return moPlottable.manLineColor(nIndex)
            End Get
        End Property

        Public ReadOnly Property LineStyle(nIndex As Integer) As enuLineStyle Implements INSPlottableSettings.LineStyle
            Get
                Return moPlottable.LineStyle(nIndex)
            End Get
        End Property

        Public ReadOnly Property LineWidth(nIndex As Integer) As Short Implements INSPlottableSettings.LineWidth
            Get
                Return moPlottable.LineWidth(nIndex)
            End Get
        End Property

        Public ReadOnly Property ParameterType(nIndex As Integer) As enuParamType Implements INSPlottableSettings.ParameterType
            Get
                Return moPlottable.ParameterType(nIndex)
            End Get
        End Property

        Public ReadOnly Property ParameterValue(nIndex As Integer) As Single
            Get
                Return moPlottable.ParameterValue(nIndex)
            End Get
        End Property

        Public ReadOnly Property ParameterValueString(nIndex As Integer) As String Implements INSPlottableSettings.ParameterValueString
            Get
                Return moPlottable.ParameterValueString(nIndex)
            End Get
        End Property

    End Class

    'nur für Konvertierung von Las
    Public Structure TypeFulcrumPlotInfo
        Dim sName As String
        Dim nColor As Integer
        Dim nWidth As Short
        Dim nStyle As enuLineStyle
    End Structure

#End Region


    'methods which are defined Default can not overridden also not defined private
    ' thats why such methods must be defined that way

    Private ReadOnly Property LineColorDefault1(ByVal nIndex As Integer) As Integer
        'was only protected so could be private
        Get
            Return ColorTranslator.ToWin32(LineColorDefault(nIndex))
        End Get
    End Property

    Private Property LineColor1(ByVal nIndex As Integer) As Integer
        'only  public Property LineColor(ByVal nIndex As Integer) As Color
        Get
            ' Integer view of LineColor that converts through Color in both directions, so a
            ' derived override of LineColor is used for reads and writes.
            Return ColorTranslator.ToWin32(LineColor(nIndex))
        End Get
        Set(ByVal nColor As Integer)
            Me.LineColor(nIndex) = ColorTranslator.FromWin32(nColor)
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the overridable ParameterDisplayEnum through local arrays, copies them to the
    ''' ByRef arguments and returns its count.
    ''' </summary>
    Public Overridable Function ParameterDisplayEnum1(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer Implements INSPlottable.ParameterDisplayEnum
        Dim szNames() As String = Nothing
        Dim anValue() As Integer = Nothing

        ParameterDisplayEnum1 = ParameterDisplayEnum(nIndex, anValue, szNames)
        anValues = anValue
        asNames = szNames
    End Function

    ''' <summary>
    ''' Sets the plot type to cloud.
    ''' </summary>
    Public Overridable Sub MakeCloud() Implements INSPlottable.MakeCloud
		mbCloud = True
	End Sub

	''' <summary>
	''' Turns on heatmap mode and loads fixed starting settings: parameter 0 swept from 6 to 50 in
	''' steps of 2, with red, yellow and green as the low, middle and high colors. From then on
	''' SupportsTimeframe is False, and ShortNameParam, ParametersDescription and Compare treat
	''' parameter 0 as a range.
	''' </summary>
	Public Overridable Sub MakeHeatmap() Implements INSPlottable.MakeHeatmap
		mbHeatMap = True
		mnHeatmapParameterIndex = 0
		mfHeatmapParameterMinimum = 6
		mfHeatmapParameterMaximum = 50
		mfHeatmapParameterIncrement = 2
		moHeatmapLowColor = Color.Red
		moHeatmapMiddleColor = Color.Yellow
		moHeatmapHighColor = Color.Green
	End Sub

	''' <summary>
	''' Turns on market vision with automatic binning, a 0 to 100 range, 5 bins and custom bin text
	''' "20, 50, 80", and writes red, white and green into the colors it shares with heatmap mode.
	''' </summary>
	Public Overridable Sub MakeMarketVision() Implements INSPlottable.MakeMarketVision
		mbMarketVision = True
		mnMTVisionBinMethod = enuMTVisionBinMethod.enuAuto
		mfMTVBinMin = 0
		mfMTVBinMax = 100
		mnMTVBinNumbers = 5
		msMTVBinCustom = "20, 50, 80"
		moHeatmapLowColor = Color.Red
		moHeatmapMiddleColor = Color.White
		moHeatmapHighColor = Color.Green
	End Sub
End Class
