' Builds the fixed catalogue of script snippets that a ctlFormulaBuildingBlocks control offers for
' insertion: VB.Net statement templates, '#' directive lines and plotting calls. Each private Add
' helper creates instances of this class and stores them in a caller-supplied SortedList keyed by
' ShortName. The two public entry points then hand the filled list to the control in a single
' AddBuildingBlocks call. Each block carries two texts, and GetBlockText picks between them only
' on whether default parameters are wanted. Because the list is keyed, every name added to the
' same list must be unique, and the list's key order, not the order of the Add calls, decides how
' the blocks are sorted.
Imports MelveTec
Imports VelsaNor

Public Class CFormulaBuildingBlockOmniLanguage
	Inherits CFormulaBuildingBlock

	''' <summary>
	''' Category strings passed to the base constructor: the '#' directive blocks use
	''' msDEFAULTCATEGORY, the plotting helper uses msPLOTCATEGORY and the VB.Net helper uses
	''' msVBNETCATEGORY.
	''' </summary>
	Friend Const msDEFAULTCATEGORY As String = "OmniLanguage"
	Friend Const msPLOTCATEGORY As String = "Plotting"
	Friend Const msVBNETCATEGORY As String = "VB.Net"

	''' <summary>
	''' sName is passed to the base twice, filling both name slots with the same text, and the
	''' remaining base arguments are fixed for every block of this type. sFormulaWithParam receives
	''' the template with parenthesised placeholders such as (condition), and
	''' sFormulaWithoutParameters receives the bare keyword skeleton.
	''' </summary>
	Public Sub New(ByVal sCategory As String, ByVal sName As String, ByVal sFormulaWithParam As String, ByVal sFormulaWithoutParameters As String)
		MyBase.New(sCategory, sName, sName, sFormulaWithParam, sFormulaWithoutParameters, CProperty.enuLongsShorts.DEFAULT, "", "", True, "")
	End Sub

	''' <summary>
	''' Chooses only on bAddDefaultParams: True returns LongFormula and False returns ShortFormula.
	''' bUseLongName, bCodeOnly and bAddDataParam are not consulted, so any combination of them
	''' yields the same text.
	''' </summary>
	Public Overrides Function GetBlockText(ByVal bUseLongName As Boolean, ByVal bAddDefaultParams As Boolean, ByVal bCodeOnly As Boolean, ByVal bAddDataParam As Boolean) As String
		If bAddDefaultParams Then
			Return LongFormula
		Else
			Return ShortFormula
		End If
	End Function

	''' <summary>
	''' Fills one list from all three groups before the control sees it. A name repeated across
	''' groups would make SortedList.Add throw an ArgumentException partway through, and
	''' AddBuildingBlocks would then never be reached.
	''' </summary>
	Public Shared Sub AddOmniLanguage(ByVal oControl As ctlFormulaBuildingBlocks)
		Dim colBlocks As New SortedList()

		AddOmniLanguageVBNet(colBlocks)
		AddOmniLanguagePound(colBlocks)
		AddOmniLanguagePlotting(colBlocks)

		oControl.AddBuildingBlocks(colBlocks)
	End Sub

	''' <summary>
	''' Same flow as AddOmniLanguage but with only the VB.Net statement templates, so the control
	''' receives no '#' directive or plotting blocks from this call.
	''' </summary>
	Public Shared Sub AddTorbeToLanguage(ByVal oControl As ctlFormulaBuildingBlocks)
		Dim colBlocks As New SortedList()

		AddOmniLanguageVBNet(colBlocks)

		oControl.AddBuildingBlocks(colBlocks)
	End Sub

	''' <summary>
	''' Statement templates start with vbTab and end with vbNewLine so they drop in as whole
	''' indented lines, and their bodies get a second tab. IIF is the exception: it has no tab or
	''' line break because it is an expression typed inside a line. The skeleton texts keep the
	''' keywords but replace each body with an empty line. For example, the For Loop template is a
	''' tab, "For (variable) = (initial value) To (end value)", a line break, two tabs and "'
	''' statements", another line break, then a tab and "Next".
	''' </summary>
	Private Shared Sub AddOmniLanguageVBNet(ByVal colBlocks As SortedList)
		Dim oBlock As CFormulaBuildingBlockOmniLanguage

		oBlock = New CFormulaBuildingBlockOmniLanguage(msVBNETCATEGORY, "Dim Single", vbTab & "Dim (variable name) As Single" & vbNewLine, vbTab & "Dim  As Single" & vbNewLine)
		' ShortName is the key, so each display name in this method must differ from the others
		' and from every name in the other two groups whenever they share a list.
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msVBNETCATEGORY, "Dim Integer", vbTab & "Dim (variable name) As Integer" & vbNewLine, vbTab & "Dim  As Integer" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msVBNETCATEGORY, "IIF", "IIF( (condition), (true part), (false part) )", "IIF()")
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msVBNETCATEGORY, "If Then Else", vbTab & "If (condition) Then" & vbNewLine & vbTab & vbTab & "' statements" & vbNewLine & vbTab & "Else" & vbNewLine & vbTab & vbTab & "' statements" & vbNewLine & vbTab & "End If" & vbNewLine, vbTab & "If Then" & vbNewLine & vbNewLine & vbTab & "Else" & vbNewLine & vbNewLine & vbTab & "End If" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msVBNETCATEGORY, "If Then ElseIf Else", vbTab & "If (condition) Then" & vbNewLine & vbTab & vbTab & "' statements" & vbNewLine & vbTab & "ElseIf (condition) Then" & vbNewLine & vbTab & vbTab & "' statements" & vbNewLine & vbTab & "Else" & vbNewLine & vbTab & vbTab & "' statements" & vbNewLine & vbTab & "End If" & vbNewLine, vbTab & "If Then" & vbNewLine & vbNewLine & vbTab & "ElseIf Then" & vbNewLine & vbNewLine & vbTab & "Else" & vbNewLine & vbNewLine & vbTab & "End If" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msVBNETCATEGORY, "For Loop", vbTab & "For (variable) = (initial value) To (end value)" & vbNewLine & vbTab & vbTab & "' statements" & vbNewLine & vbTab & "Next" & vbNewLine, vbTab & "For To" & vbNewLine & vbNewLine & vbTab & "Next" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msVBNETCATEGORY, "While", vbTab & "While (condition)" & vbNewLine & vbTab & vbTab & "' statements" & vbNewLine & vbTab & "End While" & vbNewLine, vbTab & "While" & vbNewLine & vbNewLine & vbTab & "End While" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msVBNETCATEGORY, "Do While Loop", vbTab & "Do While (condition)" & vbNewLine & vbTab & vbTab & "' statements" & vbNewLine & vbTab & "Loop" & vbNewLine, vbTab & "Do While" & vbNewLine & vbNewLine & vbTab & "Loop" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msVBNETCATEGORY, "Do Loop While", vbTab & "Do" & vbNewLine & vbTab & vbTab & "' statements" & vbNewLine & vbTab & "Loop While (condition)" & vbNewLine, vbTab & "Do" & vbNewLine & vbNewLine & vbTab & "Loop While" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msVBNETCATEGORY, "Do Until Loop", vbTab & "Do Until (condition)" & vbNewLine & vbTab & vbTab & "' statements" & vbNewLine & vbTab & "Loop" & vbNewLine, vbTab & "Do Until" & vbNewLine & vbNewLine & vbTab & "Loop" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msVBNETCATEGORY, "Do Loop Until", vbTab & "Do" & vbNewLine & vbTab & vbTab & "' statements" & vbNewLine & vbTab & "Loop Until (condition)" & vbNewLine, vbTab & "Do" & vbNewLine & vbNewLine & vbTab & "Loop Until" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)
	End Sub

	''' <summary>
	''' Directive lines carry no leading tab. For #Indicator, #System and #Stop both texts are
	''' identical, so GetBlockText returns the same line either way. The three #PARAM variants
	''' differ only in their placeholder lists and share the bare "#PARAM" line as their skeleton.
	''' </summary>
	Private Shared Sub AddOmniLanguagePound(ByVal colBlocks As SortedList)
		Dim oBlock As CFormulaBuildingBlockOmniLanguage

		oBlock = New CFormulaBuildingBlockOmniLanguage(msDEFAULTCATEGORY, "#Indicator", "#Indicator" & vbNewLine, "#Indicator" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msDEFAULTCATEGORY, "#System", "#System" & vbNewLine, "#System" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msDEFAULTCATEGORY, "#Stop", "#Stop" & vbNewLine, "#Stop" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		' The doubled quotes inside the string literal produce real quote characters, so the
		' inserted text reads #PARAM "(parameter name)", (default value) with the parameter name
		' written as a quoted string.
		oBlock = New CFormulaBuildingBlockOmniLanguage(msDEFAULTCATEGORY, "#Param Value", "#PARAM """ & "(parameter name)" & """, (default value)" & vbNewLine, "#PARAM" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msDEFAULTCATEGORY, "#Param Value, Display", "#PARAM """ & "(parameter name)" & """, (default value), (minimum display value), (maximum display value)" & vbNewLine, "#PARAM" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msDEFAULTCATEGORY, "#Param Value, Display, Optimization", "#PARAM """ & "(parameter name)" & """, (default value), (minimum display value), (maximum display value), (default optimized (True/False), (default minimum optimization value), (default maximum optimization value), (default increment value)" & vbNewLine, "#PARAM" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)
	End Sub

	''' <summary>
	''' Each plotting call comes in up to three forms, adding color and then width. The forms share
	''' one skeleton, such as "Plot()", but need distinct names because the name is the list key.
	''' Every text ends in vbNewLine, so each call is inserted as its own line.
	''' </summary>
	Private Shared Sub AddOmniLanguagePlotting(ByVal colBlocks As SortedList)
		Dim oBlock As CFormulaBuildingBlockOmniLanguage

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "Plot(Name, Value)", "Plot( """ & "(line name)" & """, (value) )" & vbNewLine, "Plot()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "Plot(Name, Value, Color)", "Plot( """ & "(line name)" & """, (value), (color) )" & vbNewLine, "Plot()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "Plot(Name, Value, Color, LineWidth)", "Plot( """ & "(line name)" & """, (value), (color), (width) )" & vbNewLine, "Plot()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotPrice(Name, Value)", "PlotPrice( """ & "(line name)" & """, (value) )" & vbNewLine, "PlotPrice()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotPrice(Name, Value, Color)", "PlotPrice( """ & "(line name)" & """, (value), (color) )" & vbNewLine, "PlotPrice()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotPrice(Name, Value, Color, LineWidth)", "PlotPrice( """ & "(line name)" & """, (value), (color), (width) )" & vbNewLine, "PlotPrice()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotVolume(Name, Value", "PlotVolume( """ & "(line name)" & """, (value) )" & vbNewLine, "PlotVolume()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotVolume(Name, Value, Color)", "PlotVolume( """ & "(line name)" & """, (value), (color) )" & vbNewLine, "PlotVolume()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotVolume(Name, Value, Color, LineWidth)", "PlotVolume( """ & "(line name)" & """, (value), (color), (width) )" & vbNewLine, "PlotVolume()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		' Trend-line blocks take two coordinate pairs, (X1, Y1) and (X2, Y2), after the line name
		' and before the optional color and width, giving up to seven arguments in the longest
		' form.
		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotTrendLine(Name, X1, Y1, X2, Y2)", "PlotTrendLine( """ & "(line name)" & """, (X1), (Y1), (X2), (Y2) )" & vbNewLine, "PlotTrendLine()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotTrendLine(Name, X1, Y1, X2, Y2, Color)", "PlotTrendLine( """ & "(line name)" & """, (X1), (Y1), (X2), (Y2), (color))" & vbNewLine, "PlotTrendLine()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotTrendLine(Name, X1, Y1, X2, Y2, Color, LineWidth)", "PlotTrendLine( """ & "(line name)" & """, (X1), (Y1), (X2), (Y2), (color), (width))" & vbNewLine, "PlotTrendLine()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotPriceTrendLine(Name, X1, Y1, X2, Y2)", "PlotPriceTrendLine( """ & "(line name)" & """, (X1), (Y1), (X2), (Y2) )" & vbNewLine, "PlotPriceTrendLine()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotPriceTrendLine(Name, X1, Y1, X2, Y2, Color)", "PlotPriceTrendLine( """ & "(line name)" & """, (X1), (Y1), (X2), (Y2), (color))" & vbNewLine, "PlotPriceTrendLine()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotPriceTrendLine(Name, X1, Y1, X2, Y2, Color, LineWidth)", "PlotPriceTrendLine( """ & "(line name)" & """, (X1), (Y1), (X2), (Y2), (color), (width))" & vbNewLine, "PlotPriceTrendLine()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotVolumeTrendLine(Name, X1, Y1, X2, Y2)", "PlotVolumeTrendLine( """ & "(line name)" & """, (X1), (Y1), (X2), (Y2) )" & vbNewLine, "PlotVolumeTrendLine()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotVolumeTrendLine(Name, X1, Y1, X2, Y2, Color)", "PlotVolumeTrendLine( """ & "(line name)" & """, (X1), (Y1), (X2), (Y2), (color))" & vbNewLine, "PlotVolumeTrendLine()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotVolumeTrendLine(Name, X1, Y1, X2, Y2, Color, LineWidth)", "PlotVolumeTrendLine( """ & "(line name)" & """, (X1), (Y1), (X2), (Y2), (color), (width))" & vbNewLine, "PlotVolumeTrendLine()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		' PlotHist places a base-level argument after the value, so its longest form has five
		' arguments where the Plot, PlotPrice and PlotVolume families stop at four.
		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotHist(Name, Value, BaseLevel)", "PlotHist( """ & "(line name)" & """, (value), (baseLevel) )" & vbNewLine, "PlotHist()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotHist(Name, Value, BaseLevel, Color)", "PlotHist( """ & "(line name)" & """, (value), (baseLevel), (color)  )" & vbNewLine, "PlotHist()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotHist(Name, Value, BaseLevel, Color, LineWidth)", "PlotHist( """ & "(line name)" & """, (value), (baseLevel), (color), (width) )" & vbNewLine, "PlotHist()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		' SetScales and PlotLabel have a single form each and take no quoted line name, so their
		' templates hold only bare placeholders.
		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "SetScales(MinScale, MaxScale)", "SetScales( (minScale), (maxScale) )" & vbNewLine, "SetScales()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)

		oBlock = New CFormulaBuildingBlockOmniLanguage(msPLOTCATEGORY, "PlotLabel(Value)", "PlotLabel( (value))" & vbNewLine, "PlotLabel()" & vbNewLine)
		colBlocks.Add(oBlock.ShortName, oBlock)
	End Sub
End Class
