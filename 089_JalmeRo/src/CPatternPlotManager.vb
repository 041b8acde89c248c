' Draws chart-pattern results for one data provider on a picture. Each pattern occurrence loaded
' from the results store gets its own system plot and an "assistant" bullet at its end record, and
' an optional zig-zag of pivot points is drawn as well. Settings must be assigned through
' PatternPlotSettings before Initialize, which builds the plots and fills matAssistantInfo, an
' array indexed by end record that Draw, the mouse handlers and Terminate all read. Draw uses the
' two visibility settings to pick which records' patterns and bullets to show. CheckForSelection
' hit-tests bullets near the mouse and stores a hit in moActivePattern, so the next Draw shows
' that pattern's lines and description text. Terminate releases every plot and clears the shared
' state.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix.CPlottableUtil
Imports System.Drawing

''' <summary>
''' Serves both as a graph derived from CGraphBase and as the IOTGraphManager passed to the system
''' plots it creates; AddGraph initialises any graph handed to it with this object's picture and
''' data provider.
''' </summary>
Public Class CPatternPlotManager
	Inherits CGraphBase
	Implements CallaRo.IOTGraphManager
#Region "Public Enumerations"
	''' <summary>
	''' Selects which records' formed patterns or bullets Draw shows. None shows nothing, RightEdge
	''' only the last nRightEdge visible records, All every visible record, and MostRecent every
	''' visible record but only the latest occurrence per pattern name and term.
	''' </summary>
	Public Enum enuPatternVisibility
		enuPatternVisibilityNone
		enuPatternVisibilityMostRecent
		enuPatternVisibilityRightEdge
		enuPatternVisibilityAll
	End Enum
	
	''' <summary>
	''' Term values are bit flags (1, 2, 4), so Short, Medium and Long together make 7; every name
	''' from enuPatternTermALL down is an alias for that combined value.
	''' </summary>
	Public Enum enuPatternTerm
		enuPatternTermOff = 0
		enuPatternTermShort = 1
		enuPatternTermMedium = 2
		enuPatternTermLong = 4
		enuPatternTermSML = 7
		enuPatternTermALL = enuPatternTermSML
		AnyDuration = enuPatternTermSML
		am_AllTerms = enuPatternTermSML
		_All = enuPatternTermSML
		All = enuPatternTermSML
		AllTerms = enuPatternTermSML
	End Enum
#End Region

#Region "Private Structures"
       ''' <summary>
       ''' One plotted pattern occurrence, stored in matAssistantInfo under its end record. It holds
       ''' the record span checked in InitializePatternPlots, the bullet position (nEndTBO, fPrice,
       ''' nDirection) used for drawing and hit-testing, and the system plot holding its lines.
       ''' </summary>
       Friend Structure TypeAssistantInfo
           Friend sPatternName As String
           Friend sPatternKey As String
           Friend sPatternDesc As String
           Friend nPatternType As CPatternBase.enuPatternType
           Friend nStrength As enuPatternPower
           Friend nDirection As enuPatternDirection
           Friend nTerm As enuPatternTerm
           Friend dStartDate As Date
           Friend dEndDate As Date
           Friend nStartRec As Integer
           Friend nFormRec As Integer
           Friend nEndRec As Integer
           Friend nEndTBO As Integer
           Friend fPrice As Single
           Friend bSelected As Boolean
           Friend oPlot As CSystemPlotExBase
       End Structure

       ''' <summary>
       ''' Input for a plot run, assigned through PatternPlotSettings before Initialize. Dates and
       ''' nStrength filter the results query, atPatternsToPlot lists the candidate patterns, a
       ''' non-empty sPatternKey limits output to that one key, and an nPivotTerm of -1 turns the
       ''' pivot line off. sPatternKey's Length is read directly in Draw and InitializePatternPlots,
       ''' so it must be a string there.
       ''' </summary>
       Friend Structure TypePatternPlotSettings
           Friend sProfileName As String
           Friend dStartDate As Date
           Friend dEndDate As Date
           Friend nStrength As enuPatternPower
           Friend sPatternName As String
           Friend sPatternKey As String
           Friend oIndicatorLib As CIndicatorLibBase
           Friend atPatternsToPlot() As CPatternSettings
           Friend oDisplaySettings As INSDisplaySettings
           Friend nAssistantVisibility As enuPatternVisibility
           Friend nPatternVisibility As enuPatternVisibility
           Friend nRightEdge As Integer
           Friend nPivotTerm As enuTerm
           Friend bDisplayForming As Boolean
           Friend nAssistantTextColor As Integer
           Friend oResults As CPatternResults
       End Structure
#End Region

#Region "Private Constants"

       ' assistant bullets bitmap constants
	Private Const ASSISTANT_BITMAPPATH_SMALL As String = "\Textures\AssistantBullets_Small.bmp"
	Private Const ASSISTANT_BITMAPPATH_MEDIUM As String = "\Textures\AssistantBullets_Medium.bmp"
	Private Const ASSISTANT_BITMAPPATH_LARGE As String = "\Textures\AssistantBullets_Large.bmp"
	''' <summary>
	''' Side length passed to LoadTexture for each of the three bullet bitmaps; the paths above are
	''' appended to the application path.
	''' </summary>
	Private Const ASSISTANT_BITMAP_SIZE As Short = 32
#End Region
	
