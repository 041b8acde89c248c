' Exposes chart indicators and plugins to the scripting language as functions that each return a
' Single array. Every public function packs its arguments into a Single array in a fixed
' positional order. It then hands that array, with a name string and a Boolean flag, to PluginData
' or IndicatorData; the position of each element is what the indicator reads, so reordering
' elements changes what it computes. The seasonality functions instead go through three private
' helpers that look the name up in CLanguageLib.mcolIndicators, create the indicator through
' gdelCreatePlottable, fill its parameters and read its data against SymbolData. On a lookup or
' data failure those helpers call _SetVBAFailure and return a zero-filled array sized to
' SymbolData.NumRec.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix
Imports PelviLix.Tools
Imports Editor

Partial Public Module _modIndicators

	''' <summary>
	''' Sends the four period counts in the order the caller gives them. Integer widens to Single
	''' exactly up to 16,777,216, so ordinary period counts arrive unchanged.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("WoodiesCCI", "NSWoodiesCCI.CWoodiesCCI", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function WoodiesCCI(ByVal nCCIPeriods As Integer, ByVal nTrendPeriods As Integer, ByVal nLSMAPeriods As Integer, ByVal nTCCIPeriods As Integer) As Single()

		Dim afParams As Single() = New Single() {nCCIPeriods, nTrendPeriods, nLSMAPeriods, nTCCIPeriods}

		' PluginData receives the display name "Woodies CCI"; the class string in the CProperty
		' attribute plays no part in this call.
		Return PluginData("Woodies CCI", False, afParams)

	End Function


	''' <summary>
	''' Unlike the plugin wrappers, this calls IndicatorData with an indicator class name rather
	''' than a display name.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("FLOOR_PIV", "", "Indicator", "0", "", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function FloorPivot(ByVal nLevel As Integer) As Single()

		'handle the sic a variable, 6=r6, 0=r1
		If nLevel = 6 Then nLevel = 0

		' Level 6 has already been folded to 0, so inputs 0 and 6 both give {0, -1}; any other
		' level, negative ones included, passes through unchanged. The second element is always
		' -1.
		Dim afParams As Single() = New Single() {nLevel, -1}

		Return IndicatorData("NSIndi.CFloorPivot", False, afParams)

	End Function

	''' <summary>
	''' Same level mapping and array layout as FloorPivot; only the class name handed to
	''' IndicatorData differs.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("FLOOR_PIVD", "", "Indicator", "0", "", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function FloorPivotDaily(ByVal nLevel As Integer) As Single()

		'handle the sic a variable, 6=r6, 0=r1
		If nLevel = 6 Then nLevel = 0

		Dim afParams As Single() = New Single() {nLevel, -1}

		Return IndicatorData("NSIndi.CFloorPivotDaily", False, afParams)

	End Function

	''' <summary>
	''' Short form with both display switches off, so the array sent is {nLevel, 0, 0}.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("CamPivot", "NSCamPivot.CindCamPivot", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function CamPivot(ByVal nLevel As Integer) As Single()

		Return CamPivot(nLevel, False, False)

	End Function

	<COTLanguageFunctions(), _
		CProperty("CamPivot", "NSCamPivot.CindCamPivot", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function CamPivot(ByVal nLevel As Integer, ByVal bShowCurrent As Boolean, ByVal bShowFirstSecond As Boolean) As Single()

		' CInt(True) is -1 in Visual Basic, so multiplying by -1 turns True into 1 and False into
		' 0. For example, bShowCurrent = True and bShowFirstSecond = False send {nLevel, 1, 0}.
		Return PluginData("CamPivot", False, New Single() {nLevel, CSng(CInt(bShowCurrent) * -1), CSng(CInt(bShowFirstSecond) * -1)})

	End Function

	''' <summary>
	''' The long and short turtle wrappers build identical arrays in the order entry periods, exit
	''' periods, stop level, ATR periods, and both pass False; only the display name differs, so a
	''' layout change must be made in both.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("TTLong", "NSTurtle.CLongTurtleInd", "Plugins", "", "Turtle Trade Long Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function LongTurtleProfit(ByVal nEntryPeriods As Integer, ByVal nExitPeriods As Integer, ByVal fStopLevel As Single, ByVal nATRPeriods As Integer) As Single()

		Return PluginData("Turtle Trade Long Indicator", False, New Single() {nEntryPeriods, nExitPeriods, fStopLevel, nATRPeriods})

	End Function

	<COTLanguageFunctions(), _
		CProperty("TTShort", "NSTurtle.CShortTurtleInd", "Plugins", "", "Turtle Trade Short Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function ShortTurtleProfit(ByVal nEntryPeriods As Integer, ByVal nExitPeriods As Integer, ByVal fStopLevel As Single, ByVal nATRPeriods As Integer) As Single()

		' Same four-value layout and flag as LongTurtleProfit under the short display name.
		Return PluginData("Turtle Trade Short Indicator", False, New Single() {nEntryPeriods, nExitPeriods, fStopLevel, nATRPeriods})

	End Function

	''' <summary>
	''' The four seasonality wrappers differ only in the name they hand to PluginDataSeasonality,
	''' which does the lookup, parameter filling and failure handling. The reference symbol travels
	''' as a string, not inside the numeric array.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("SEAD", "NSSeasonalityModule.CDirectionalSeasonality", "Plugins", "", "Directional Seasonality Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function SeasonalityDirection(ByVal nYearStart As Integer, ByVal nYearEnd As Integer, ByVal bMarketRelative As Boolean, ByVal sRefSymbol As String) As Single()

		Return PluginDataSeasonality("Seasonality Direction", nYearStart, nYearEnd, bMarketRelative, sRefSymbol)

	End Function

	''' <summary>
	''' The name "Seasonality Monthly" must be a key in CLanguageLib.mcolIndicators; if it is not,
	''' the helper returns all zeros and records a failure.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("SEAM", "NSSeasonalityModule.CMonthlyYield", "Plugins", "", "Monthly Seasonality Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function SeasonalityMonthly(ByVal nYearStart As Integer, ByVal nYearEnd As Integer, ByVal bMarketRelative As Boolean, ByVal sRefSymbol As String) As Single()

		Return PluginDataSeasonality("Seasonality Monthly", nYearStart, nYearEnd, bMarketRelative, sRefSymbol)

	End Function

	''' <summary>
	''' Same path as SeasonalityMonthly under the name "Seasonality Quarterly".
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("SEAQ", "NSSeasonalityModule.CQuarterlyYield", "Plugins", "", "Quarterly Seasonality Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function SeasonalityQuarterly(ByVal nYearStart As Integer, ByVal nYearEnd As Integer, ByVal bMarketRelative As Boolean, ByVal sRefSymbol As String) As Single()

		Return PluginDataSeasonality("Seasonality Quarterly", nYearStart, nYearEnd, bMarketRelative, sRefSymbol)

	End Function

	''' <summary>
	''' Same path under the name "Seasonality", with identical parameter meaning.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("SEA", "NSSeasonalityModule.CMarketSeasonality", "Plugins", "", "Seasonality", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function Seasonality(ByVal nYearStart As Integer, ByVal nYearEnd As Integer, ByVal bMarketRelative As Boolean, ByVal sRefSymbol As String) As Single()

		Return PluginDataSeasonality("Seasonality", nYearStart, nYearEnd, bMarketRelative, sRefSymbol)

	End Function

	''' <summary>
	''' Unlike the other seasonality functions, this goes straight to PluginData with three numeric
	''' values and no reference symbol, and passes True as the flag.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("SEACOR", "NSSeasonalityModule.CSeasonalCorrelation", "Plugins", "", "Seasonal Correlation", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function SeasonalityCorrelation(ByVal nPeriods As Integer, ByVal nYearStart As Integer, ByVal nYearEnd As Integer) As Single()

		Return PluginData("Seasonal Correlation", True, New Single() {nPeriods, nYearStart, nYearEnd})

	End Function


	''' <summary>
	''' Resolves a seasonality indicator by name and returns its data for the current symbol. The
	''' steps run in a fixed order: look up the class name, create the object, copy the numeric
	''' parameters, set the reference symbol string, and only then call GetEntryFilterData, so every
	''' parameter is in place before data is requested.
	''' </summary>
	Private Function PluginDataSeasonality(ByVal sIndicatorName As String, ByVal nYearStart As Integer, ByVal nYearEnd As Integer, ByVal bMarketRelative As Boolean, ByVal sRefSymbol As String) As Single()

		' Index 3 holds 0 as a numeric placeholder; the reference symbol for that position is
		' supplied later through ParameterValueString(3). The Boolean becomes 1 or 0 as in
		' CamPivot, so years 2010 to 2020 with market relative on give {2010, 2020, 1, 0}.
		Dim afParams As Single() = New Single() {nYearStart, nYearEnd, CSng(CInt(bMarketRelative) * -1), 0}
		Dim bSuccess As Boolean = True
		Dim elem As CIndicatorBase
		Dim sIndicator As String
		Dim nData() As Single = Nothing
		Dim nAutoData() As Single = Nothing
		Dim I As Integer

		'the consuming application should have filled this collection when registering indicators
		Dim bShowAutoData As Boolean = Nothing
		'-----------------------------------------------
		If CLanguageLib.mcolIndicators.Contains(sIndicatorName) = True Then

			' The collection maps a display name to a class name string; the Contains check above
			' keeps Item from being reached with an unregistered key.
			sIndicator = CStr(CLanguageLib.mcolIndicators.Item(sIndicatorName))
			' CType throws InvalidCastException if the created object does not derive from
			' CIndicatorBase, so that case leaves this function as an exception rather than
			' reaching the zero-filled fallback.
			elem = CType(gdelCreatePlottable(sIndicator), CIndicatorBase)

			'get the params array initialized
			For I = 0 To elem.NumParameters - 1
				' The loop reads afParams by the plugin's own parameter count, so the plugin
				' must declare no more than four parameters. A plugin with more would index past
				' the array. With fewer, the trailing values are just not passed.
				elem.ParameterValue(I) = afParams(I)
			Next I

			' Runs after the numeric loop, which may already have written the placeholder 0 to
			' index 3; the string form is what carries the symbol.
			elem.ParameterValueString(3) = sRefSymbol
			' SymbolData and a fresh CIndicatorLib go in, and nData comes back through the
			' argument list; a False return leads to the shared fallback below.
			If elem.GetEntryFilterData(SymbolData, New GartaRa.CIndicatorLib, nData, nAutoData, bShowAutoData) = True Then
				' The returned array goes through CleanData before it is handed back, and that
				' same array object becomes the result.
				GartaRa.CIndicatorLib.CleanData(nData)
				PluginDataSeasonality = nData
				' Exit Function skips the failure handling below, so this is the only path that
				' returns indicator data.
				Exit Function
			Else
				bSuccess = False
			End If
		Else
			bSuccess = False
		End If

		' Reached from both failure branches: the name is not registered, or GetEntryFilterData
		' returned False. The failure is recorded here, and the caller still gets an array.
		_SetVBAFailure(True)

		' One zero per record: with NumRec = 250 this gives indices 0 to 249, all 0, and with
		' NumRec = 0 it gives an empty array. Anything the failed call left in nData is replaced
		' by the ReDim.
		ReDim nData(SymbolData.NumRec - 1)

		PluginDataSeasonality = nData

	End Function

	''' <summary>
	''' The version-two seasonality wrappers route through PluginDataSeasonalityTwo with a period
	''' enum and a lookback count in place of start and end years.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("SEASUM", "NSSeasonalityModuleTwo.CSeasonalSummary", "Plugins", "", "Seasonal Summary 2", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function SeasonalSummary(ByVal nSeasonality As CallaRo.enuSeasonalityPeriodicity, ByVal nSeasonalLookback As Integer, ByVal bMarketRelative As Boolean, ByVal sRefSymbol As String) As Single()

		' The name "Seasonal Summary" is the lookup key; the enum widens to the helper's Single
		' parameter.
		Return PluginDataSeasonalityTwo("Seasonal Summary", nSeasonality, nSeasonalLookback, bMarketRelative, sRefSymbol)

	End Function

	<COTLanguageFunctions(), _
		CProperty("SEAD2", "NSSeasonalityModuleTwo.CDirectionalSeasonalityTwo", "Plugins", "", "Directional Seasonality Indicator 2", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function SeasonalityDirectionTwo(ByVal nSeasonality As CallaRo.enuSeasonalityPeriodicity, ByVal nSeasonalLookback As Integer, ByVal bMarketRelative As Boolean, ByVal sRefSymbol As String) As Single()

		' Same path as SeasonalSummary under the name "Seasonality Direction 2".
		Return PluginDataSeasonalityTwo("Seasonality Direction 2", nSeasonality, nSeasonalLookback, bMarketRelative, sRefSymbol)

	End Function
	<COTLanguageFunctions(), _
		CProperty("SEA2", "NSSeasonalityModuleTwo.CMarketSeasonalityTwo", "Plugins", "", "Seasonality Indicator 2", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function SeasonalityTwo(ByVal nSeasonality As CallaRo.enuSeasonalityFloatingPeriod, ByVal nSeasonalLookback As Integer, ByVal bMarketRelative As Boolean, ByVal sRefSymbol As String) As Single()

		' Takes the floating-period enum rather than the periodicity enum, and both reach the
		' helper as a plain number.
		Return PluginDataSeasonalityTwo("Seasonality 2", nSeasonality, nSeasonalLookback, bMarketRelative, sRefSymbol)

	End Function
	<COTLanguageFunctions(), _
		CProperty("SEACOR2", "NSSeasonalityModuleTwo.CSeasonalCorrelationTwo", "Plugins", "", "Seasonal Correlation Indicator 2", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function SeasonalityCorrelationTwo(ByVal nSeasonality As CallaRo.enuSeasonalityFloatingPeriod, ByVal nSeasonalLookback As Integer, ByVal nCorrelationPeriods As Integer) As Single()

		' Goes to the three-parameter correlation helper, so no reference symbol is involved.
		Return PluginDataSeasonalCorrelationTwo("Seasonal Correlation 2", nSeasonality, nSeasonalLookback, nCorrelationPeriods)

	End Function

	''' <summary>
	''' Same flow as PluginDataSeasonality, but index 0 is a seasonality period enum widened to
	''' Single and index 1 is a lookback count. Both the periodicity and the floating-period enums
	''' arrive through the Single parameter, so the indicator sees only their numeric values.
	''' </summary>
	Private Function PluginDataSeasonalityTwo(ByVal sIndicatorName As String, ByVal nSeasonality As Single, ByVal nSeasonalLookback As Integer, ByVal bMarketRelative As Boolean, ByVal sRefSymbol As String) As Single()

		' Example: an enum value of 2, a lookback of 5 and market relative off give {2, 5, 0, 0},
		' with index 3 again a placeholder for the string set below.
		Dim afParams As Single() = New Single() {nSeasonality, nSeasonalLookback, CSng(CInt(bMarketRelative) * -1), 0}
		Dim bSuccess As Boolean = True
		Dim elem As CIndicatorBase
		Dim sIndicator As String
		Dim nData() As Single = Nothing
		Dim nAutoData() As Single = Nothing
		Dim I As Integer

		'the consuming application should have filled this collection when registering indicators
		Dim bShowAutoData As Boolean = Nothing
		'-----------------------------------------------
		If CLanguageLib.mcolIndicators.Contains(sIndicatorName) = True Then

			' The lookup key must have been registered in CLanguageLib.mcolIndicators; the
			' Contains check above guards this Item call.
			sIndicator = CStr(CLanguageLib.mcolIndicators.Item(sIndicatorName))
			' As in the first helper, a created object that is not a CIndicatorBase makes CType
			' throw instead of falling back to zeros.
			elem = CType(gdelCreatePlottable(sIndicator), CIndicatorBase)

			'get the params array initialized
			For I = 0 To elem.NumParameters - 1
				' Same bound as above: NumParameters above four would read past afParams.
				elem.ParameterValue(I) = afParams(I)
			Next I

			' The reference symbol goes in as a string at index 3 after the numeric loop, as in
			' the first helper.
			elem.ParameterValueString(3) = sRefSymbol
			' Only a True return takes the success path; False falls through to the failure
			' handling below.
			If elem.GetEntryFilterData(SymbolData, New GartaRa.CIndicatorLib, nData, nAutoData, bShowAutoData) = True Then
				' The data goes through CleanData before it becomes the result, matching the other
				' helpers.
				GartaRa.CIndicatorLib.CleanData(nData)
				PluginDataSeasonalityTwo = nData
				Exit Function
			Else
				bSuccess = False
			End If
		Else
			bSuccess = False
		End If

		' Both failure branches arrive here and leave the same zero-filled result as
		' PluginDataSeasonality.
		_SetVBAFailure(True)

		' Sized from SymbolData.NumRec, so the failure result always has one element per record.
		ReDim nData(SymbolData.NumRec - 1)

		PluginDataSeasonalityTwo = nData

	End Function
	''' <summary>
	''' Three-parameter variant with no reference symbol, so ParameterValueString is never set.
	''' Apart from that, the lookup, fetch, CleanData call and zero-filled fallback match the other
	''' two helpers.
	''' </summary>
	Private Function PluginDataSeasonalCorrelationTwo(ByVal sIndicatorName As String, ByVal nSeasonality As CallaRo.enuSeasonalityFloatingPeriod, ByVal nSeasonalLookback As Integer, ByVal nCorrelationPeriods As Integer) As Single()

		' CInt turns the enum into an Integer before it widens to Single; for example, enum value
		' 3, lookback 10 and 20 correlation periods give {3, 10, 20}.
		Dim afParams As Single() = New Single() {CInt(nSeasonality), nSeasonalLookback, nCorrelationPeriods}

		Dim bSuccess As Boolean = True
		Dim elem As CIndicatorBase
		Dim sIndicator As String
		Dim nData() As Single = Nothing
		Dim nAutoData() As Single = Nothing
		Dim I As Integer

		'the consuming application should have filled this collection when registering indicators
		Dim bShowAutoData As Boolean = Nothing
		'-----------------------------------------------
		If CLanguageLib.mcolIndicators.Contains(sIndicatorName) = True Then

			' The Contains check above keeps Item from being reached with an unregistered key.
			sIndicator = CStr(CLanguageLib.mcolIndicators.Item(sIndicatorName))
			elem = CType(gdelCreatePlottable(sIndicator), CIndicatorBase)

			'get the params array initialized
			For I = 0 To elem.NumParameters - 1
				' NumParameters above three would read past afParams.
				elem.ParameterValue(I) = afParams(I)
			Next I

			' nData is returned through the argument list; a False return falls through to the
			' fallback.
			If elem.GetEntryFilterData(SymbolData, New GartaRa.CIndicatorLib, nData, nAutoData, bShowAutoData) = True Then
				GartaRa.CIndicatorLib.CleanData(nData)
				PluginDataSeasonalCorrelationTwo = nData
				Exit Function
			Else
				bSuccess = False
			End If
		Else
			bSuccess = False
		End If

		' Shared failure path for an unknown name or a False return from GetEntryFilterData.
		_SetVBAFailure(True)

		' With NumRec = 0 the ReDim yields an empty array rather than an error.
		ReDim nData(SymbolData.NumRec - 1)

		PluginDataSeasonalCorrelationTwo = nData

	End Function

	''' <summary>
	''' The money zone wrappers share a positional layout: size, unit enum, end-of-day lookback,
	''' real-time lookback, then any extras. Here nUnit goes through CInt; the siblings place the
	''' enum directly, which widens to the same number.
	''' </summary>
	<COTLanguageFunctions(), _
				CProperty("DVL", "NSMoneyZone.CDevelopingValueLine", "Plugins", "", "Developing Value Line Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function DevelopingValueLine(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Developing Value Line", True, New Single() {fSize, CInt(nUnit), nLookbackEOD, nLookbackRT})

	End Function

	''' <summary>
	''' Adds a constant 1 at index 4, so "Value Line" receives five values from here but six from
	''' ValueLine2.
	''' </summary>
	<COTLanguageFunctions(), _
					CProperty("VL", "NSMoneyZone.CValueLine", "Plugins", "", "Value Line", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function ValueLine(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Value Line", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, 1})

	End Function


	''' <summary>
	''' The upper and lower wrappers share the display name and the array; the only difference is
	''' the Boolean, True here and False in DevelopingMoneyZone_Lower.
	''' </summary>
	<COTLanguageFunctions(), _
				CProperty("DMZ_Upper", "NSMoneyZone.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone", "", Editor.CProperty.enuLongsShorts.enuUpper)> _
	Public Function DevelopingMoneyZone_Upper(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Developing Money Zone", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})

	End Function


	''' <summary>
	''' Identical array to DevelopingMoneyZone_Upper, with False as the flag.
	''' </summary>
	<COTLanguageFunctions(), _
			CProperty("DMZ_Lower", "NSMoneyZone.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone", "", Editor.CProperty.enuLongsShorts.enuLower)> _
	Public Function DevelopingMoneyZone_Lower(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Developing Money Zone", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})

	End Function

	''' <summary>
	''' Five values with a constant 1 last; MoneyZone_Lower sends the identical array with False.
	''' </summary>
	<COTLanguageFunctions(), _
				CProperty("MZ_Upper", "NSMoneyZone.CMoneyZone", "Plugins", "", "Money Zone", "", Editor.CProperty.enuLongsShorts.enuUpper)> _
	Public Function MoneyZone_Upper(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Money Zone", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, 1})

	End Function

	''' <summary>
	''' Same array as MoneyZone_Upper with the flag set to False.
	''' </summary>
	<COTLanguageFunctions(), _
			CProperty("MZ_Lower", "NSMoneyZone.CMoneyZone", "Plugins", "", "Money Zone", "", Editor.CProperty.enuLongsShorts.enuLower)> _
	Public Function MoneyZone_Lower(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Money Zone", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, 1})

	End Function

	''' <summary>
	''' Four values with no trailing constant, matching the developing money zone layout.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("DVAP", "NSMoneyZone.CDevelopingVolumeAtPrice", "Plugins", "", "Developing Volume At Price", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function DevelopingVolumeAtPrice(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Developing Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})

	End Function

	''' <summary>
	''' Five values with a constant 1 last, the same layout as ValueLine and MoneyZone.
	''' </summary>
	<COTLanguageFunctions(), _
			CProperty("VAP", "NSMoneyZone.CVolumeAtPrice", "Plugins", "", "Volume At Price", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VolumeAtPrice(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, 1})

	End Function

	''' <summary>
	''' Sends the same name and four-value array as DevelopingValueLine; the two functions differ
	''' only in their CProperty attributes, so a change to one call does not carry to the other.
	''' </summary>
	<COTLanguageFunctions(), _
				CProperty("DVL2", "NSMoneyZoneTwo.CDevelopingValueLine", "Plugins", "", "Developing Value Line Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function DevelopingValueLine2(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Developing Value Line", True, New Single() {fSize, CInt(nUnit), nLookbackEOD, nLookbackRT})

	End Function

	''' <summary>
	''' Index 4 holds the boundary enum and the constant 1 moves to index 5. ValueLine sends 1 at
	''' index 4 under the same name, so that position holds different values depending on which
	''' function made the call.
	''' </summary>
	<COTLanguageFunctions(), _
					CProperty("VL2", "NSMoneyZoneTwo.CValueLine", "Plugins", "", "Value Line 2", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function ValueLine2(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As CallaRo.enuMoneyZoneBoundaries) As Single()

		Return PluginData("Value Line", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, CInt(nBoundary), 1})

	End Function


	''' <summary>
	''' Same name, array and flag as DevelopingMoneyZone_Upper; only the CProperty attribute
	''' differs.
	''' </summary>
	<COTLanguageFunctions(), _
				CProperty("DMZ_Upper2", "NSMoneyZoneTwo.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone 2", "", Editor.CProperty.enuLongsShorts.enuUpper)> _
	Public Function DevelopingMoneyZone_Upper2(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Developing Money Zone", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})

	End Function


	''' <summary>
	''' Same call as DevelopingMoneyZone_Lower, with False as the flag.
	''' </summary>
	<COTLanguageFunctions(), _
			CProperty("DMZ_Lower2", "NSMoneyZoneTwo.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone 2", "", Editor.CProperty.enuLongsShorts.enuLower)> _
	Public Function DevelopingMoneyZone_Lower2(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Developing Money Zone", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})

	End Function

	''' <summary>
	''' Six values: the five-value MoneyZone layout with the boundary inserted before the constant
	''' 1, sent under the same name "Money Zone".
	''' </summary>
	<COTLanguageFunctions(), _
				CProperty("MZ_Upper2", "NSMoneyZoneTwo.CMoneyZone", "Plugins", "", "Money Zone 2", "", Editor.CProperty.enuLongsShorts.enuUpper)> _
	Public Function MoneyZone_Upper2(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As CallaRo.enuMoneyZoneBoundaries) As Single()

		Return PluginData("Money Zone", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, CInt(nBoundary), 1})

	End Function

	''' <summary>
	''' Identical six-value array to MoneyZone_Upper2, with False as the flag.
	''' </summary>
	<COTLanguageFunctions(), _
			CProperty("MZ_Lower2", "NSMoneyZoneTwo.CMoneyZone", "Plugins", "", "Money Zone 2", "", Editor.CProperty.enuLongsShorts.enuLower)> _
	Public Function MoneyZone_Lower2(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As CallaRo.enuMoneyZoneBoundaries) As Single()

		Return PluginData("Money Zone", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, CInt(nBoundary), 1})

	End Function

	''' <summary>
	''' Same name, four-value array and flag as DevelopingVolumeAtPrice.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("DVAP2", "NSMoneyZoneTwo.CDevelopingVolumeAtPrice", "Plugins", "", "Developing Volume At Price 2", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function DevelopingVolumeAtPrice2(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

		Return PluginData("Developing Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})

	End Function

	''' <summary>
	''' Six values with the boundary at index 4 and 1 at index 5, while VolumeAtPrice sends 1 at
	''' index 4 under the same name.
	''' </summary>
	<COTLanguageFunctions(), _
			CProperty("VAP2", "NSMoneyZoneTwo.CVolumeAtPrice", "Plugins", "", "Volume At Price 2", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VolumeAtPrice2(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As CallaRo.enuMoneyZoneBoundaries) As Single()

		Return PluginData("Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, CInt(nBoundary), 1})

	End Function

	''' <summary>
	''' Ten values in parameter order. The boundary enum widens to Single without CInt, unlike the
	''' version-two wrappers. ValueLine_Conf_Lower sends the same array with False instead of True.
	''' </summary>
	<COTLanguageFunctions(), _
					CProperty("VL_Conf_Upper", "NSMoneyZoneThree.CValueLineConfluence", "Plugins", "", "Value Line Confluence", "", Editor.CProperty.enuLongsShorts.enuUpper)> _
	Public Function ValueLine_Conf_Upper(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, _
									ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, _
									ByVal nBoundary As CallaRo.enuMoneyZoneBoundaries, _
										ByVal nATRPeriods As Integer, ByVal nConfluenceLookback As Integer, _
										ByVal fConfluenceBuffer As Single, ByVal nMinConfluence As Integer, _
										ByVal nLevelDuration As Integer _
									  ) As Single()

		Return PluginData("Value Line Confluence", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, _
											nBoundary, _
												nATRPeriods, nConfluenceLookback, _
												fConfluenceBuffer, nMinConfluence, _
												nLevelDuration _
											  })

	End Function

	''' <summary>
	''' Same ten-value array as ValueLine_Conf_Upper, with False as the flag.
	''' </summary>
	<COTLanguageFunctions(), _
					CProperty("VL_Conf_Lower", "NSMoneyZoneThree.CValueLineConfluence", "Plugins", "", "Value Line Confluence", "", Editor.CProperty.enuLongsShorts.enuLower)> _
	Public Function ValueLine_Conf_Lower(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, _
										ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, _
										ByVal nBoundary As CallaRo.enuMoneyZoneBoundaries, _
											ByVal nATRPeriods As Integer, ByVal nConfluenceLookback As Integer, _
											ByVal fConfluenceBuffer As Single, ByVal nMinConfluence As Integer, _
											ByVal nLevelDuration As Integer _
										  ) As Single()

		Return PluginData("Value Line Confluence", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, _
											nBoundary, _
												nATRPeriods, nConfluenceLookback, _
												fConfluenceBuffer, nMinConfluence, _
												nLevelDuration _
											  })

	End Function

	''' <summary>
	''' The name passed is "Volume at Price Confluence" with a lowercase "at", which differs in case
	''' from the CProperty display text. It is the string PluginData receives, so it is kept exactly
	''' as written.
	''' </summary>
	<COTLanguageFunctions(), _
					CProperty("VAP_Conf_Upper", "NSMoneyZoneThree.CVolumeAtPriceConfluence", "Plugins", "", "Volume At Price Confluence", "", Editor.CProperty.enuLongsShorts.enuUpper)> _
	Public Function VolumeAtPrice_Conf_Upper(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, _
											ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, _
											ByVal nBoundary As CallaRo.enuMoneyZoneBoundaries, _
												ByVal nATRPeriods As Integer, ByVal nConfluenceLookback As Integer, _
												ByVal fConfluenceBuffer As Single, ByVal nMinConfluence As Integer, _
												ByVal nLevelDuration As Integer _
										  ) As Single()

		Return PluginData("Volume at Price Confluence", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, _
											nBoundary, _
												nATRPeriods, nConfluenceLookback, _
												fConfluenceBuffer, nMinConfluence, _
												nLevelDuration _
											   })

	End Function

	''' <summary>
	''' Same ten-value array and name as VolumeAtPrice_Conf_Upper, with False as the flag.
	''' </summary>
	<COTLanguageFunctions(), _
					CProperty("VAP_Conf_Lower", "NSMoneyZoneThree.CVolumeAtPriceConfluence", "Plugins", "", "Volume At Price Confluence", "", Editor.CProperty.enuLongsShorts.enuLower)> _
	Public Function VolumeAtPrice_Conf_Lower(ByVal fSize As Single, ByVal nUnit As CallaRo.enuMoneyZoneUnit, _
												ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, _
												ByVal nBoundary As CallaRo.enuMoneyZoneBoundaries, _
												ByVal nATRPeriods As Integer, ByVal nConfluenceLookback As Integer, _
												ByVal fConfluenceBuffer As Single, ByVal nMinConfluence As Integer, _
												ByVal nLevelDuration As Integer _
											  ) As Single()

		Return PluginData("Volume at Price Confluence", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, _
											nBoundary, _
												nATRPeriods, nConfluenceLookback, _
												fConfluenceBuffer, nMinConfluence, _
												nLevelDuration _
											  })

	End Function

#Region "VWAP Plugin"
	''' <summary>
	''' One-argument overload: boundary periods default to 1, giving {nBoundary, 1}.
	''' </summary>
	<COTLanguageFunctions(), _
					CProperty("VWAP", "ElmeMex.CVWAPIndicator", "Plugins", "", "VWAP Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VolumeWeightedAveragePrice(ByVal nBoundary As Integer) As Single()

		Return PluginData("VWAP", True, New Single() {nBoundary, 1})

	End Function

	''' <summary>
	''' Full form; both values pass through as given, in the same two-position layout as the short
	''' overload.
	''' </summary>
	<COTLanguageFunctions(), _
				CProperty("VWAP", "ElmeMex.CVWAPIndicator", "Plugins", "", "VWAP Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VolumeWeightedAveragePrice(ByVal nBoundary As Integer, ByVal nBoundaryPeriods As Integer) As Single()

		Return PluginData("VWAP", True, New Single() {nBoundary, nBoundaryPeriods})

	End Function

	''' <summary>
	''' Seven positional values: boundary, boundary periods, method, periods, deviation factor, then
	''' two constants. This short form fixes boundary periods and deviation factor at 1, so
	''' nBoundary 0, method 1 and 20 periods give {0, 1, 1, 20, 1, 1, 5}. Index 5 is 1 here, 3 in
	''' VWAPHighPivot and 2 in VWAPLowPivot, while index 6 is 5 in every pivot call.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("VWAPPivot", "ElmeMex.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VWAPPivot(ByVal nBoundary As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer) As Single()

		Return PluginData("VWAP Pivots", True, New Single() {nBoundary, 1, nMethod, nPeriods, 1, 1, 5})

	End Function

	''' <summary>
	''' Full form of the same layout; index 5 alone separates this from the high and low pivot
	''' variants.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("VWAPPivot", "ElmeMex.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VWAPPivot(ByVal nBoundary As Integer, ByVal nBoundaryPeriods As Integer, ByVal nMethod As Integer, _
								ByVal nPeriods As Integer, ByVal fDeviationFactor As Single) As Single()

		Return PluginData("VWAP Pivots", True, New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, 1, 5})

	End Function

	''' <summary>
	''' Short form with 3 at index 5; everything else matches the short VWAPPivot.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("VWAPHighPivot", "ElmeMex.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VWAPHighPivot(ByVal nBoundary As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer) As Single()

		Return PluginData("VWAP Pivots", True, New Single() {nBoundary, 1, nMethod, nPeriods, 1, 3, 5})

	End Function

	''' <summary>
	''' Full form with 3 at index 5 and the caller's deviation factor at index 4.
	''' </summary>
	<COTLanguageFunctions(), _
			CProperty("VWAPHighPivot", "ElmeMex.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VWAPHighPivot(ByVal nBoundary As Integer, ByVal nBoundaryPeriods As Integer, ByVal nMethod As Integer, _
								ByVal nPeriods As Integer, ByVal fDeviationFactor As Single) As Single()

		Return PluginData("VWAP Pivots", True, New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, 3, 5})

	End Function

	''' <summary>
	''' Short form with 2 at index 5, otherwise identical to the short VWAPPivot.
	''' </summary>
	<COTLanguageFunctions(), _
		CProperty("VWAPLowPivot", "ElmeMex.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VWAPLowPivot(ByVal nBoundary As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer) As Single()

		Return PluginData("VWAP Pivots", True, New Single() {nBoundary, 1, nMethod, nPeriods, 1, 2, 5})

	End Function

	''' <summary>
	''' Full form with 2 at index 5.
	''' </summary>
	<COTLanguageFunctions(), _
			CProperty("VWAPLowPivot", "ElmeMex.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VWAPLowPivot(ByVal nBoundary As Integer, ByVal nBoundaryPeriods As Integer, ByVal nMethod As Integer, _
								ByVal nPeriods As Integer, ByVal fDeviationFactor As Single) As Single()

		Return PluginData("VWAP Pivots", True, New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, 2, 5})

	End Function

	'Low Band
	<COTLanguageFunctions(), _
		CProperty("VWAPLowBand", "ElmeMex.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VWAPLowBand(ByVal nBoundary As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer, ByVal nBand As Integer) As Single()

		' Six values ending with nBand; the short form fills boundary periods and deviation factor
		' with 1. The low band passes True, while VWAPHighBand sends the same array with False.
		Return PluginData("VWAP Bands", True, New Single() {nBoundary, 1, nMethod, nPeriods, 1, nBand})

	End Function

	<COTLanguageFunctions(), _
		CProperty("VWAPLowBand", "ElmeMex.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VWAPLowBand(ByVal nBoundary As Integer, ByVal nBoundaryPeriods As Integer, ByVal nMethod As Integer, _
								ByVal nPeriods As Integer, ByVal fDeviationFactor As Single, ByVal nBand As Integer) As Single()

		' Full form; boundary periods and deviation factor come from the caller at indices 1 and
		' 4.
		Return PluginData("VWAP Bands", True, New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, nBand})

	End Function

	'High Band
	<COTLanguageFunctions(), _
		CProperty("VWAPHighBand", "ElmeMex.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VWAPHighBand(ByVal nBoundary As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer, ByVal nBand As Integer) As Single()

		' Same array as the short VWAPLowBand, with False as the flag.
		Return PluginData("VWAP Bands", False, New Single() {nBoundary, 1, nMethod, nPeriods, 1, nBand})

	End Function

	<COTLanguageFunctions(), _
			CProperty("VWAPHighBand", "ElmeMex.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", Editor.CProperty.enuLongsShorts.enuLong)> _
	Public Function VWAPHighBand(ByVal nBoundary As Integer, ByVal nBoundaryPeriods As Integer, ByVal nMethod As Integer, _
								ByVal nPeriods As Integer, ByVal fDeviationFactor As Single, ByVal nBand As Integer) As Single()

		' Same array as the full VWAPLowBand, with False as the flag.
		Return PluginData("VWAP Bands", False, New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, nBand})

	End Function

#End Region

	''' <summary>
	''' Six values ending with a constant -1, passed with True, the flag the other upper wrappers in
	''' this module use.
	''' </summary>
	<COTLanguageFunctions(), _
CProperty("HSMA_Upper", "NSHurstCycleTrader.CShiftedMA", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.enuUpper)> _
	Public Function HurstShiftedMA_Upper(ByVal nPeriods As Integer, ByVal fShift As Single, ByVal fOffset As Single, ByVal nInterpolationBars As Integer, ByVal nType As Integer) As Single()


		Return PluginData("Shifted Moving Average Envelope", True, New Single() {nPeriods, fShift, fOffset, nInterpolationBars, nType, -1})


	End Function

End Module