#Region "Private Variables"
	''' <summary>
	''' Outer manager that creates the system plots in SetupSystemPlot; held from Initialize until
	''' Terminate.
	''' </summary>
	Private moGraphManager As IOTGraphManager
	Private moPicture As IOTPicture
	
	''' <summary>
	''' Copy of the settings structure; because it is a Structure, later changes to a caller's copy
	''' reach this field only when PatternPlotSettings is set again.
	''' </summary>
	Private mtPlotSettings As TypePatternPlotSettings
	
	''' <summary>
	''' Current bullet selection; replaced with a fresh instance whenever a selection is dropped,
	''' and exchanged with callers through GetTag and SetTag.
	''' </summary>
	Private moActivePattern As CActivePattern
	''' <summary>
	''' Jagged array with one slot per data record, sized in InitializePatternPlots; slot n holds
	''' every occurrence whose end record is n, or Nothing when none ends there.
	''' </summary>
	Private matAssistantInfo()() As TypeAssistantInfo
	
       ''' <summary>
       ''' Zig-zag plot built by InitializePivotsPlot; it stays Nothing when the pivot term is -1 or
       ''' there are no records.
       ''' </summary>
       Private moPivotPlot As CSystemPlotBase
	
	''' <summary>
	''' Scale argument passed to every coordinate conversion on moPicture.
	''' </summary>
	Private mnScale As Integer
	Private mnChartZone As enuPCDChartZone
	
	' assistant bullet variables
	Private msBitmapPath As String
	''' <summary>
	''' Bullet geometry set by SetupAssistants before each bullet pass: mnBulletSize is the drawn
	''' square in pixels and mnYOffset the gap between the price point and the bullet.
	''' </summary>
	Private mnBitmapSize As Short
	Private mnBulletSize As Short
	Private mnYOffset As Short
	''' <summary>
	''' Texture handles returned by LoadTexture in InitializeTextures; mnTextureID holds whichever
	''' one SetupAssistants picked for the current bar width.
	''' </summary>
	Private mnTextureIDSmall As Integer
	Private mnTextureIDMedium As Integer
	Private mnTextureIDLarge As Integer
	Private mnTextureID As Integer
#End Region
	
#Region "Public Methods"
	Sub New()
		mbSelected = False
	End Sub
	
	''' <summary>
	''' Gives the graph this object's picture, this manager and the data provider, with the chart
	''' zone passed in as its GraphScale.
	''' </summary>
	Public Sub AddGraph(ByVal oGraph As CallaRo.IOTGraph, ByVal nChartZone As enuPCDChartZone) Implements CallaRo.IOTGraphManager.AddGraph
		oGraph.GraphScale = nChartZone
		oGraph.Initialize(moPicture, Me, moDP)
	End Sub
	
       Public ReadOnly Property OTPicture() As IOTPicture Implements CallaRo.IOTGraphManager.OTPicture
           Get
               OTPicture = moPicture
           End Get
       End Property
	

	Public Function CreateSystemPlot(ByVal oDP As CallaRo.IOTDP, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, ByVal oChild As Object) As CallaRo.IOTSystemPlotEx Implements CallaRo.IOTGraphManager.CreateSystemPlot
		Throw New NotImplementedException("IOTGraphManager_CreateSystemPlot: not implemented.")
	End Function

	Public Sub DeleteSystemPlot(ByVal oSystemPlot As CallaRo.IOTSystemPlotEx) Implements CallaRo.IOTGraphManager.DeleteSystemPlot
		Throw New NotImplementedException("IOTGraphManager_DeleteSystemPlot: not implemented.")
	End Sub
	
	Public Property GraphMode() As enuPCDGraphMode Implements IOTGraphManager.GraphMode
		Get
			Throw New NotImplementedException("IOTGraphManager_GraphMode: not implemented.")
		End Get
		Set(ByVal Value As enuPCDGraphMode)
			Throw New NotImplementedException("IOTGraphManager_GraphMode: not implemented.")
		End Set
       End Property

       Public ReadOnly Property SelectedGraph() As IOTGraph Implements IOTGraphManager.SelectedGraph
           Get
               Throw New NotImplementedException("IOTGraphManager_SelectedGraph: not implemented.")
           End Get
       End Property

	Public Sub DeleteGraph(ByRef oGraph As Object) Implements CallaRo.IOTGraphManager.DeleteGraph
	End Sub

	Public Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean Implements CallaRo.IOTGraphManager.DoubleClick
	End Function

	Public Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As CallaRo.enuKeyMasks) As Boolean Implements CallaRo.IOTGraphManager.KeyDown
	End Function

	Public Overloads Function MouseDown(ByVal nButton As CallaRo.enuMouseButtons, ByVal nShift As CallaRo.enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements CallaRo.IOTGraphManager.MouseDown
	End Function

	Public Overloads Function MouseMove(ByVal nButton As CallaRo.enuMouseButtons, ByVal nShift As CallaRo.enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements CallaRo.IOTGraphManager.MouseMove
	End Function

	Public Overloads Function MouseUp(ByVal nButton As CallaRo.enuMouseButtons, ByVal nShift As CallaRo.enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements CallaRo.IOTGraphManager.MouseUp
	End Function
	
	''' <summary>
	''' Stores the picture, manager and data provider, builds the pattern plots when a strength is
	''' set, then builds the pivot line. Without a data provider it returns after creating an empty
	''' selection holder, leaving matAssistantInfo Nothing, so Draw has nothing to show.
	''' </summary>
	Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
		moPicture = oPicture
		moGraphManager = oGraphManager
		moDP = oDP
		
		moActivePattern = New CActivePattern
		
		If moDP Is Nothing Then Exit Sub
		
		' With Option Strict Off the enum is tested as a number, so any non-zero strength counts
		' as True.
		If mtPlotSettings.nStrength Then
			InitializePatternPlots()
		End If
		
		InitializePivotsPlot()
		
	End Sub
	
	''' <summary>
	''' Terminates every assistant's plot, record by record, before dropping references; the pivot
	''' plot is terminated through its IOTSystemPlotEx interface.
	''' </summary>
	Public Overloads Overrides Sub Terminate()
		Dim nRecCounter As Integer
		Dim nAssistantCounter As Integer
		
		If matAssistantInfo Is Nothing = False Then
			For nRecCounter = 0 To matAssistantInfo.Length - 1
				If matAssistantInfo(nRecCounter) Is Nothing = False Then
					For nAssistantCounter = 0 To matAssistantInfo(nRecCounter).Length - 1
						matAssistantInfo(nRecCounter)(nAssistantCounter).oPlot.Terminate(False)
					Next 
				End If
			Next 
		End If
		

		If moPivotPlot IsNot Nothing Then
			CType(moPivotPlot, IOTSystemPlotEx).Terminate(False)
			moPivotPlot = Nothing
		End If
		
		moDP = Nothing
		moPicture = Nothing
		moGraphManager = Nothing
		matAssistantInfo = Nothing
		moActivePattern = Nothing
	End Sub
	
	''' <summary>
	''' Builds a label of "PatternPlotManager: " followed by the provider's symbol, or just the
	''' prefix when no provider is set.
	''' </summary>
	Public Overloads Overrides ReadOnly Property Name() As String
		Get
			Dim sTemp As String
			
			sTemp = "PatternPlotManager: "
			If moDP Is Nothing = False Then
				sTemp = sTemp & CType(moDP, CNSDPBase).Symbol
			End If
			Name = sTemp
		End Get
	End Property
	
	
	''' <summary>
	''' Only the chart-zone property is supported; any other ID raises ApplicationException naming
	''' that ID.
	''' </summary>
	Public Overrides Function GetProperties(ByVal nPropID As Short) As Object
		Select Case nPropID
               Case enuGraphProp.enuGPChartZone
                   Return mnChartZone
			Case Else
                   Throw New ApplicationException("Invalid signal property: " & CType(nPropID, enuGraphProp).ToString)
		End Select
	End Function
	
	''' <summary>
	''' Counterpart of GetProperties: stores the chart zone and rejects every other ID.
	''' </summary>
	Public Overloads Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)
		Select Case nPropID
               Case enuGraphProp.enuGPChartZone
                   mnChartZone = CType(Value, enuPCDChartZone)
			Case Else
				Throw New ApplicationException("Invalid signal property: " & CType(nPropID, enuGraphProp).ToString)
		End Select
	End Sub
	
	Public Overloads Overrides Property GraphScale() As Integer
		Get
			GraphScale = mnScale
		End Get
		Set(ByVal Value As Integer)
			mnScale = Value
		End Set
	End Property

	''' <summary>
	''' The tag is the active-pattern selection, so an outer owner can read or restore which bullet
	''' is selected.
	''' </summary>
	Public Overloads Overrides Function GetTag() As Object
		Return moActivePattern
	End Function

	Public Overloads Overrides Sub SetTag(ByVal oTag As Object)
		moActivePattern = CType(oTag, CActivePattern)
	End Sub
	
	Public Overloads Overrides ReadOnly Property Type() As enuGraphType
		Get
               Return enuGraphType.enuGTPatternPlot
		End Get
	End Property
	
	Private mbSelected As Boolean
	Public Overloads Overrides Property Selected() As Boolean
		Get
			Selected = mbSelected
		End Get
		Set(ByVal Value As Boolean)
			mbSelected = Value
		End Set
	End Property
	
	Public Overloads Overrides Function GetSettings() As Byte()
		Return Nothing
	End Function
	
	Public Overloads Overrides Sub SetSettings(ByVal oSettings() As Byte)
		
	End Sub
	
	''' <summary>
	''' Gets and sets a copy of the settings structure; it must be set before Initialize for
	''' patterns or pivots to be built.
	''' </summary>
	Friend Property PatternPlotSettings() As TypePatternPlotSettings
		Get
			Return mtPlotSettings
		End Get
		Set(ByVal Value As TypePatternPlotSettings)
			mtPlotSettings = Value
           End Set
	End Property
	
	''' <summary>
	''' Empty means no data provider is attached, the same condition that makes Initialize and the
	''' pattern builders return early.
	''' </summary>
	Public Overloads Overrides ReadOnly Property IsEmpty() As Boolean
		Get
			IsEmpty = moDP Is Nothing
		End Get
	End Property
	
	''' <summary>
	''' Re-entry guard: a nested Draw call made while drawing returns at once, and Finally clears
	''' the flag even when a draw throws.
	''' </summary>
	Dim InDraw As Boolean
	''' <summary>
	''' Works out the first record for formed patterns and the first record for bullets from their
	''' visibility settings. It then draws forming patterns, formed patterns, and bullets (with any
	''' selected pattern's lines and text), and finally the pivot line.
	''' </summary>
	Public Overloads Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
		Dim nFormedStart As Integer
		Dim nAssistantStart As Integer
		
		If moPicture Is Nothing Then Exit Sub
		If InDraw Then Exit Sub
		
		Try
			InDraw = True
			
			If matAssistantInfo Is Nothing = False Then
				If matAssistantInfo.Length > 0 Then
					' Clamps the requested end to the last slot of matAssistantInfo so the loops
					' below stay inside the array.
					If nEndRec > matAssistantInfo.Length - 1 Then
						nEndRec = matAssistantInfo.Length - 1
					End If
					
					Select Case mtPlotSettings.nPatternVisibility
						Case enuPatternVisibility.enuPatternVisibilityNone
							' None pushes the start past the end, so the loops in the draw
							' routines run zero times.
							nFormedStart = nEndRec + 1
						Case enuPatternVisibility.enuPatternVisibilityRightEdge
							' RightEdge keeps the last nRightEdge records: with nEndRec 499 and
							' nRightEdge 20 the start is 480. It is raised to nStartRec when the
							' visible range is narrower than that.
							nFormedStart = nEndRec - mtPlotSettings.nRightEdge + 1
							If nFormedStart < nStartRec Then
								nFormedStart = nStartRec
							End If
						Case enuPatternVisibility.enuPatternVisibilityAll
							nFormedStart = nStartRec
						' MostRecent covers the whole visible range; the draw routines themselves
						' drop the older occurrences.
						Case enuPatternVisibility.enuPatternVisibilityMostRecent
							nFormedStart = nStartRec
					End Select
					
					Select Case mtPlotSettings.nAssistantVisibility
						Case enuPatternVisibility.enuPatternVisibilityNone
							nAssistantStart = nEndRec + 1
						Case enuPatternVisibility.enuPatternVisibilityRightEdge
							nAssistantStart = nEndRec - mtPlotSettings.nRightEdge + 1
							If nAssistantStart < nStartRec Then
								nAssistantStart = nStartRec
							End If
						Case enuPatternVisibility.enuPatternVisibilityAll
							nAssistantStart = nStartRec
						Case enuPatternVisibility.enuPatternVisibilityMostRecent
							nAssistantStart = nStartRec
					End Select
					
					' A non-empty pattern key shows its occurrences across the whole visible
					' range, whatever either visibility setting says.
					If mtPlotSettings.sPatternKey.Length > 0 Then
						nFormedStart = nStartRec
						nAssistantStart = nStartRec
					End If
					
					' Forming patterns, formed patterns and bullets are drawn in this order, with
					' the selected pattern's text drawn last inside DrawAssistants.
					DrawFormingPatterns(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
					DrawFormedPatterns(fOri_X, fOri_Y, fWidth, fHeight, nFormedStart, nStartRec, nEndRec)
					DrawAssistants(fOri_X, fOri_Y, fWidth, fHeight, nAssistantStart, nStartRec, nEndRec)
				End If
			End If
			
			' The pivot line is drawn even when no pattern results exist.
			DrawPivotPoints(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
		Finally
			InDraw = False
		End Try
	End Sub
	
	''' <summary>
	''' Hover hit-test. The result is True when a bullet is under the mouse and also when an earlier
	''' selection has just been dropped, so callers can use it to trigger a redraw.
	''' </summary>
	Public Overloads Overrides Function MouseMove(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
		
		If CheckForSelection(fX, fY, True) Then
			mbSelected = True
		Else
			mbSelected = False
		End If
		
		Return mbSelected
		
	End Function
	
	''' <summary>
	''' Same hit-test as MouseMove, run when a button is pressed.
	''' </summary>
	Public Overloads Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
		
		If CheckForSelection(fX, fY, False) Then
			mbSelected = True
		Else
			mbSelected = False
		End If
		
           Return mbSelected
		
	End Function
	
	''' <summary>
	''' Same hit-test again, run when the button is released.
	''' </summary>
	Public Overloads Overrides Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
		
		If CheckForSelection(fX, fY, False) Then
			mbSelected = True
		Else
			mbSelected = False
		End If
		
		Return mbSelected
	End Function
#End Region
	
#Region "Private Methods"
	''' <summary>
	''' Loads stored results for every enabled pattern, or for every pattern when a key is set, and
	''' converts each result's dates to record numbers. A result is kept only if its records run
	''' start ≤ form ≤ end and its span fits the chosen term. Each kept result gets its own system
	''' plot and an assistant entry under its end record.
	''' </summary>
	Private Sub InitializePatternPlots()
		Dim oPlottable As CPlottableBase
		Dim oPattern As CPatternBase
		Dim oPatternSettings As CPatternSettings
		Dim oSubPatternSettings As CSubPatternSettings
		Dim oPatternPlot As CSystemPlotBase
		Dim tResults() As CPatternBase.TypePatternResult
		Dim tResult As CPatternBase.TypePatternResult
		Dim fResultPrice As Single
		Dim nResultDirection As enuPatternDirection
		Dim nSettingsTerm As enuPatternTerm
		Dim nResultStart As Integer
		Dim nResultForm As Integer
		Dim nResultEnd As Integer
		Dim nResultEndTBO As Integer
		Dim nSettingsIndex As Integer
		Dim bTermIn As Boolean
		Dim sPatternCode As String
		
		If moDP Is Nothing Then Exit Sub
           If mtPlotSettings.atPatternsToPlot Is Nothing Then Exit Sub

           InitializeTextures()
		
		' One slot per record; Preserve keeps the entries from any earlier call.
		ReDim Preserve matAssistantInfo(CType(moDP, CNSDPBase).NumRec - 1)
		
		' plot all of the patterns
           For nSettingsIndex = 0 To mtPlotSettings.atPatternsToPlot.Length - 1
               oPatternSettings = mtPlotSettings.atPatternsToPlot(nSettingsIndex)
			If oPatternSettings Is Nothing = False Then
				oPlottable = oPatternSettings.oPlotInfo.Plottable
				oPattern = CType(oPlottable, CPatternBase)
				
				If oPatternSettings.bEnabled OrElse mtPlotSettings.sPatternKey.Length > 0 Then
					' Ordinary patterns need their library to be authorised and CPRM3 patterns
					' need the CPRM3 authorisation; patterns failing this are skipped entirely.
					If (oPattern.CPRM3 = False AndAlso goSecurity.AuthorizedSystem(oPlottable.LibraryID)) OrElse (oPattern.CPRM3 AndAlso goSecurity.AuthorizedCPRM3) Then
                           ' Custom patterns are looked up by their custom name, all others by
                           ' unique ID.
                           tResults = LoadResults(CStr(IIf(oPatternSettings.bCustom, oPattern.CustomName, oPattern.UniqueID)), oPatternSettings.Pattern.Custom, moDP)
						If tResults Is Nothing = False Then
							If tResults.Length > 0 Then
								For Each tResult In tResults
									' Term precedence: authorised custom patterns accept all
									' terms. CPRM3 patterns take their enablement and term from
									' the sub-pattern whose code is derived from the result key.
									' Everything else uses the pattern's own term.
									If goSecurity.AuthorizedCPRM5 AndAlso oPatternSettings.bCustom Then
										nSettingsTerm = enuPatternTerm.enuPatternTermSML
										bTermIn = True
									Else
										If goSecurity.AuthorizedCPRM3 AndAlso
											oPattern.CPRM3 Then
											sPatternCode = oPattern.GetPatternCodeFromKey(tResult.sPatternKey)
											oSubPatternSettings = oPatternSettings.colSubPatterns.Item(sPatternCode)
											bTermIn = oSubPatternSettings.Enabled
											nSettingsTerm = oSubPatternSettings.PatternTerm
										Else
											nSettingsTerm = oPatternSettings.nPatternTerm
											bTermIn = True
										End If
									End If
									
									' A pattern-key filter overrides the choice above: all terms
									' are allowed, but only the result with exactly that key
									' passes.
									If mtPlotSettings.sPatternKey.Length > 0 Then
										nSettingsTerm = enuPatternTerm.enuPatternTermSML
										bTermIn = (tResult.sPatternKey = mtPlotSettings.sPatternKey)
									End If
									
                                       ' FindRecordByDate maps each date to a record index; a
                                       ' negative start is rejected below, and the ordering checks
                                       ' bound the form and end records against it.
                                       nResultStart = CType(moDP, CNSDPBase).FindRecordByDate(tResult.dStartDate)
                                       nResultForm = CType(moDP, CNSDPBase).FindRecordByDate(tResult.dFormDate)
                                       nResultEnd = CType(moDP, CNSDPBase).FindRecordByDate(tResult.dEndDate)
																			
									If bTermIn Then
										If nResultStart >= 0 Then
											If nResultForm >= nResultStart Then
												If nResultForm <= nResultEnd Then
													If nResultEnd >= nResultStart Then
														' WithinTerm receives the span in records; for
														' example, start 100 and end 130 give a span of 30,
														' tested against the term flags.
														If CPatternUtils.WithinTerm(nResultEnd - nResultStart, nSettingsTerm) Then
                                                               nResultEndTBO = moDP.TBO(nResultEnd)
															' Valid signals are treated as bullish and anchored
															' at the end record's low; all others are bearish at
															' its high, and that price positions the bullet.
															If tResult.nDirection = CPatternBase.enuSignalSign.enuSignalSignValid Then
                                                                   fResultPrice = CType(moDP, CNSDPBase).Low(nResultEnd)
																nResultDirection = enuPatternDirection.enuPatternDirectionBullish
															Else
                                                                   fResultPrice = CType(moDP, CNSDPBase).High(nResultEnd)
																nResultDirection = enuPatternDirection.enuPatternDirectionBearish
															End If
															
                                                               oPatternPlot = AddPatternPlot(oPattern, tResult, nResultStart, nResultEnd)
															
															' A non-empty custom name replaces the description
															' shown in the bullet text. It is applied after
															' AddPatternPlot has run, so only the assistant
															' entry carries it.
															If oPattern.CustomName Is Nothing = False Then
																If oPattern.CustomName.Length > 0 Then
																	tResult.sDescription = oPattern.CustomName
																End If
															End If
															
                                                               AddAssistant(tResult, nSettingsTerm, nResultDirection, nResultStart, nResultForm, nResultEnd, nResultEndTBO, fResultPrice, oPatternPlot)
														End If
													End If
												End If
											End If
										End If
									End If
								Next tResult
							End If
						End If
					End If
				End If
			End If
		Next nSettingsIndex
	End Sub
	
	''' <summary>
	''' Loads the three bullet bitmaps at the 32-pixel size, passing magenta ORed with
	''' &amp;HFF000000 as the colour argument.
	''' </summary>
	Private Sub InitializeTextures()
		mnTextureIDSmall = moPicture.LoadTexture(PelviLix.modAppUtils.AppPath & ASSISTANT_BITMAPPATH_SMALL, ASSISTANT_BITMAP_SIZE, ColorTranslator.ToWin32(Color.Magenta) Or &HFF000000)
		mnTextureIDMedium = moPicture.LoadTexture(PelviLix.modAppUtils.AppPath & ASSISTANT_BITMAPPATH_MEDIUM, ASSISTANT_BITMAP_SIZE, ColorTranslator.ToWin32(Color.Magenta) Or &HFF000000)
		mnTextureIDLarge = moPicture.LoadTexture(PelviLix.modAppUtils.AppPath & ASSISTANT_BITMAPPATH_LARGE, ASSISTANT_BITMAP_SIZE, ColorTranslator.ToWin32(Color.Magenta) Or &HFF000000)
	End Sub
	
	''' <summary>
	''' Queries the results store with the settings' date range and strength, plus the provider's
	''' symbol, country, exchange, symbol type, periodicity and compression.
	''' </summary>
	Private Function LoadResults(ByVal sPatternName As String, ByVal bCustom As Boolean, ByVal oDP As CNSDPBase) As CPatternBase.TypePatternResult()
		LoadResults = mtPlotSettings.oResults.LoadResults(sPatternName, bCustom, mtPlotSettings.dStartDate, mtPlotSettings.dEndDate, mtPlotSettings.nStrength, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
	End Function
	
	''' <summary>
	''' Creates a plot for one occurrence and loads line styles under a key built from a prefix and
	''' the pattern name. The pattern then plots itself into that plot over the given record range.
	''' For example, a CPRM3 pattern with unique ID X uses the style key "CPRM3_Patterns_X", and a
	''' custom pattern uses "Custom_Patterns_" plus its custom name.
	''' </summary>
	Private Function AddPatternPlot(ByVal oPattern As CPatternBase, ByVal tResult As CPatternBase.TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As CSystemPlotBase
		Dim sLineString As String
		Dim sPatternName As String
		Dim oPatternPlot As CSystemPlotBase
		
		sLineString = ""
		If oPattern.Custom Then
			sLineString = "Custom_"
			sPatternName = oPattern.CustomName
		Else
			If oPattern.CPRM3 Then
				sLineString = "CPRM3_"
			End If
			sPatternName = oPattern.UniqueID
		End If
		sLineString = sLineString & "Patterns_"
		
           oPatternPlot = SetupSystemPlot(sPatternName, tResult.sPatternKey, tResult.dStartDate, "CAssistantManager", moDP)

           LoadLineStyles(oPattern, mtPlotSettings.oDisplaySettings, sLineString & sPatternName)
		
		oPattern.PlotSpecificPattern(moDP, mtPlotSettings.oIndicatorLib, oPatternPlot, tResult, nStartRec, nEndRec)
		
		Return oPatternPlot
	End Function
	
	''' <summary>
	''' Picks the bullet texture from the device width of one bar, measured between the last two
	''' TBOs. For example, 12 pixels is above 10 but not above 25, so the medium texture is used.
	''' All three branches set the same 32/16/5 sizes.
	''' </summary>
	Private Sub SetupAssistants()
		Dim sngRecWidth As Single
		
		If moPicture Is Nothing Then Exit Sub
		
		sngRecWidth = moPicture.XUserToDev(moPicture.RightTBO, 1) - moPicture.XUserToDev(moPicture.RightTBO - 1, 1)
		
		If sngRecWidth > 25 Then
			msBitmapPath = ASSISTANT_BITMAPPATH_LARGE
			
			mnTextureID = mnTextureIDLarge
			
			mnBitmapSize = 32
			
			mnBulletSize = 16
			mnYOffset = 5
		ElseIf sngRecWidth > 10 Then 
			msBitmapPath = ASSISTANT_BITMAPPATH_MEDIUM
			
			mnTextureID = mnTextureIDMedium
			
			mnBitmapSize = 32
			
			mnBulletSize = 16
			mnYOffset = 5
		Else
			msBitmapPath = ASSISTANT_BITMAPPATH_SMALL
			
			mnTextureID = mnTextureIDSmall
			
			mnBitmapSize = 32
			
			mnBulletSize = 16
			mnYOffset = 5
		End If
	End Sub
	
       ''' <summary>
       ''' Gets a plot from the outer manager and terminates its initial setup. It then
       ''' re-initialises the plot with this object as its manager, in the middle chart zone. The
       ''' plot name from MakeGraphName carries the symbol, pattern, key and start date.
       ''' </summary>
       Private Function SetupSystemPlot(ByVal sPatternName As String, ByVal sPatternKey As String, ByVal dStartDate As Date, ByVal sProgID As String, ByVal oDP As CallaRo.COTDPBase) As CallaRo.CSystemPlotBase
		Dim oPatternPlot As CallaRo.CSystemPlotExBase
		Dim sGraphName As String
		
           sGraphName = MakeGraphName(sPatternName, sPatternKey, dStartDate)

           oPatternPlot = CType(moGraphManager.CreateSystemPlot(oDP, CType(oDP, CNSDPBase).Periodicity, CType(oDP, CNSDPBase).Compression, "", sGraphName, enuPlotType.enuPCDPatterns, sProgID, Me), CSystemPlotExBase)
		
		oPatternPlot.Terminate(False)
		
		oPatternPlot.ProgID = sProgID
		
           oPatternPlot.Initialize(Me, oDP, CType(oDP, CNSDPBase).Periodicity, CType(oDP, CNSDPBase).Compression, "", enuPlotType.enuPCDPatterns, enuPCDChartZone.enuPCDChartZoneMiddle)
		
		oPatternPlot.Name = sGraphName
		
		Return oPatternPlot
	End Function
	
	''' <summary>
	''' Appends an entry to the slot of its end record, growing the slot by one. Entries in a slot
	''' keep insertion order, which is the order DrawAssistants scans when highlighting.
	''' </summary>
	Private Sub AddAssistant(ByVal tResult As CPatternBase.TypePatternResult, ByVal nTerm As enuPatternTerm, ByVal nDirection As enuPatternDirection, ByVal nStartRec As Integer, ByVal nFormRec As Integer, ByVal nEndRec As Integer, ByVal nEndTBO As Integer, ByVal fPrice As Single, ByVal oPlot As CallaRo.CSystemPlotBase)
		Dim atAssistants() As TypeAssistantInfo
		Dim tAssistInfo As TypeAssistantInfo
		
		' Arrays are references, so atAssistants starts as the slot's own array. After ReDim it is
		' a new array, which is why it is written back to the slot at the end.
		atAssistants = matAssistantInfo(nEndRec)
		
		If atAssistants Is Nothing Then
			ReDim atAssistants(0)
			' tAssistInfo is a structure copy, so it is filled first and then stored into the new
			' last position below.
			tAssistInfo = atAssistants(0)
		Else
			ReDim Preserve atAssistants(atAssistants.Length)
			tAssistInfo = atAssistants(atAssistants.Length - 1)
		End If
		
		tAssistInfo.sPatternName = tResult.sPatternName
		tAssistInfo.sPatternKey = tResult.sPatternKey
		tAssistInfo.sPatternDesc = tResult.sDescription
		tAssistInfo.nPatternType = tResult.nType
		tAssistInfo.nStrength = tResult.nStrength
		tAssistInfo.nDirection = nDirection
		tAssistInfo.nTerm = nTerm
		tAssistInfo.dStartDate = tResult.dStartDate
		tAssistInfo.dEndDate = tResult.dEndDate
		tAssistInfo.nStartRec = nStartRec
		tAssistInfo.nFormRec = nFormRec
		tAssistInfo.nEndRec = nEndRec
		tAssistInfo.nEndTBO = nEndTBO
		tAssistInfo.fPrice = fPrice
		tAssistInfo.oPlot = oPlot
		' Both branches write the new last element; with a single element that index is 0.
		If atAssistants.Length - 1 > 0 Then
			atAssistants(atAssistants.Length - 1) = tAssistInfo
		Else
			atAssistants(0) = tAssistInfo
		End If
		
		matAssistantInfo(nEndRec) = atAssistants
	End Sub
	
       ''' <summary>
       ''' For example, symbol "ABC", pattern "P" and key "K" give "CPatternPlotManager: ABC (P-K-",
       ''' then the start date as CStr formats it, then ")". "NONE" replaces the symbol when there
       ''' is no provider.
       ''' </summary>
       Private Function MakeGraphName(ByVal sPatternName As String, ByVal sPatternKey As String, ByVal dStartDate As Date) As String
		Dim sSymbol As String
		
           If moDP Is Nothing = False Then
               sSymbol = CType(moDP, CNSDPBase).Symbol
           Else
               sSymbol = "NONE"
           End If
		
           Return "CPatternPlotManager: " & sSymbol & " (" & sPatternName & "-" & sPatternKey & "-" & CStr(dStartDate) & ")"

	End Function
	
	''' <summary>
	''' Clears the flag on the previously selected entry. If bullets are visible, it maps the mouse
	''' X to a record, finds the nearest bullet within ten records and tests whether the mouse is
	''' inside that bullet's box. A hit sets the entry's flag and copies it into moActivePattern.
	''' Returns True on a hit or when an existing selection is dropped, and False otherwise.
	''' </summary>
	Private Function CheckForSelection(ByVal fMouseX As Single, ByVal fMouseY As Single, ByVal bMouseMove As Boolean) As Boolean
		Dim nCurrentRec As Integer
		Dim fTBO As Single
		Dim nClosestRec As Integer
		Dim nClosestPattern As Integer
		
		If moDP Is Nothing Then
			CheckForSelection = False
			Exit Function
		End If
		
		If matAssistantInfo Is Nothing Then
			CheckForSelection = False
			Exit Function
		End If
		
		If moActivePattern.Selected Then
			matAssistantInfo(moActivePattern.EndRec)(moActivePattern.Pattern).bSelected = False
		End If
		
		' Any assistant visibility other than None enables hit-testing.
		If mtPlotSettings.nAssistantVisibility Then
			fTBO = moPicture.YDevToUser(fMouseY, mnScale)
               fTBO = moPicture.XDevToUser(fMouseX, mnScale)
               
               ' XDevToUser gives a TBO, which is converted to a record index; a negative result
               ' means the mouse is outside the data.
               nCurrentRec = moDP.FindRecordByTBO(CInt(Fix(fTBO)))
			
			If nCurrentRec < 0 Then
				CheckForSelection = False
				If moActivePattern.Selected Then
					moActivePattern = New CActivePattern
					CheckForSelection = True
				End If
				Exit Function
			End If
			
			If FindCloseOccurrance(fMouseX, fMouseY, nCurrentRec, nClosestRec, nClosestPattern) Then
				If CloseToAssistant(fMouseX, fMouseY, matAssistantInfo(nClosestRec)(nClosestPattern).nEndTBO, matAssistantInfo(nClosestRec)(nClosestPattern).fPrice, matAssistantInfo(nClosestRec)(nClosestPattern).nDirection) Then
					matAssistantInfo(nClosestRec)(nClosestPattern).bSelected = True
					moActivePattern.SetInformation(matAssistantInfo(nClosestRec)(nClosestPattern), nClosestRec, nClosestPattern, True)
					CheckForSelection = True
					Exit Function
				End If
			End If
		End If
		
		If moActivePattern.Selected Then
			moActivePattern = New CActivePattern
			CheckForSelection = True
		End If
	End Function
	
	''' <summary>
	''' Scans records from ten before to ten after nCurrentRec, clamped to the data, and computes
	''' each PATTERN bullet's device centre. It keeps the bullet with the smallest Euclidean
	''' distance to the mouse and returns its record and slot index through the ByRef arguments.
	''' </summary>
	Private Function FindCloseOccurrance(ByVal fMouseX As Single, ByVal fMouseY As Single, ByVal nCurrentRec As Integer, ByRef nClosestRec As Integer, ByRef nClosestPattern As Integer) As Boolean
		Dim nRecCounter As Integer
		Dim nAssistantCounter As Integer
		Dim atAssistantInfo() As TypeAssistantInfo
		Dim bDontCheck As Boolean
		Dim fDistance As Double
		Dim nTempDistance As Double
		Dim bFoundRec As Boolean
		Dim nStartRec As Integer
           Dim nEndRec As Integer
           Dim nLastRec As Integer
		Dim nPatternRec As Integer
		Dim sngNewX As Single
		Dim sngNewY As Single
		Dim poLowerAssistantEntry As PointF
		Dim poCurrentCoordEntry As PointF
		
		If moDP Is Nothing Then Exit Function
		If CType(moDP, CNSDPBase).NumRec <= 0 Then Exit Function
		
		If GetBounds(nStartRec, nEndRec) = False Then Exit Function

		' nPatternRec stays 0 when fewer than ten records come before the current one.
		If nCurrentRec - 10 >= 0 Then
			nPatternRec = nCurrentRec - 10
		End If
		
		If CType(moDP, CNSDPBase).NumRec - 1 > nCurrentRec + 10 Then
			nLastRec = nCurrentRec + 10
		Else
               nLastRec = CType(moDP, CNSDPBase).NumRec - 1
		End If
		
		' Gives up if either the visible end or the scan end lies beyond the assistant array.
		If nEndRec > matAssistantInfo.Length - 1 Then Return False
		If nLastRec > matAssistantInfo.Length - 1 Then Return False
		
		For nRecCounter = nPatternRec To nLastRec
			
			atAssistantInfo = matAssistantInfo(nRecCounter)
			
			If atAssistantInfo Is Nothing = False Then
				For nAssistantCounter = 0 To atAssistantInfo.Length - 1
					If atAssistantInfo(nAssistantCounter).nPatternType = CPatternBase.enuPatternType.enuPatternTypePATTERN Then
						' Visibility filtering applies only when no pattern key is set, matching
						' Draw, where a key shows everything.
						If mtPlotSettings.sPatternKey Is Nothing OrElse mtPlotSettings.sPatternKey.Length = 0 Then
							If mtPlotSettings.nAssistantVisibility = enuPatternVisibility.enuPatternVisibilityMostRecent Then
								bDontCheck = Not MostRecentAssistant(atAssistantInfo(nAssistantCounter), nStartRec, nEndRec)
							ElseIf mtPlotSettings.nAssistantVisibility = enuPatternVisibility.enuPatternVisibilityRightEdge Then
                                   ' Under right-edge visibility, bullets that end nRightEdge
                                   ' or more records before the visible end are skipped.
                                   bDontCheck = moDP.FindRecordByTBO(atAssistantInfo(nAssistantCounter).nEndTBO) <= nEndRec - mtPlotSettings.nRightEdge
							End If
						End If
						
						If bDontCheck = False Then
							' The bullet centre is half a bullet plus the offset away from the
							' price point, on the side DrawAssistant uses for that direction.
							sngNewX = moPicture.XUserToDev(atAssistantInfo(nAssistantCounter).nEndTBO, mnScale)
							If atAssistantInfo(nAssistantCounter).nDirection = -1 Then
								sngNewY = moPicture.YUserToDev(atAssistantInfo(nAssistantCounter).fPrice, mnScale) + (mnYOffset + mnBulletSize / 2)
							Else
								sngNewY = moPicture.YUserToDev(atAssistantInfo(nAssistantCounter).fPrice, mnScale) - (mnYOffset + mnBulletSize / 2)
							End If

                               ' Entries with a TBO of 0 or less are not candidates.
                               If atAssistantInfo(nAssistantCounter).nEndTBO > 0 Then
                                   ' The first candidate sets the minimum, and later ones replace
                                   ' it only when strictly closer, so ties keep the earlier
                                   ' record.
                                   If bFoundRec = False Then
                                       poCurrentCoordEntry = New PointF(fMouseX, fMouseY)
                                       poLowerAssistantEntry = New PointF(sngNewX, sngNewY)
                                       fDistance = DistPoints(poCurrentCoordEntry, poLowerAssistantEntry)
                                       nClosestRec = nRecCounter
                                       nClosestPattern = nAssistantCounter
                                       bFoundRec = True
                                   Else
                                       poLowerAssistantEntry = New PointF(fMouseX, fMouseY)
                                       poCurrentCoordEntry = New PointF(sngNewX, sngNewY)

                                       nTempDistance = DistPoints(poLowerAssistantEntry, poCurrentCoordEntry)

                                       If nTempDistance < fDistance Then
                                           poCurrentCoordEntry = New PointF(fMouseX, fMouseY)
                                           poLowerAssistantEntry = New PointF(sngNewX, sngNewY)
                                           fDistance = DistPoints(poCurrentCoordEntry, poLowerAssistantEntry)
                                           nClosestRec = nRecCounter
                                           nClosestPattern = nAssistantCounter
                                       End If
                                   End If
                               End If
                           End If

                       End If

                   Next nAssistantCounter

			End If
			
		Next nRecCounter

           FindCloseOccurrance = bFoundRec

       End Function

       ''' <summary>
       ''' Converts the picture's left and right TBOs to records. A start before the data is clamped
       ''' to 0, while a missing end or an inverted range returns False.
       ''' </summary>
       Private Function GetBounds(ByRef nStartRec As Integer, ByRef nEndRec As Integer) As Boolean

           If moDP Is Nothing Then Return False

           nStartRec = moDP.FindRecordByTBO(moPicture.LeftTBO)
		nEndRec = moDP.FindRecordByTBO(moPicture.RightTBO)
		
		If nStartRec < 0 Then nStartRec = 0
		
		If nEndRec < 0 Then Return False
		If nStartRec > nEndRec Then Return False
		
		Return True
	End Function
	
	''' <summary>
	''' Walks back from nEndRec and stops at the first PATTERN entry with the same name, compared
	''' case-insensitively. Returns True only if that entry has the same end TBO as the one being
	''' checked, and False when no same-name entry lies in range.
	''' </summary>
	Private Function MostRecentAssistant(ByVal tAssistToCheck As TypeAssistantInfo, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As Boolean
		Dim nRecCounter As Integer
		Dim tAssistantInfo As TypeAssistantInfo
		
		For nRecCounter = nEndRec To nStartRec Step - 1
			If matAssistantInfo(nRecCounter) Is Nothing = False Then
				For Each tAssistantInfo In matAssistantInfo(nRecCounter)
					If tAssistantInfo.nPatternType = CPatternBase.enuPatternType.enuPatternTypePATTERN Then
						If StrComp(tAssistantInfo.sPatternName, tAssistToCheck.sPatternName, CompareMethod.Text) = 0 Then
							MostRecentAssistant = tAssistantInfo.nEndTBO = tAssistToCheck.nEndTBO
							Exit Function
						End If
					End If
				Next tAssistantInfo
			End If
		Next 
	End Function
	
	''' <summary>
	''' True when atRecent holds a PATTERN entry with the same key, compared case-insensitively, and
	''' identical start and end dates; False for Nothing or when nothing matches.
	''' </summary>
	Private Function MostRecentAssistant(ByVal sPatternKey As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal atRecent() As TypeAssistantInfo) As Boolean
		Dim tAssist As TypeAssistantInfo
		
		If atRecent Is Nothing Then Exit Function
		
		For Each tAssist In atRecent
			If tAssist.nPatternType = CPatternBase.enuPatternType.enuPatternTypePATTERN Then
				If (StrComp(tAssist.sPatternKey, sPatternKey, CompareMethod.Text) = 0) And (tAssist.dStartDate = dStartDate) And (tAssist.dEndDate = dEndDate) Then
					Return True
				End If
			End If
		Next tAssist
		
	End Function
	
	''' <summary>
	''' Euclidean distance; for example, (0,0) and (3,4) give 5.
	''' </summary>
	Private Function DistPoints(ByRef oP1 As PointF, ByRef oP2 As PointF) As Double
           Return Math.Sqrt(Math.Abs((oP2.X - oP1.X) ^ 2 + (oP2.Y - oP1.Y) ^ 2))
       End Function
	
	''' <summary>
	''' Rebuilds the bullet's box in user units from its TBO and price, converts the corners to
	''' device pixels and tests the mouse with a 10-pixel margin on every side. A price beyond ±1e20
	''' returns False at once.
	''' </summary>
	Private Function CloseToAssistant(ByVal fMouseX As Single, ByVal fMouseY As Single, ByVal fX1 As Single, ByVal fY1 As Single, ByVal nDirection As enuPatternDirection) As Boolean
		Dim nLeft As Single
		Dim nRight As Single
		Dim nTop As Single
		Dim nBottom As Single
		Dim sngX1 As Single
		Dim sngX2 As Single
		Dim sngY1 As Single
		Dim sngY2 As Single
		
		If fY1 < -1.0E+20 Or fY1 > 1.0E+20 Then
			Exit Function
		End If
		
		' Moves left by half a bullet width in user units, computed as a difference of two
		' conversions so it holds at any zoom.
		sngX1 = fX1 + (moPicture.XDevToUser(0, mnScale) - moPicture.XDevToUser(mnBulletSize / 2, mnScale))
		sngX2 = sngX1 + (moPicture.XDevToUser(mnBulletSize, mnScale) - moPicture.XDevToUser(0, mnScale))
		
		' Uses the same side rule as DrawAssistant: direction -1 shifts by mnYOffset, and other
		' directions shift by bullet size plus offset the opposite way.
		If nDirection = -1 Then
			sngY1 = fY1 + (moPicture.YDevToUser(mnYOffset, mnScale) - moPicture.YDevToUser(0, mnScale))
		Else
			sngY1 = fY1 + (moPicture.YDevToUser(0, mnScale) - moPicture.YDevToUser(mnBulletSize + mnYOffset, mnScale))
		End If
		sngY2 = sngY1 + (moPicture.YDevToUser(mnBulletSize, mnScale) - moPicture.YDevToUser(0, mnScale))
		
		nLeft = moPicture.XUserToDev(sngX1, mnScale)
		nRight = moPicture.XUserToDev(sngX2, mnScale)
		nTop = moPicture.YUserToDev(sngY1, mnScale)
		nBottom = moPicture.YUserToDev(sngY2, mnScale)
		
		If fMouseX > nLeft - 10 And fMouseX < nRight + 10 And fMouseY > nTop - 10 And fMouseY < nBottom + 10 Then
			CloseToAssistant = True
		End If
	End Function
	
	''' <summary>
	''' Draws bullets from nBulletRec to nEndRec. In MostRecent mode it walks backwards and collects
	''' each drawn entry, so only the latest occurrence per name and term appears. That collected
	''' list then limits which selected patterns DrawSelectedAssistant shows.
	''' </summary>
	Private Sub DrawAssistants(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nBulletRec As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
		Dim bSelectedFound As Boolean
		Dim bSelected As Boolean
		Dim nRecCounter As Integer
		Dim nAssistCounter As Integer
		Dim tAssistInfo As TypeAssistantInfo
		Dim tAssistantRecent() As TypeAssistantInfo
		Dim nRecentCounter As Integer
		Dim nSelectedDirection As enuPatternDirection

           SetupAssistants()

		If mtPlotSettings.nAssistantVisibility <> enuPatternVisibility.enuPatternVisibilityMostRecent Then
			For nRecCounter = nBulletRec To nEndRec
				If matAssistantInfo(nRecCounter) Is Nothing = False Then
					For nAssistCounter = 0 To matAssistantInfo(nRecCounter).Length - 1
						tAssistInfo = matAssistantInfo(nRecCounter)(nAssistCounter)
						If tAssistInfo.nPatternType = CPatternBase.enuPatternType.enuPatternTypePATTERN Then
							' Within one record, once the selected entry is reached, it and every
							' later entry of the same direction are drawn highlighted; the flags
							' reset at the end of each record.
							If tAssistInfo.bSelected Then
								bSelectedFound = True
								nSelectedDirection = tAssistInfo.nDirection
							End If
							
							If bSelectedFound Then
								bSelected = (tAssistInfo.nDirection = nSelectedDirection)
							End If
							
							DrawAssistant(tAssistInfo.nEndTBO, tAssistInfo.fPrice, tAssistInfo.nDirection, bSelected)
						End If
					Next nAssistCounter
				End If
				bSelectedFound = False
				bSelected = False
			Next nRecCounter
		Else
			For nRecCounter = nEndRec To nBulletRec Step - 1
				If matAssistantInfo(nRecCounter) Is Nothing = False Then
					For nAssistCounter = 0 To matAssistantInfo(nRecCounter).Length - 1
						tAssistInfo = matAssistantInfo(nRecCounter)(nAssistCounter)
						' MostRecentFormed sees only the entries collected so far, so with the
						' backward walk the later occurrence wins.
						If Not MostRecentFormed(tAssistInfo, tAssistantRecent) Then
							If tAssistInfo.nPatternType = CPatternBase.enuPatternType.enuPatternTypePATTERN Then
								If tAssistInfo.bSelected Then
									bSelectedFound = True
									nSelectedDirection = tAssistInfo.nDirection
								End If
								
								If bSelectedFound Then
									bSelected = (tAssistInfo.nDirection = nSelectedDirection)
								End If
								
								DrawAssistant(tAssistInfo.nEndTBO, tAssistInfo.fPrice, tAssistInfo.nDirection, bSelected)
								ReDim Preserve tAssistantRecent(nRecentCounter)
								tAssistantRecent(nRecentCounter) = tAssistInfo
								nRecentCounter = nRecentCounter + 1
							End If
						End If
					Next nAssistCounter
				End If
				bSelectedFound = False
				bSelected = False
			Next nRecCounter
		End If
		
		DrawSelectedAssistant(fOri_X, fOri_Y, fWidth, fHeight, nBulletRec, nStartRec, nEndRec, tAssistantRecent)
	End Sub
	
	''' <summary>
	''' When the selected bullet's record lies in the bullet range, it takes every PATTERN entry on
	''' that record with the selected direction, draws its plot and joins the descriptions into one
	''' newline-separated text.
	''' </summary>
	Private Sub DrawSelectedAssistant(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nBulletRec As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal atAssistRecent() As TypeAssistantInfo)
		Dim tAssist As TypeAssistantInfo
		Dim sPatternDescs As String
		
		sPatternDescs = Nothing
		
		If moActivePattern.Selected = True And moActivePattern.EndRec >= nBulletRec And moActivePattern.EndRec <= nEndRec Then
			If mtPlotSettings.nAssistantVisibility <> enuPatternVisibility.enuPatternVisibilityMostRecent Then
				For Each tAssist In matAssistantInfo(moActivePattern.EndRec)
					If tAssist.nPatternType = CPatternBase.enuPatternType.enuPatternTypePATTERN And tAssist.nDirection = moActivePattern.Direction Then
						' With All pattern visibility these plots were already drawn by
						' DrawFormedPatterns.
						If mtPlotSettings.nPatternVisibility <> enuPatternVisibility.enuPatternVisibilityAll Then
							DrawPattern(tAssist.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
						End If
						
						sPatternDescs = sPatternDescs & tAssist.sPatternDesc & vbNewLine
					End If
				Next tAssist
				
				' Strips the trailing line break; concatenating onto Nothing still yields a
				' string.
				sPatternDescs = sPatternDescs.TrimEnd(ControlChars.CrLf.ToCharArray())
				
				DrawAssistantText(sPatternDescs)
			Else
				For Each tAssist In matAssistantInfo(moActivePattern.EndRec)
					If tAssist.nPatternType = CPatternBase.enuPatternType.enuPatternTypePATTERN And tAssist.nDirection = moActivePattern.Direction Then
						' In MostRecent mode only entries drawn as bullets in this pass, matched
						' by key and dates, are included.
						If MostRecentAssistant(tAssist.sPatternKey, tAssist.dStartDate, tAssist.dEndDate, atAssistRecent) Then
							DrawPattern(tAssist.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
							sPatternDescs = sPatternDescs & tAssist.sPatternDesc & vbNewLine
						End If
					End If
				Next tAssist
				
				DrawAssistantText(sPatternDescs)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Draws one bullet square from the current texture. Each of the two coordinate ranges passed
	''' to Texture selects either the lower range (0 to 0.5) or the upper range (0.5 to 1). The
	''' first range depends on direction when unselected and is fixed to the lower one when
	''' selected. The second is lower when unselected and upper when selected. sngAdjustment, 0.5/32
	''' = 0.015625 for a 32-pixel bitmap, insets each range so sampling stays within its half.
	''' </summary>
	Private Sub DrawAssistant(ByVal fX As Single, ByVal fY As Single, ByVal nDirection As enuPatternDirection, ByVal bSelected As Boolean)
		Dim sngTopText As Single
		Dim sngBottomText As Single
		Dim sngTopBitmap As Single
		Dim sngBottomBitmap As Single
		Dim nX As Single
		Dim nY As Single
		Dim sngAdjustment As Single
		
		sngAdjustment = 0.5 / mnBitmapSize
		
		If bSelected = False Then
			If nDirection = -1 Then
				sngTopText = sngAdjustment
				sngBottomText = 0.5 - sngAdjustment
			Else
				sngTopText = 0.5 + sngAdjustment
				sngBottomText = 1
			End If
			sngTopBitmap = sngAdjustment
			sngBottomBitmap = 0.5 - sngAdjustment
		Else
			sngTopText = sngAdjustment
			sngBottomText = 0.5 - sngAdjustment
			sngTopBitmap = 0.5 + sngAdjustment
			sngBottomBitmap = 1
		End If
		
		nX = moPicture.XUserToDev(fX, mnScale)
		nY = moPicture.YUserToDev(fY, mnScale)
		
           moPicture.DrawScale = 0

           ' Direction -1 moves the bullet mnYOffset pixels further along device Y from the price.
           ' Other directions move it back by the bullet size plus the offset, so the two sides
           ' mirror each other.
           If nDirection = -1 Then
               nY = nY + mnYOffset
           Else
               nY = nY - (mnBulletSize + mnYOffset)
           End If
		
		' The square is centred horizontally on the bar's device X.
		moPicture.Texture(mnTextureID, -1, sngTopText, sngTopBitmap, sngBottomText, sngBottomBitmap, 0, 0, nX - mnBulletSize / 2, nY, mnBulletSize, mnBulletSize)
		
	End Sub
	
	''' <summary>
	''' Places the description beside the selected bullet. When the bullet is nearer the right edge
	''' and under 200 TBO units from it, the text is right-aligned and ends left of the bullet. When
	''' it is nearer the left edge and under 200 from it, the text is left-aligned and starts right
	''' of the bullet. Otherwise the text goes on the opposite side. For example, RightTBO 1000,
	''' LeftTBO 100 and EndTBO 950 give a hold distance of 50 and a release distance of 850, so the
	''' text goes on the left.
	''' </summary>
	Private Sub DrawAssistantText(ByVal sPatternDescs As String)
		Dim sngReleaseDist As Single
		Dim sngHoldDist As Single
		Dim sngRightX As Single
		Dim sngLeftX As Single
		Dim sngOffsetY As Single
		Dim sngX As Single
		Dim nTextFormat As enuTextFormat
		
		If moPicture Is Nothing Then Exit Sub
		
           moPicture.DrawScale = 0
		
		If moActivePattern.Direction = -1 Then
			sngOffsetY = moPicture.YUserToDev(moActivePattern.PriceLevel, mnScale) + mnYOffset
		Else
			sngOffsetY = moPicture.YUserToDev(moActivePattern.PriceLevel, mnScale) - (mnBulletSize + mnYOffset)
		End If
		
		sngHoldDist = moPicture.RightTBO - moActivePattern.EndTBO
           sngReleaseDist = moActivePattern.EndTBO - moPicture.LeftTBO
		
           ' The right anchor leaves a 2-pixel gap past the bullet; the left anchor is the
           ' bullet's left edge.
           sngRightX = moPicture.XUserToDev(moActivePattern.EndTBO, mnScale) + (mnBulletSize / 2) + 2
           sngLeftX = moPicture.XUserToDev(moActivePattern.EndTBO, mnScale) - (mnBulletSize / 2)
		
		If sngHoldDist < sngReleaseDist Then
			If sngHoldDist < 200 Then
				nTextFormat = enuTextFormat.enuTextRight
				sngX = sngLeftX
			Else
				nTextFormat = enuTextFormat.enuTextLeft
				sngX = sngRightX
			End If
		Else
			If sngReleaseDist < 200 Then
				nTextFormat = enuTextFormat.enuTextLeft
				sngX = sngRightX
			Else
				nTextFormat = enuTextFormat.enuTextRight
				sngX = sngLeftX
			End If
		End If
		
		moPicture.Text(sPatternDescs, sngX, sngOffsetY, 0, 0, mtPlotSettings.nAssistantTextColor, Nothing, nTextFormat)
		
	End Sub
	
	''' <summary>
	''' Draws the plots of PATTERN entries that end between nPatternRec and nEndRec. In MostRecent
	''' mode it walks backwards and skips any entry whose name and term have already been drawn.
	''' </summary>
	Private Sub DrawFormedPatterns(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nPatternRec As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
		Dim nRecCounter As Integer
		Dim atRecent() As TypeAssistantInfo
		Dim tPatternInfo As TypeAssistantInfo
		Dim nRecentCount As Integer
		
		If mtPlotSettings.nPatternVisibility <> enuPatternVisibility.enuPatternVisibilityMostRecent Then
			For nRecCounter = nPatternRec To nEndRec
				If matAssistantInfo(nRecCounter) Is Nothing = False Then
					For Each tPatternInfo In matAssistantInfo(nRecCounter)
						If tPatternInfo.nPatternType = CPatternBase.enuPatternType.enuPatternTypePATTERN Then
							DrawPattern(tPatternInfo.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
						End If
					Next tPatternInfo
				End If
			Next nRecCounter
		Else
			For nRecCounter = nEndRec To nPatternRec Step - 1
				If matAssistantInfo(nRecCounter) Is Nothing = False Then
					For Each tPatternInfo In matAssistantInfo(nRecCounter)
						If tPatternInfo.nPatternType = CPatternBase.enuPatternType.enuPatternTypePATTERN Then
							If MostRecentFormed(tPatternInfo, atRecent) = False Then
								DrawPattern(tPatternInfo.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
								ReDim Preserve atRecent(nRecentCount)
								atRecent(nRecentCount) = tPatternInfo
								nRecentCount = nRecentCount + 1
							End If
						End If
					Next tPatternInfo
				End If
			Next nRecCounter
		End If
	End Sub
	
	''' <summary>
	''' Optional pass for occurrences whose form record is visible but whose end lies at or past the
	''' visible end. It scans the whole array because such entries are stored under an end record
	''' that may be off screen. PATTERN entries need an end strictly after nEndRec, while CANDLE and
	''' SIGNAL entries also accept an end equal to it.
	''' </summary>
	Private Sub DrawFormingPatterns(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
		Dim nRecCounter As Integer
		Dim tPatternInfo As TypeAssistantInfo
		
		If mtPlotSettings.bDisplayForming = False Then Exit Sub
		
		For nRecCounter = 0 To matAssistantInfo.Length - 1
			If matAssistantInfo(nRecCounter) Is Nothing = False Then
				For Each tPatternInfo In matAssistantInfo(nRecCounter)
					If tPatternInfo.nFormRec >= nStartRec And tPatternInfo.nFormRec <= nEndRec Then
						Select Case tPatternInfo.nPatternType
							Case CPatternBase.enuPatternType.enuPatternTypePATTERN
								If tPatternInfo.nFormRec >= nStartRec And tPatternInfo.nFormRec <= nEndRec Then
									If tPatternInfo.nEndRec > nEndRec Then
										DrawPattern(tPatternInfo.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
									End If
								End If
							Case CPatternBase.enuPatternType.enuPatternTypeCANDLE
								If tPatternInfo.nFormRec >= nStartRec And tPatternInfo.nFormRec <= nEndRec Then
									If tPatternInfo.nEndRec >= nEndRec Then
										DrawPattern(tPatternInfo.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
									End If
								End If
							Case CPatternBase.enuPatternType.enuPatternTypeSIGNAL
								If tPatternInfo.nEndRec >= nEndRec Then
									If tPatternInfo.nFormRec <= nEndRec Then
										DrawPattern(tPatternInfo.oPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
									End If
								End If
						End Select
					End If
				Next tPatternInfo
			End If
		Next nRecCounter
	End Sub
	
	Private Sub DrawPivotPoints(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
           If moPivotPlot IsNot Nothing Then
               DrawPattern(moPivotPlot, fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
           End If
	End Sub
	
       ''' <summary>
       ''' A system plot's graphs are numbered from 1, and each draws itself over the given record
       ''' range.
       ''' </summary>
       Private Sub DrawPattern(ByVal oPlot As CallaRo.IOTSystemPlotEx, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
		Dim nGraphCounter As Integer
		
		For nGraphCounter = 1 To oPlot.NumGraphs
               oPlot.GetGraph(nGraphCounter).Draw(fOri_X, fOri_Y, fWidth, fHeight, nStartRec, nEndRec)
           Next nGraphCounter
	End Sub
	
	''' <summary>
	''' True if atRecent already holds a PATTERN entry with the same name, compared
	''' case-insensitively, and the same term; a non-PATTERN input or an empty list gives False.
	''' </summary>
	Private Function MostRecentFormed(ByVal tCompAssistInfo As TypeAssistantInfo, ByVal atRecent() As TypeAssistantInfo) As Boolean
		Dim tAssist As TypeAssistantInfo
		
		If tCompAssistInfo.nPatternType <> CPatternBase.enuPatternType.enuPatternTypePATTERN Then Exit Function
		If atRecent Is Nothing Then Exit Function
		
		For Each tAssist In atRecent
			If tAssist.nPatternType = CPatternBase.enuPatternType.enuPatternTypePATTERN Then
				If StrComp(tAssist.sPatternName, tCompAssistInfo.sPatternName, CompareMethod.Text) = 0 And tAssist.nTerm = tCompAssistInfo.nTerm Then
					Return True
				End If
			End If
		Next tAssist
		
	End Function
	
	''' <summary>
	''' Builds a zig-zag line from a pivot calculation over the whole data set. For each record, the
	''' first array gives a record used as a high point and the second a record used as a low point.
	''' A point is added whenever a newer one appears, high points at that record's High and low
	''' points at its Low. Both arrays are read at every record index.
	''' </summary>
	Public Sub InitializePivotsPlot()
		Dim nRecCounter As Integer
		Dim nCalculation As enuDPCalculationType
		Dim nParameters() As Single = {1}
		Dim oY As CCalculationsBase
           Dim nUBoundLowStops As Integer
           Dim nPivotLows() As Integer
           Dim nPivotHighs() As Integer
		Dim nHighForm As Integer
		Dim nLowForm As Integer
		Dim nRecs() As Integer
		Dim fPrices() As Single
		Dim nArrayRecCounter As Integer
		
		' A pivot term of -1 turns the pivot line off.
		If mtPlotSettings.nPivotTerm = -1 Then Exit Sub
		
		If moDP Is Nothing Then Exit Sub
           If CType(moDP, CNSDPBase).NumRec <= 0 Then Exit Sub
		
		moPivotPlot = SetupSystemPlot("PivotPoints", "None", CType(moDP, CNSDPBase).Date(0), "CPatternPlotManager", moDP)
		
		nCalculation = enuDPCalculationType.enuPivotArray
		
		' Runs the pivot-array calculation at the configured pivot term, with a single parameter
		' of 1.
		oY = moDP.GetDPCalculation(nCalculation, mtPlotSettings.nPivotTerm, nParameters)
		
		nPivotLows = oY.ArrayIntegerData(0)
		nPivotHighs = oY.ArrayIntegerData(1)
		
           ' The output arrays take the larger upper bound of the two inputs as their capacity,
           ' and nArrayRecCounter tracks how many slots are filled.
           nUBoundLowStops = CInt(IIf(UBound(nPivotLows) > UBound(nPivotHighs), UBound(nPivotLows), UBound(nPivotHighs)))
            
		ReDim nRecs(nUBoundLowStops)
		ReDim fPrices(nUBoundLowStops)
		nArrayRecCounter = 0
		nHighForm = -1
		nLowForm = -1
		For nRecCounter = 0 To CType(moDP, CNSDPBase).NumRec - 1
			' When a newer high and a newer low arrive at the same record and the last high is
			' later than the last low, the low is added before the high; otherwise the high comes
			' first.
			If nPivotLows(nRecCounter) > nHighForm And nPivotHighs(nRecCounter) > nLowForm Then
				If nHighForm > nLowForm Then
					nLowForm = nPivotHighs(nRecCounter)
					' Nothing is added until both a high and a low have been seen, so a lone first
					' pivot is not added.
					If nHighForm > - 1 And nLowForm > - 1 Then
						nRecs(nArrayRecCounter) = nLowForm
                           fPrices(nArrayRecCounter) = CType(moDP, CNSDPBase).Low(nLowForm)
						nArrayRecCounter = nArrayRecCounter + 1
					End If
					
					nHighForm = nPivotLows(nRecCounter)
					If nHighForm > - 1 And nLowForm > - 1 Then
						nRecs(nArrayRecCounter) = nHighForm
                           fPrices(nArrayRecCounter) = CType(moDP, CNSDPBase).High(nHighForm)
						nArrayRecCounter = nArrayRecCounter + 1
					End If
				Else
					nHighForm = nPivotLows(nRecCounter)
					If nHighForm > - 1 And nLowForm > - 1 Then
						nRecs(nArrayRecCounter) = nHighForm
                           fPrices(nArrayRecCounter) = CType(moDP, CNSDPBase).High(nHighForm)
						nArrayRecCounter = nArrayRecCounter + 1
					End If
					
					nLowForm = nPivotHighs(nRecCounter)
					If nHighForm > - 1 And nLowForm > - 1 Then
						nRecs(nArrayRecCounter) = nLowForm
                           fPrices(nArrayRecCounter) = CType(moDP, CNSDPBase).Low(nLowForm)
						nArrayRecCounter = nArrayRecCounter + 1
					End If
				End If
			ElseIf nPivotLows(nRecCounter) > nHighForm Then 
				nHighForm = nPivotLows(nRecCounter)
				If nHighForm > - 1 And nLowForm > - 1 Then
					nRecs(nArrayRecCounter) = nHighForm
                       fPrices(nArrayRecCounter) = CType(moDP, CNSDPBase).High(nHighForm)
					nArrayRecCounter = nArrayRecCounter + 1
				End If
               ElseIf nPivotHighs(nRecCounter) > nLowForm Then
				nLowForm = nPivotHighs(nRecCounter)
				If nHighForm > - 1 And nLowForm > - 1 Then
					nRecs(nArrayRecCounter) = nLowForm
                       fPrices(nArrayRecCounter) = CType(moDP, CNSDPBase).Low(nLowForm)
					nArrayRecCounter = nArrayRecCounter + 1
				End If
			End If
		Next nRecCounter
		
		' Draws the polyline through the first nArrayRecCounter collected points.
		moPivotPlot.PlotPricePolyLine(nRecs, fPrices, nArrayRecCounter, &HFF60E0, 0, 1)
	End Sub
#End Region
End Class
