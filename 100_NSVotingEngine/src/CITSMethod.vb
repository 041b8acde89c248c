' Holds one trading-method definition made of ordered market states, reads and writes it as XML
' either in a .its.txt file or as a definition stored in the current profile, and drives compiling
' and binding of the market states' scripts. Load tries the profile copy first and falls back to
' the file, while Save picks file or profile from the custom flag. CheckVersion can derive a
' profile-specific custom copy when the stored version changes. The parameters of all market
' states are flattened into parallel arrays by BuildParametersList, which must be rerun whenever
' states are added, removed or reloaded. The SetParameter methods write through to the owning
' state by matching prefixed names, and per-date automatic selections are kept in dictionaries
' keyed by period end date.
Option Strict On

Imports NSVotingEngine
Imports CallaRo
Imports PelviLix
Imports CALMEVIA
Imports System.Xml
Imports System.IO

Namespace Global.NSVotingEngine
''' <summary>
''' Owns its market states: DisposeVBA, ClearAutomaticData, ProfileOpened and SetChildsParameters
''' cascade to each of them, and Authorized, HasOptimizations, SaveScript and ScriptFilesOutdated
''' combine their answers.
''' </summary>
Public Class CITSMethod
	Implements IDisposable

	''' <summary>
	''' Like the other enums here, values are saved to XML as integers by Save and read back by
	''' Load, so inserting or reordering members changes what existing files load as.
	''' </summary>
	Public Enum enuAutoTopOption
		enuInvalid
		enuPercent
		enuPairs
	End Enum

	Public Enum enuITSMethodType
		enuInvalid
		enuITS
	End Enum

	Public Enum enuCMSTradesSelection
		enuInvalid
		enuMarketState
		enuSequential
		enuCombined
	End Enum

	''' <summary>
	''' Value 5 has no member: Load reads a stored 5 as 6. enuDradefen is an alias of enuHans, so
	''' both names share 6 and ScalarMethodName labels it Smooth. Any undefined number shows as
	''' "???".
	''' </summary>
	Public Enum enuScalarMethod
		enuInvalid = 0
		enuHR = 1
		enuECGainPercent = 2
		enuOVStability = 3
		enuOVConsistency = 4
		enuHans = 6
		enuDradefen = enuHans
		enuMark1 = 7
		enuMark2 = 8
	End Enum

	Public Enum enuAutoOptimizeFor
		enuInvalid
		enuSymbolStrategy
		enuMarketStateStrategy
		enuIntersectMarketStateStrategySymbol
		enuMarketStateStrategySymbol
	End Enum

	''' <summary>
	''' Full path of the definition; Save updates it even when the definition goes to the profile.
	''' </summary>
	Private msFileName As String
	Private msName As String
	''' <summary>
	''' Read from the Version attribute, defaulting to 1, and compared with the version remembered
	''' in the profile ini by CheckVersion.
	''' </summary>
	Private mnVersion As Integer
	Private mnMethodType As enuITSMethodType
	Private mbReadOnly As Boolean
	Private mbAutomaticATS As Boolean

	Private mnScalarMethod As enuScalarMethod
	Private mnAutoAnalysisPeriod As enuPeriodicity
	Private mnAutoAnalysisBars As Integer
	Private mbAutoAnalysisUseAllPriorData As Boolean
	Private mbAutoOnlyUseStrategyOnce As Boolean
	Private mbAutoDetectTopCombinations As Boolean
	Private mnAutoOptimizeFor As enuAutoOptimizeFor
	Private mbAutoUseScoreCutoff As Boolean
	Private mfAutoScoreCutoff As Single
	Private mdTopCombinationsMarketStateStrategy As Decimal
	Private mnAutoTopOptionMarketStateStrategy As enuAutoTopOption
	Private mdTopCombinationsSymbolStrategy As Decimal
	Private mnAutoTopOptionSymbolStrategy As enuAutoTopOption
	Private mdTopCombinationsMarketStateStrategySymbol As Decimal
	Private mnAutoTopOptionMarketStateStrategySymbol As enuAutoTopOption

	Private mnAutoMark2InternalFTBars As Integer
	Private mfAutoSmoothMaxDD As Single
	Private mfAutoSmoothTargetCAR As Single

	''' <summary>
	''' True when the definition came from, or was last saved to, the profile rather than a file; it
	''' selects the save target, the script project name prefix and where LastModified is kept.
	''' </summary>
	Private mbIsProfileCustom As Boolean

	Private mbEnabled As Boolean

	Private mbOptimize As Boolean

	'list of trading methods and options to execute a trade
	Private moListMarketStates As List(Of CITSMarketState)
	''' <summary>
	''' Name index over the same objects as moListMarketStates. It is built with the default
	''' comparer, so lookups by name are case-sensitive, while DeleteMarketState matches names
	''' case-insensitively.
	''' </summary>
	Private moColMarketStates As Dictionary(Of String, CITSMarketState)

	Private moMethodPutProtection As CITSPutProtection
	Private mbDisplayHedgeLevel As Boolean

	Private mbUseConcurrentMarketStates As Boolean
	Private mnCMSTradesSelectionMethod As enuCMSTradesSelection
	Private mbBlendCMSAllocation As Boolean
	Private mfBlendCMSFactor As Decimal
	Private mbAlwaysTradeCMS As Boolean
	Private mbScaleTradeSizeToFullAllocation As Boolean

	'auto run
	Private mcolAutoMarketStates As Dictionary(Of Date, HashSet(Of String))
	''' <summary>
	''' Like the market-state map above, keyed by the exact period end date. Each entry is strategy,
	''' a null character, then symbol, so pairs such as "AB"/"C" and "A"/"BC" never collide.
	''' </summary>
	Private mcolAutoStrategySymbol As Dictionary(Of Date, HashSet(Of String))

	'parameters stuff
	Private mcolParamIndexToName As Dictionary(Of Integer, String)
	''' <summary>
	''' Count of entries in use in the flattened parameter arrays; BuildParametersList sizes every
	''' array to this count, and mcolParamIndexToName maps each flat index to its prefixed name.
	''' </summary>
	Private mnNumParameters As Integer
	Private masParamName() As String
	Private manParamType() As enuParamType
	Private mabParamUsesUnit() As Boolean
	Private mafParamValue() As Single	'Actual parameter value
	''' <summary>
	''' When False, ParameterType reports enuValue for every index and WarmupPeriod throws.
	''' </summary>
	Private mbParamSet As Boolean

	' optimization Stuff
	Private mafParamMinValue() As Single
	''' <summary>
	''' Minimum, maximum, increment, fixed and optimized values per flat index, filled from the
	''' market states and kept in step by the SetParameter methods.
	''' </summary>
	Private mafParamMaxValue() As Single
	Private mafParamIncValue() As Single
	Private mafParamFixValue() As Single
	Private mafParamOptimizedValue() As Single
	Private mabParamOptimized() As Boolean
	Private mbParamOptimizationSet As Boolean

	''' <summary>
	''' The date must equal an end date recorded by SetAutomaticMarketStateStrategy; there is no
	''' range search, so any other date gives False. Names compare case-insensitively.
	''' </summary>
	Public Function IsMarketStateEnabledForDate(dEndDate As Date, sMarketState As String) As Boolean

		Dim oEnabled As HashSet(Of String) = Nothing
		If Not mcolAutoMarketStates.TryGetValue(dEndDate, oEnabled) Then Return False
		Return oEnabled.Contains(sMarketState)

	End Function

	''' <summary>
	''' Records that sMarketState is active for the period ending dEndDate and hands the strategy's
	''' start-to-end interval to that market state. A name GetMarketState does not know yields
	''' Nothing, so the interval call throws after the name was already added to the date's set.
	''' </summary>
	Public Sub SetAutomaticMarketStateStrategy(dStartDate As Date, dEndDate As Date, sMarketState As String, sStrategy As String)

		Dim oSet As HashSet(Of String) = Nothing
		If Not mcolAutoMarketStates.TryGetValue(dEndDate, oSet) Then

			' Case-insensitive under the current culture, matching the lookup in
			' IsMarketStateEnabledForDate.
			oSet = New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
			mcolAutoMarketStates.Add(dEndDate, oSet)

		End If

		If Not oSet.Contains(sMarketState) Then oSet.Add(sMarketState)

		Dim oMarketState As CITSMarketState = GetMarketState(sMarketState)
		oMarketState.SetStrategyUsageInterval(sStrategy, dStartDate, dEndDate)

	End Sub

	Public Sub SetAutomaticStrategySymbol(dStartDate As Date, dEndDate As Date, sStrategy As String, sSymbol As String)

		Dim oSet As HashSet(Of String) = Nothing
		If Not mcolAutoStrategySymbol.TryGetValue(dEndDate, oSet) Then

			oSet = New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
			mcolAutoStrategySymbol.Add(dEndDate, oSet)

		End If

		' The null-character separator must stay identical to the one
		' IsStrategySymbolEnabledForDate builds, or no pair will be found.
		If Not oSet.Contains(sStrategy & vbNullChar & sSymbol) Then oSet.Add(sStrategy & vbNullChar & sSymbol)

	End Sub

	Public Function IsStrategySymbolEnabledForDate(dEndDate As Date, sStrategy As String, sSymbol As String) As Boolean

		Dim oSet As HashSet(Of String) = Nothing
		If Not mcolAutoStrategySymbol.TryGetValue(dEndDate, oSet) Then Return False
		Return oSet.Contains(sStrategy & vbNullChar & sSymbol)

	End Function

	''' <summary>
	''' Empties both date maps and each market state's own automatic data, so a new automatic run
	''' starts with nothing enabled.
	''' </summary>
	Public Sub ClearAutomaticData()

		mcolAutoMarketStates.Clear()
		mcolAutoStrategySymbol.Clear()
		For Each oMarketState As CITSMarketState In moListMarketStates
			oMarketState.ClearAutomaticData()
		Next

	End Sub

	Public Sub ProfileOpened()

		For Each oMarketState As CITSMarketState In moListMarketStates
			oMarketState.ProfileOpened()
		Next

	End Sub

	''' <summary>
	''' Index is taken before insertion, so it equals the new list position. The flat parameter
	''' arrays are rebuilt because the new state's parameters are appended to them. A name already
	''' in the dictionary makes Add throw.
	''' </summary>
	Public Sub AddMarketState(oMarketState As CITSMarketState)

		oMarketState.Index = moListMarketStates.Count
		moListMarketStates.Add(oMarketState)
		moColMarketStates.Add(oMarketState.Name, oMarketState)
		BuildParametersList()

	End Sub

	''' <summary>
	''' Matches case-insensitively and removes only the first match, then renumbers Index so each
	''' state's Index equals its list position, and rebuilds the flat parameters, whose offsets
	''' shift. An unknown name removes nothing but still renumbers and rebuilds.
	''' </summary>
	Public Sub DeleteMarketState(sMarketStateName As String)

		For nIndex As Integer = 0 To moListMarketStates.Count - 1
			If String.Compare(moListMarketStates(nIndex).Name, sMarketStateName, True) = 0 Then
				moColMarketStates.Remove(moListMarketStates(nIndex).Name)
				moListMarketStates.RemoveAt(nIndex)
				Exit For
			End If
		Next
		For nIndex As Integer = 0 To moListMarketStates.Count - 1
			moListMarketStates(nIndex).Index = nIndex
		Next
		BuildParametersList()

	End Sub

	''' <summary>
	''' Re-keys the name dictionary; the old name must match exactly because TryGetValue uses the
	''' case-sensitive default comparer, otherwise nothing changes.
	''' </summary>
	Public Sub RenameMarketState(sOldName As String, sNewName As String)

		Dim oState As CITSMarketState = Nothing
		If Not moColMarketStates.TryGetValue(sOldName, oState) Then Exit Sub

		oState.Name = sNewName
		moColMarketStates.Remove(sOldName)
		moColMarketStates.Add(sNewName, oState)

	End Sub

	''' <summary>
	''' Returns the live list, so callers that add or remove through it skip the dictionary, the
	''' Index numbering and the parameter rebuild.
	''' </summary>
	Public ReadOnly Property MarketStates() As List(Of CITSMarketState)
		Get
			Return moListMarketStates
		End Get
	End Property

	''' <summary>
	''' Exact-case lookup that returns Nothing for an unknown name rather than throwing.
	''' </summary>
	Public Function GetMarketState(sMarketState As String) As CITSMarketState

		Dim oITSMarketState As CITSMarketState = Nothing
		If moColMarketStates.TryGetValue(sMarketState, oITSMarketState) Then Return oITSMarketState
		Return Nothing

	End Function

	Public Property Name() As String
		Get
			Name = msName
		End Get
		Set(ByVal value As String)
			msName = value
		End Set
	End Property

	Public Property FileName() As String
		Get
			FileName = msFileName
		End Get
		Set(ByVal value As String)
			msFileName = value
		End Set
	End Property

	Public Property Optimize() As Boolean
		Get
			Return mbOptimize
		End Get
		Set(ByVal value As Boolean)
			mbOptimize = value
		End Set
	End Property

	Public Property AutomaticATS As Boolean
		Get
			Return mbAutomaticATS
		End Get
		Set(value As Boolean)
			mbAutomaticATS = value
		End Set
	End Property

	Public Property ScalarMethod As enuScalarMethod
		Get
			Return mnScalarMethod
		End Get
		Set(value As enuScalarMethod)
			mnScalarMethod = value
		End Set
	End Property

	Public Property AutoOptimizeFor As enuAutoOptimizeFor
		Get
			Return mnAutoOptimizeFor
		End Get
		Set(ByVal value As enuAutoOptimizeFor)
			mnAutoOptimizeFor = value
		End Set
	End Property

	Public Property AutoAnalysisPeriod As enuPeriodicity
		Get
			Return mnAutoAnalysisPeriod
		End Get
		Set(value As enuPeriodicity)
			mnAutoAnalysisPeriod = value
		End Set
	End Property

	Public Property AutoAnalysisBars As Integer
		Get
			Return mnAutoAnalysisBars
		End Get
		Set(value As Integer)
			mnAutoAnalysisBars = value
		End Set
	End Property

	Public Property AutoAnalysisUseAllPriorData As Boolean
		Get
			Return mbAutoAnalysisUseAllPriorData
		End Get
		Set(value As Boolean)
			mbAutoAnalysisUseAllPriorData = value
		End Set
	End Property

	Public Property AutoDetectTopCombinations() As Boolean
		Get
			Return mbAutoDetectTopCombinations
		End Get
		Set(ByVal value As Boolean)
			mbAutoDetectTopCombinations = value
		End Set
	End Property

	Public Property AutoOnlyUseStrategyOnce() As Boolean
		Get
			Return mbAutoOnlyUseStrategyOnce
		End Get
		Set(ByVal value As Boolean)
			mbAutoOnlyUseStrategyOnce = value
		End Set
	End Property

	Public Property TopCombinationsMarketStateStrategy As Decimal
		Get
			Return mdTopCombinationsMarketStateStrategy
		End Get
		Set(value As Decimal)
			mdTopCombinationsMarketStateStrategy = value
		End Set
	End Property

	Public Property AutoTopOptionMarketStateStrategy As enuAutoTopOption
		Get
			Return mnAutoTopOptionMarketStateStrategy
		End Get
		Set(value As enuAutoTopOption)
			mnAutoTopOptionMarketStateStrategy = value
		End Set
	End Property

	Public Property TopCombinationsMarketStateStrategySymbol As Decimal
		Get
			Return mdTopCombinationsMarketStateStrategySymbol
		End Get
		Set(value As Decimal)
			mdTopCombinationsMarketStateStrategySymbol = value
		End Set
	End Property

	Public Property AutoTopOptionMarketStateStrategySymbol As enuAutoTopOption
		Get
			Return mnAutoTopOptionMarketStateStrategySymbol
		End Get
		Set(value As enuAutoTopOption)
			mnAutoTopOptionMarketStateStrategySymbol = value
		End Set
	End Property

	Public Property AutoTopOptionSymbolStrategy As enuAutoTopOption
		Get
			Return mnAutoTopOptionSymbolStrategy
		End Get
		Set(value As enuAutoTopOption)
			mnAutoTopOptionSymbolStrategy = value
		End Set
	End Property

	Public Property TopCombinationsSymbolStrategy As Decimal
		Get
			Return mdTopCombinationsSymbolStrategy
		End Get
		Set(value As Decimal)
			mdTopCombinationsSymbolStrategy = value
		End Set
	End Property

	Public Property AutoUseScoreCutoff() As Boolean
		Get
			Return mbAutoUseScoreCutoff
		End Get
		Set(ByVal value As Boolean)
			mbAutoUseScoreCutoff = value
		End Set
	End Property

	Public Property AutoScoreCutoff() As Single
		Get
			Return mfAutoScoreCutoff
		End Get
		Set(ByVal value As Single)
			mfAutoScoreCutoff = value
		End Set
	End Property

	Public Property AutoMark2InternalFTBars As Integer
		Get
			Return mnAutoMark2InternalFTBars
		End Get
		Set(value As Integer)
			mnAutoMark2InternalFTBars = value
		End Set
	End Property

	Public Property AutoSmoothMaxDD As Single
		Get
			Return mfAutoSmoothMaxDD
		End Get
		Set(value As Single)
			mfAutoSmoothMaxDD = value
		End Set
	End Property

	Public Property AutoSmoothTargetCAR() As Single
		Get
			Return mfAutoSmoothTargetCAR
		End Get
		Set(ByVal value As Single)
			mfAutoSmoothTargetCAR = value
		End Set
	End Property

	Public Property BlendCMSAllocation As Boolean
		Get
			Return mbBlendCMSAllocation
		End Get
		Set(value As Boolean)
			mbBlendCMSAllocation = value
		End Set
	End Property

	Public Property BlendCMSFactor As Decimal
		Get
			Return mfBlendCMSFactor
		End Get
		Set(value As Decimal)
			mfBlendCMSFactor = value
		End Set
	End Property

	Public Property AlwaysTradeCMS As Boolean
		Get
			Return mbAlwaysTradeCMS
		End Get
		Set(value As Boolean)
			mbAlwaysTradeCMS = value
		End Set
	End Property

	Public Property ScaleTradeSizeToFullAllocation As Boolean
		Get
			Return mbScaleTradeSizeToFullAllocation
		End Get
		Set(value As Boolean)
			mbScaleTradeSizeToFullAllocation = value
		End Set
	End Property

	Public Property IsReadOnly() As Boolean
		Get
			IsReadOnly = mbReadOnly
		End Get
		Set(ByVal value As Boolean)
			mbReadOnly = value
		End Set
	End Property

	Public Property IsProfileCustom() As Boolean
		Get
			IsProfileCustom = mbIsProfileCustom
		End Get
		Set(ByVal value As Boolean)
			mbIsProfileCustom = value
		End Set
	End Property

	Public ReadOnly Property MethodType() As enuITSMethodType
		Get
			Return mnMethodType
		End Get
	End Property

	Public ReadOnly Property ITS As Boolean
		Get
			Return mnMethodType = enuITSMethodType.enuITS
		End Get
	End Property

	Public Property Enabled As Boolean
		Get
			Return mbEnabled
		End Get
		Set(value As Boolean)
			mbEnabled = value
		End Set
	End Property

	Public Property MethodPutProtection As CITSPutProtection
		Get
			Return moMethodPutProtection
		End Get
		Set(value As CITSPutProtection)
			moMethodPutProtection = value
		End Set
	End Property

	Public Property DisplayHedgeLevel As Boolean
		Get
			Return mbDisplayHedgeLevel
		End Get
		Set(value As Boolean)
			mbDisplayHedgeLevel = value
		End Set
	End Property

	Public Property UseConcurrentMarketStates As Boolean
		Get
			Return mbUseConcurrentMarketStates
		End Get
		Set(value As Boolean)
			mbUseConcurrentMarketStates = value
		End Set
	End Property

	Public Property CMSTradesSelectionMethod As enuCMSTradesSelection
		Get
			Return mnCMSTradesSelectionMethod
		End Get
		Set(value As enuCMSTradesSelection)
			mnCMSTradesSelectionMethod = value
		End Set
	End Property

	''' <summary>
	''' Returns False at the first state whose allocation method's library is not authorized; with
	''' no states it returns True. An allocation method that is not a CPlottableBase makes
	''' DirectCast throw.
	''' </summary>
	Public Function Authorized() As Boolean

		For Each oMarketState As CITSMarketState In moListMarketStates
			If Not goSecurity.AuthorizedSystem(DirectCast(oMarketState.AllocationMethod, CPlottableBase).LibraryID) Then Return False
		Next

		Return True

	End Function

	Public Function HasOptionsHedging() As Boolean

		' Delegates to the method-level put protection created by CommonConstruct and recreated on
		' each Load.
		Return MethodPutProtection.Used

	End Function

	''' <summary>
	''' True as soon as any state reports optimizations; False for no states.
	''' </summary>
	Public Function HasOptimizations() As Boolean

		For Each oMarketState As CITSMarketState In moListMarketStates
			If oMarketState.HasOptimizations() Then Return True
		Next

		Return False

	End Function

	''' <summary>
	''' True when the method is more than a plain single default state: several states, a sole state
	''' not named Default in any case, a sole state with filters, or user-selected strategies with
	''' at least one enabled. At least one state must exist, since index 0 is read.
	''' </summary>
	Public Function IsATM() As Boolean

		If moListMarketStates.Count > 1 Then Return True
		If String.Compare(moListMarketStates(0).Name, "Default", True) <> 0 Then Return True
		If moListMarketStates(0).Filters.Count > 0 Then Return True
		If moListMarketStates(0).StrategiesMethod = CITSMarketState.enuITSStrategiesMethod.enuUserSelection AndAlso moListMarketStates(0).EnabledStrategies.Count > 0 Then Return True

		Return False

	End Function

    ''' <summary>
    ''' Leaves name and file empty and adds no market states; CheckVersion uses this form and then
    ''' fills it with Load.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        CommonConstruct()
        mnMethodType = enuITSMethodType.enuITS

    End Sub

	''' <summary>
	''' The file path is ITSPath + name + ".its.txt", e.g. "Trend" gives ITSPath &amp;
	''' "Trend.its.txt", the same pattern Load strips to recover the name. No market states are
	''' added.
	''' </summary>
	Public Sub New(sName As String, nMethodType As enuITSMethodType)

		CommonConstruct()
		msName = sName
		msFileName = CITSManager.Instance.ITSPath & msName & ".its.txt"
		mnMethodType = nMethodType

	End Sub

	''' <summary>
	''' Creates one state named Default using oAllocationMethod, registers it in both collections
	''' and builds the flat parameters from it; a Default state gets no name prefix.
	''' </summary>
	Public Sub New(sName As String, oAllocationMethod As CSimulationMethodBase)

        CommonConstruct()

        msName = sName
        msFileName = CITSManager.Instance.ITSPath & msName & ".its.txt"
		mnMethodType = enuITSMethodType.enuITS
        moListMarketStates.Add(New CITSMarketState("Default", Me, oAllocationMethod))
        moColMarketStates.Add(moListMarketStates(0).Name, moListMarketStates(0))
        BuildParametersList()

    End Sub

    ' Common constructor for initializing variables.
    Private Sub CommonConstruct()

        ' Most defaults here match the fallbacks Load uses for absent attributes, so a new method
        ' and a file lacking an attribute behave alike.
        moListMarketStates = New List(Of CITSMarketState)
        moColMarketStates = New Dictionary(Of String, CITSMarketState)
        moMethodPutProtection = New CITSPutProtection()
        mnScalarMethod = enuScalarMethod.enuHans
		mnAutoOptimizeFor = enuAutoOptimizeFor.enuMarketStateStrategy
		mnAutoAnalysisPeriod = enuPeriodicity.enuWeekly
		mnAutoAnalysisBars = 250
		mbAutoAnalysisUseAllPriorData = False
        mbAutoOnlyUseStrategyOnce = True
		mbAutoDetectTopCombinations = False
		mdTopCombinationsMarketStateStrategy = 25D
        mdTopCombinationsSymbolStrategy = 25D
        mdTopCombinationsMarketStateStrategySymbol = 25D
        mnAutoTopOptionMarketStateStrategy = enuAutoTopOption.enuPercent
        mnAutoTopOptionSymbolStrategy = enuAutoTopOption.enuPercent
		mnAutoTopOptionMarketStateStrategySymbol = enuAutoTopOption.enuPercent
		mbAutoUseScoreCutoff = False
		mfAutoScoreCutoff = 0.0F
		mnAutoMark2InternalFTBars = 60
		mfAutoSmoothMaxDD = 0.1F
		mfAutoSmoothTargetCAR = 0.3F
		mbBlendCMSAllocation = False
		mfBlendCMSFactor = 1D
        mcolAutoMarketStates = New Dictionary(Of Date, HashSet(Of String))
        mcolAutoStrategySymbol = New Dictionary(Of Date, HashSet(Of String))
		mbAlwaysTradeCMS = True
		mbScaleTradeSizeToFullAllocation = False
        ' A zero count gives every parameter array zero length instead of Nothing, so Length
        ' checks such as the one in ArrParameterValue have an array to read before any state is
        ' added.
        AllocParamsArray(0)

    End Sub

	''' <summary>
	''' Called when the object is destroyed.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose

		' VBA clean-up.
		DisposeVBA()

		' Prevent the garbage collector from calling Finalize.
		GC.SuppressFinalize(Me)

	End Sub

	''' <summary>
	''' Dispose.
	''' </summary>
	Public Sub DisposeVBA()

		' Dispose of market states.
		For Each oItem In moListMarketStates
			' Releases each state's script bindings; Compile calls this before deleting and
			' regenerating the scripts.
			oItem.DisposeVBA()
		Next

	End Sub

	''' <summary>
	''' Bind.
	''' </summary>
	Public Sub BindVBA()

		' Declare.
		Dim sVBAProjectName As String

		' Determine project name.
		sVBAProjectName = If(mbIsProfileCustom = True, goProfile.Name & "_" & msName, msName)

		' Bind market states.
		For Each oItem In moListMarketStates
			' Custom methods use the project name ProfileName_MethodName, e.g. profile "P1" and
			' method "Trend" give "P1_Trend"; SaveScript and CleanupVBA build the same name.
			oItem.BindVBA(sVBAProjectName)
		Next

	End Sub

	''' <summary>
	''' Load from file.
	''' </summary>
	Public Function Load(sFile As String) As Boolean

		' GetFileNameWithoutExtension drops ".txt" and Substring drops four more characters, so
		' "Trend.its.txt" gives "Trend"; a base name shorter than four characters makes Substring
		' throw. The profile is tried first under that name, and the file is read only when the
		' profile has no definition.
		msFileName = sFile
        ' set the name
        msName = IO.Path.GetFileNameWithoutExtension(sFile)
        msName = msName.Substring(0, msName.Length - 4)

        If Not LoadFromProfile() Then
			If Not LoadFromFile(sFile) Then Return False
		End If
		Return True

	End Function

	''' <summary>
	''' Load from file.
	''' </summary>
	Private Function LoadFromFile(sFile As String) As Boolean

		' Clears the custom flag because the definition comes from disk; the name derivation
		' matches Load(String).
		msFileName = sFile
        ' set the name
        msName = IO.Path.GetFileNameWithoutExtension(sFile)
        msName = msName.Substring(0, msName.Length - 4)

        mbIsProfileCustom = False

        ' The reader is disposed once Load(StreamReader) returns, whether it succeeded or not.
        Using loFileStream = New StreamReader(sFile)
            Return Load(loFileStream)
        End Using

    End Function

    ''' <summary>
    ''' Resets the custom flag first, so it becomes True only when a non-empty profile definition is
    ''' found. Returns False with no profile open or with no stored definition, which lets Load fall
    ''' back to the file.
    ''' </summary>
    Public Function LoadFromProfile() As Boolean

		mbIsProfileCustom = False

        If goProfile Is Nothing Then Return False

        Dim sDefinition As String = CEquity.LoadMethodDefinitionFromProfile(msName)
        'no custom definition exist in profile
        If sDefinition = String.Empty Then Return False

        'definition exists in profile - load it
        mbIsProfileCustom = True

        ' The stored text is turned back into bytes as ASCII, the same encoding Save uses when
        ' turning written bytes into stored text.
        Using loStream = New MemoryStream(Text.Encoding.ASCII.GetBytes(sDefinition))
            Using loFileStream = New StreamReader(loStream)
                Return Load(loFileStream)
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Parses the whole document, reads every Method attribute with a default for absent ones, then
    ''' replaces the market states with new ones built from each MarketState element. Any exception
    ''' is shown in a message box, logged and turned into False; fields read before the failure keep
    ''' their new values.
    ''' </summary>
    Public Function Load(oStream As StreamReader) As Boolean

        Dim oMarketStateNodes As XmlNodeList
        Dim oMarketStateNode As XmlNode
        Dim oMarketState As CITSMarketState
        Dim sName As String
        Dim oDoc As XmlDocument

        oDoc = New XmlDocument

        Try
            oDoc.Load(oStream)

            ' An empty document still rebuilds the flat parameters so the arrays match the current
            ' states before False is returned.
            If oDoc.InnerXml.Length = 0 Then

				' this tends to happen if the method is corrupted
				BuildParametersList()
                Return False
            End If

			Dim oMethodNode As XmlNode = oDoc.SelectSingleNode("/Method")

            mnVersion = StringToIntegerUS(GetXMLValue(oMethodNode, "@Version", "1"))

			' Flags are True only for a case-insensitive "True"; any other text or a missing
			' attribute gives False unless the default passed says otherwise.
			mbAutomaticATS = (String.Compare(modXmlUtils.GetXMLValue(oMethodNode, "@AutomaticATS"), Boolean.TrueString, True) = 0)

			Dim nMethodNumber As Integer = StringToIntegerUS(GetXMLValue(oMethodNode, "@ScalarMethod", NumericToUS(enuScalarMethod.enuHans)))
			' A stored 5, which has no enum member, is read as 6, enuHans.
			If nMethodNumber = 5 Then nMethodNumber = 6		'don't upgrade Mark2
			mnScalarMethod = CType(nMethodNumber, enuScalarMethod)

			mnAutoOptimizeFor = CType(StringToIntegerUS(GetXMLValue(oMethodNode, "@AutoOptimizeFor", NumericToUS(enuAutoOptimizeFor.enuMarketStateStrategy))), enuAutoOptimizeFor)
			mnAutoAnalysisPeriod = CType(StringToIntegerUS(GetXMLValue(oMethodNode, "@AutoAnalysisPeriod", NumericToUS(enuPeriodicity.enuWeekly))), enuPeriodicity)
			mnAutoAnalysisBars = StringToIntegerUS(GetXMLValue(oMethodNode, "@AutoAnalysisBars", "250"))
			' The attribute named AutoNumTopCombinations holds the market-state-strategy value;
			' Save writes it under the same name.
			mdTopCombinationsMarketStateStrategy = StringToDecimalUS(GetXMLValue(oMethodNode, "@AutoNumTopCombinations", "25"))
			mdTopCombinationsSymbolStrategy = StringToDecimalUS(GetXMLValue(oMethodNode, "@TopCombinationsSymbolStrategy", "25"))
			mdTopCombinationsMarketStateStrategySymbol = StringToDecimalUS(GetXMLValue(oMethodNode, "@TopCombinationsMarketStateStrategySymbol", "25"))
			mbAutoAnalysisUseAllPriorData = (String.Compare(GetXMLValue(oMethodNode, "@AutoAnalysisUseAllPriorData", Boolean.FalseString), Boolean.TrueString, True) = 0)
			mbAutoDetectTopCombinations = (String.Compare(GetXMLValue(oMethodNode, "@AutoDetectTopCombinations", Boolean.FalseString), Boolean.TrueString, True) = 0)
            ' Unlike most flags, this one defaults to True when absent.
            mbAutoOnlyUseStrategyOnce = (String.Compare(GetXMLValue(oMethodNode, "@AutoOnlyUseStrategyOnce", Boolean.TrueString), Boolean.TrueString, True) = 0)
			mnAutoTopOptionMarketStateStrategy = CType(StringToIntegerUS(GetXMLValue(oMethodNode, "@AutoTopOptionMarketStateStrategy", NumericToUS(enuAutoTopOption.enuPercent))), enuAutoTopOption)
			mnAutoTopOptionSymbolStrategy = CType(StringToIntegerUS(GetXMLValue(oMethodNode, "@AutoTopOptionSymbolStrategy", NumericToUS(enuAutoTopOption.enuPercent))), enuAutoTopOption)
			mnAutoTopOptionMarketStateStrategySymbol = CType(StringToIntegerUS(GetXMLValue(oMethodNode, "@AutoTopOptionMarketStateStrategySymbol", NumericToUS(enuAutoTopOption.enuPercent))), enuAutoTopOption)
			mbAutoUseScoreCutoff = (String.Compare(GetXMLValue(oMethodNode, "@AutoUseScoreCutoff", Boolean.FalseString), Boolean.TrueString, True) = 0)
			mfAutoScoreCutoff = StringToNumericUS(GetXMLValue(oMethodNode, "@AutoScoreCutoff", "0"))
			mnAutoMark2InternalFTBars = StringToIntegerUS(GetXMLValue(oMethodNode, "@AutoMark2InternalFTBars", "60"))
			mfAutoSmoothMaxDD = StringToNumericUS(GetXMLValue(oMethodNode, "@AutoSmoothMaxDD", "0.1"))
			mfAutoSmoothTargetCAR = StringToNumericUS(GetXMLValue(oMethodNode, "@AutoSmoothTargetCAR", "0.3"))

            mbReadOnly = (String.Compare(GetXMLValue(oMethodNode, "@ReadOnly"), Boolean.TrueString, True) = 0)

            ' Moved from ATM Tab.
            mnMethodType = CType(StringToIntegerUS(GetXMLValue(oMethodNode, "@Type", NumericToUS(enuITSMethodType.enuITS))), enuITSMethodType)
            mbDisplayHedgeLevel = (String.Compare(GetXMLValue(oMethodNode, "@DisplayHedgeLevel"), Boolean.TrueString, True) = 0)
            mbUseConcurrentMarketStates = (String.Compare(GetXMLValue(oMethodNode, "@UseConcurrentMarketStates", Boolean.FalseString), Boolean.TrueString, True) = 0)
            mnCMSTradesSelectionMethod = CType(StringToIntegerUS(GetXMLValue(oMethodNode, "@CMSTradesSelection", NumericToUS(enuCMSTradesSelection.enuMarketState))), enuCMSTradesSelection)
            mbBlendCMSAllocation = (String.Compare(GetXMLValue(oMethodNode, "@BlendCMSAllocation", Boolean.FalseString), Boolean.TrueString, True) = 0)
			mfBlendCMSFactor = StringToDecimalUS(GetXMLValue(oMethodNode, "@BlendCMSFactor", "1"))
			' Also defaults to True when absent.
			mbAlwaysTradeCMS = (String.Compare(GetXMLValue(oMethodNode, "@AlwaysTradeCMS", Boolean.TrueString), Boolean.TrueString, True) = 0)
			mbScaleTradeSizeToFullAllocation = (String.Compare(GetXMLValue(oMethodNode, "@ScaleTradeSizeToFullAllocation", Boolean.FalseString), Boolean.TrueString, True) = 0)

            ' Without ITS authorization concurrent market states are forced off, and the loop
            ' below stops after the first MarketState element.
            If Not goSecurity.AuthorizedITS() Then
                mbUseConcurrentMarketStates = False
            End If

            ' Load put protection.
            moMethodPutProtection = New CITSPutProtection()
			' Put protection reads its settings from the Method element itself; a fresh object is
			' created first so nothing carries over from an earlier load.
			moMethodPutProtection.Load(oMethodNode, String.Empty)

			' The List of TradeStates
			oMarketStateNodes = oDoc.SelectNodes("/Method/MarketStates/MarketState")

            ' Reset.
            moListMarketStates.Clear()
            ' Both collections are emptied so reloading the same object never mixes old and new
            ' states.
            moColMarketStates.Clear()

            For Each oMarketStateNode In oMarketStateNodes

				sName = GetXMLValue(oMarketStateNode, "@Name")
				' Each state gets a back reference to this method and an Index equal to its list
				' position; a repeated Name in the file makes the dictionary Add throw and the
				' whole load return False.
				oMarketState = New CITSMarketState(sName, Me)
				oMarketState.Load(oMarketStateNode)
				oMarketState.Index = moListMarketStates.Count
				moListMarketStates.Add(oMarketState)
				moColMarketStates.Add(oMarketState.Name, oMarketState)

				If Not goSecurity.AuthorizedITS() Then Exit For
			Next

            ' Rebuilt after all states are in, so flat indices follow the order of the file.
            BuildParametersList()

            ' Profile-dependent setup of the states runs only when a profile ini is open.
            If goProfileIni IsNot Nothing Then
                ProfileOpened()
            End If

            Return True

        Catch oEx As Exception

            MessageBox.Show(oEx.Message, msName & " Load Failure", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogError(oEx, Err.Number, Err.Description, False)
            Return False

        End Try

    End Function

	''' <summary>
	''' Opens the profile database and lets CEquity fill this method's simulation parameters,
	''' learning through the ByRef flag whether an allocation method was found. Each state then
	''' tries to load strategies; Or rather than OrElse makes every state's call run. Returns True
	''' if either source supplied anything.
	''' </summary>
	Public Function LoadProfileParameters() As Boolean

		Dim bAllocationMethodLoaded As Boolean
        Using loConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & goProfileIni.DatabasePath)
            loConn.Open()
            CEquity.LoadMethodSimulationParameters(loConn, Me, bAllocationMethodLoaded)
        End Using

		Dim bStrategiesLoaded As Boolean = False
		For Each oState As CITSMarketState In moListMarketStates
			bStrategiesLoaded = bStrategiesLoaded Or oState.LoadStrategiesFromProfile
		Next

		Return If(bAllocationMethodLoaded, True, bStrategiesLoaded)

	End Function

	''' <summary>
	''' Save (based on mbIsProfileCustom flag).
	''' </summary>
	Public Sub Save(bForce As Boolean, bKeepStrategiesSettings As Boolean)

		' File-based methods save back to their file and custom ones back to the profile.
		Save(msFileName, bForce, Not mbIsProfileCustom, bKeepStrategiesSettings)

	End Sub

	''' <summary>
	''' Save.
	''' </summary>
	Public Sub Save(sFile As String, bForce As Boolean, bSaveToFile As Boolean, bKeepStrategiesSettings As Boolean)

        ' An empty path falls back to ITSPath + name + ".its.txt", e.g. after CheckVersion renames
        ' a copy to "Custom Trend".
        If sFile = String.Empty Then
            sFile = CITSManager.Instance.ITSPath & msName & ".its.txt"
        End If

        If bSaveToFile Then

            Dim sTmp As String

            ' Writes to a sibling with "tmp" appended, e.g. "Trend.its.txttmp", then replaces the
            ' target; if writing throws, the exception leaves before the old file is deleted, so
            ' the previous definition survives.
            sTmp = sFile & "tmp"
            If File.Exists(sTmp) Then
                System.IO.File.Delete(sTmp)
            End If

            Using loFileStream = New StreamWriter(sTmp)
                Save(loFileStream, bForce, bKeepStrategiesSettings)
            End Using

            If File.Exists(sFile) Then
                File.Delete(sFile)
            End If

            FileSystem.Rename(sTmp, sFile)

            ' Saving to disk makes the method file-based again.
            mbIsProfileCustom = False

        Else

			' The XML goes into memory and its bytes are converted to text as ASCII before storing
			' in the profile; ToArray sees the content because Save(TextWriter) flushes the XML
			' writer through to this stream.
			Using loStream = New MemoryStream()
				Using loFileStream = New StreamWriter(loStream)
					Save(loFileStream, bForce, bKeepStrategiesSettings)
					CEquity.SaveMethodDefinitionToProfile(msName, Text.Encoding.ASCII.GetString(loStream.ToArray()))
				End Using
			End Using

			' Profile saves mark the method custom and record the save time through
			' SetLastModified, which ScriptFilesOutdated later reads.
			mbIsProfileCustom = True
            SetLastModified(Now)

        End If

        ' Kept in both branches, so a profile save also updates FileName.
        msFileName = sFile

    End Sub

    ''' <summary>
    ''' Save.
    ''' </summary>
    Public Sub Save(oFile As TextWriter, bForce As Boolean, bKeepStrategiesSettings As Boolean)

        ' Emits a Method element whose attributes mirror those Load(StreamReader) reads, then the
        ' put protection, then one MarketState element per state in list order. Enums go out as
        ' integers and numbers through NumericToUS so Load's US parsers read them back.
        Dim oXML As XmlTextWriter

        oXML = New XmlTextWriter(oFile)

        Try
            With oXML
                .WriteStartDocument()
                'Add a new line
                XMLNewLine(oXML, 0)
                .WriteStartElement("Method")
				.WriteAttributeString("AutomaticATS", mbAutomaticATS.ToString)
				.WriteAttributeString("ScalarMethod", CInt(mnScalarMethod).ToString())
				.WriteAttributeString("AutoOptimizeFor", CInt(mnAutoOptimizeFor).ToString)
				.WriteAttributeString("AutoAnalysisPeriod", NumericToUS(CInt(mnAutoAnalysisPeriod)))
				.WriteAttributeString("AutoAnalysisBars", NumericToUS(mnAutoAnalysisBars))
				.WriteAttributeString("AutoNumTopCombinations", NumericToUS(mdTopCombinationsMarketStateStrategy))
				.WriteAttributeString("TopCombinationsSymbolStrategy", NumericToUS(mdTopCombinationsSymbolStrategy))
				.WriteAttributeString("TopCombinationsMarketStateStrategySymbol", NumericToUS(mdTopCombinationsMarketStateStrategySymbol))
				.WriteAttributeString("AutoAnalysisUseAllPriorData", mbAutoAnalysisUseAllPriorData.ToString)
				.WriteAttributeString("AutoDetectTopCombinations", mbAutoDetectTopCombinations.ToString)
				.WriteAttributeString("AutoOnlyUseStrategyOnce", mbAutoOnlyUseStrategyOnce.ToString)
				.WriteAttributeString("AutoTopOptionMarketStateStrategy", CInt(mnAutoTopOptionMarketStateStrategy).ToString)
				.WriteAttributeString("AutoTopOptionSymbolStrategy", CInt(mnAutoTopOptionSymbolStrategy).ToString)
				.WriteAttributeString("AutoTopOptionMarketStateStrategySymbol", CInt(mnAutoTopOptionMarketStateStrategySymbol).ToString)
				.WriteAttributeString("AutoUseScoreCutoff", mbAutoUseScoreCutoff.ToString)
				.WriteAttributeString("AutoScoreCutoff", NumericToUS(mfAutoScoreCutoff))
				.WriteAttributeString("AutoMark2InternalFTBars", NumericToUS(mnAutoMark2InternalFTBars))
				.WriteAttributeString("AutoSmoothMaxDD", NumericToUS(mfAutoSmoothMaxDD))
				.WriteAttributeString("AutoSmoothTargetCAR", NumericToUS(mfAutoSmoothTargetCAR))
				.WriteAttributeString("ReadOnly", mbReadOnly.ToString)
                .WriteAttributeString("Type", NumericToUS(CInt(mnMethodType)))
                .WriteAttributeString("DisplayHedgeLevel", mbDisplayHedgeLevel.ToString())
                .WriteAttributeString("UseConcurrentMarketStates", mbUseConcurrentMarketStates.ToString())
                .WriteAttributeString("CMSTradesSelection", NumericToUS(CInt(mnCMSTradesSelectionMethod)))
                .WriteAttributeString("BlendCMSAllocation", mbBlendCMSAllocation.ToString)
				.WriteAttributeString("BlendCMSFactor", NumericToUS(mfBlendCMSFactor))
				.WriteAttributeString("AlwaysTradeCMS", mbAlwaysTradeCMS.ToString)
				.WriteAttributeString("ScaleTradeSizeToFullAllocation", mbScaleTradeSizeToFullAllocation.ToString)

                ' Save put protection.
                moMethodPutProtection.Save(oXML, 1)

                ' Add a new line
                XMLNewLine(oXML, 1)
                ' Put protection is written before MarketStates so it lands inside Method, where
                ' Load reads it from oMethodNode.
                .WriteStartElement("MarketStates")
                For Each oMarketState As CITSMarketState In moListMarketStates
                    ' Add a new line
                    XMLNewLine(oXML, 2)
                    .WriteStartElement("MarketState")
                    ' Each state writes its own attributes and children inside the MarketState
                    ' element opened and closed here.
                    oMarketState.Save(oXML, bKeepStrategiesSettings)
                    ' Add a new line
                    XMLNewLine(oXML, 2)
                    .WriteEndElement()
                Next
                'Add a new line
                XMLNewLine(oXML, 1)
                .WriteEndElement()
                'Add a new line
                XMLNewLine(oXML, 0)
                .WriteEndElement()
                .WriteEndDocument()
            End With

            ' Pushes the buffered XML through to oFile; the caller owns and disposes the
            ' underlying writer.
            oXML.Flush()

        Catch oEx As Exception

            ' Write errors are logged and then rethrown, so callers can tell a failed write from
            ' a successful one.
            LogError(oEx, Err.Number, Err.Description, True)
            Throw

        Finally

        End Try

    End Sub

	''' <summary>
	''' Check version.
	''' </summary>
	Public Function CheckVersion() As CITSMethod

		' Returns Nothing unless the method is enabled and file-based and its Version differs from
		' the one stored under ATM in the profile ini. The new version is stored before anything
		' else, so a later call returns Nothing even when no custom copy is made now.
		If Not Enabled OrElse IsProfileCustom Then Return Nothing

		Dim nVersion As Integer = goProfileIni.LoadData("ATM", msName & "_Version", 0)
        If mnVersion = nVersion Then Return Nothing
        goProfileIni.SaveData("ATM", msName & "_Version", mnVersion)

        ' creating new ata with new parameters
        Dim oATSAllocation As New CITSMethod()
		' A fresh method is loaded from the same file and given the profile's saved parameters;
		' when the profile holds none, Nothing is returned and no copy is kept.
		oATSAllocation.Load(msFileName)
		Dim bCustomParams As Boolean = oATSAllocation.LoadProfileParameters()
		If Not bCustomParams Then Return Nothing

		' The copy becomes a writable "Custom <name>", pushes parameters to its states, and saves
		' to the profile with an empty path, so its FileName becomes ITSPath + "Custom
		' <name>.its.txt"; it is then compiled and enabled.
		oATSAllocation.Name = "Custom " & Name
		oATSAllocation.IsReadOnly = False

		'save parameters to profile
		oATSAllocation.SetChildsParameters()

		' save a profile specific copy and compile it
		oATSAllocation.Save(String.Empty, True, False, False)
		oATSAllocation.Compile(True, Nothing)
		oATSAllocation.Enabled = True

		Return oATSAllocation

	End Function

	''' <summary>
	''' Compile.
	''' </summary>
	Public Function Compile(bFull As Boolean, ByRef sCompileErrors As String) As Boolean

		' Clean-up.
		DisposeVBA()

		' Delete all project scripts.
		CIDE.DeleteProjectScripts(enuVBACompileProject.enuITS, msName, Nothing)

		' Save script to disk.
        If Not SaveScript() Then Return True

		' Compile.
		If Not CIDE.GetInstance.Compile(enuVBACompileProject.enuITS, msName, False, False, False, True, Nothing, sCompileErrors) Then
			' A failed compile deletes the freshly written scripts again and returns False with
			' the errors in sCompileErrors. When SaveScript writes nothing, Compile has already
			' returned True without compiling or binding.
			CIDE.DeleteProjectScripts(enuVBACompileProject.enuITS, msName, Nothing)
			Return False
		End If

		' Update delegates.
		goIDE.UpdateDelegates(enuVBACompileProject.enuITS)

		' Bind.
		BindVBA()

		' Reached only after a successful compile, a delegate update and binding of every state.
		Return True

	End Function

	Public Sub SetLastModified(dLastModified As DateTime)

		If mbIsProfileCustom Then
			' Custom methods keep the timestamp in the profile ini and file-based ones in the
			' global ini, both under section ATM_<name>.
			goProfileIni.SaveData("ATM_" & msName, "LastModified", dLastModified)
		Else
			goGlobals.goIni.SaveData("ATM_" & msName, "LastModified", dLastModified)
		End If

	End Sub

	''' <summary>
	''' Cleanup.
	''' </summary>
	Public Sub CleanupVBA()

		' Delete project.
		CIDE.DeleteProject(enuVBACompileProject.enuITS, If(mbIsProfileCustom = True, goProfile.Name & "_" & msName, msName))

	End Sub

	''' <summary>
	''' Save script.
	''' </summary>
	Public Function SaveScript() As Boolean

		' Same project-name rule as BindVBA. The result starts False and is ORed with each state's
		' result; Or runs every state, so all scripts are written and the result is True when any
		' state wrote one.
		Dim sVBAProjectName As String = If(mbIsProfileCustom = True, goProfile.Name & "_" & msName, msName)

		' Heads-up market states.
		SaveScript = False
		For Each oItem In moListMarketStates
			SaveScript = SaveScript Or oItem.SaveScript(sVBAProjectName)
		Next

	End Function

	Public Function ScriptFilesOutdated(sVBAProjectName As String) As Boolean

		Dim dLastModified As DateTime
		If mbIsProfileCustom Then
            ' For custom methods the reference time is LastModified from the profile ini, with a
            ' fixed early fallback when none was stored.
            dLastModified = goProfileIni.LoadData("ATM_" & msName, "LastModified", #1/1/1900#)
        Else
			' For file methods the later of the write and creation times is used, so a copied file
			' whose creation time is newer still counts as changed.
			dLastModified = If(IO.File.GetLastWriteTime(msFileName) > IO.File.GetCreationTime(msFileName), IO.File.GetLastWriteTime(msFileName), IO.File.GetCreationTime(msFileName))
		End If

		For Each oMarketState As CITSMarketState In moListMarketStates
			' Outdated as soon as any state's scripts are older than the reference time.
			If oMarketState.ScriptFilesOutdated(sVBAProjectName, dLastModified) Then Return True
		Next

		Return False

	End Function

	''' <summary>
	''' Sums each state's estimate and reports through bBisectionUsed whether any state optimizes by
	''' bisection. A state with an invalid range contributes Integer.MinValue, and a single such
	''' state makes the total negative.
	''' </summary>
	Public Function CalculateOptimizationIterations(ByRef bBisectionUsed As Boolean) As Integer

		Dim nNumIterations As Integer = 0
		bBisectionUsed = False

		For Each oMarketState As CITSMarketState In moListMarketStates
			nNumIterations += NumIterations(oMarketState)
            If oMarketState.OptimizationMethod = CITSMarketState.enuITSOptimizationMethod.enuBisection Then
                bBisectionUsed = True
            End If
        Next

		Return nNumIterations

	End Function

	Public Function GetStrategiesUsed() As List(Of String)

		' Names compare case-insensitively, so a strategy reached through several states appears
		' once.
		Dim oStratSet As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
        Dim sProfileStrategy As String, asAllStrategies() As String

        For Each oMarketState In moListMarketStates
			' A state using all profile strategies, directly or through PortSim settings set to
			' All Strategies, adds every enabled profile strategy and ends the loop, skipping
			' later states; a named PortSim strategy or a user selection adds only those names.
			' Any other method throws.
			If oMarketState.StrategiesMethod.Equals(CITSMarketState.enuITSStrategiesMethod.enuPortSimSettings) Then
				sProfileStrategy = goProfileIni.LoadData("EquityParameters", "sStrategy", "All Strategies")
				If String.Compare(sProfileStrategy, "All Strategies", True) = 0 Then
					asAllStrategies = goProfile.GetEnabledStrategies
					For Each sStrat In asAllStrategies
						If Not oStratSet.Contains(sStrat) Then oStratSet.Add(sStrat)
					Next
					Exit For
				Else
					If Not oStratSet.Contains(sProfileStrategy) Then oStratSet.Add(sProfileStrategy)
				End If
            ElseIf oMarketState.StrategiesMethod.Equals(CITSMarketState.enuITSStrategiesMethod.enuAllStrategies) Then
				asAllStrategies = goProfile.GetEnabledStrategies
                For Each sStrat In asAllStrategies
                    If Not oStratSet.Contains(sStrat) Then oStratSet.Add(sStrat)
                Next
                Exit For
            ElseIf oMarketState.StrategiesMethod.Equals(CITSMarketState.enuITSStrategiesMethod.enuUserSelection) Then
                For Each sStrat In oMarketState.EnabledStrategies
                    If Not oStratSet.Contains(sStrat) Then oStratSet.Add(sStrat)
                Next
            Else
                Throw New Exception("Invalid strategies setting for " & oMarketState.Name & " market state.")
            End If
        Next

		Return oStratSet.ToList

	End Function

    ''' <summary>
    ''' Steps per optimized parameter are (max - min) / increment, e.g. 10 to 50 by 10 gives 4.
    ''' Exhaustive multiplies counts starting from 1, so 4 and 3 give 12; incremental adds them to
    ''' 1, giving 8; any other method adds the larger bisection count on either side of the fixed
    ''' value.
    ''' </summary>
    Private Function NumIterations(ByVal oMarketState As CITSMarketState) As Integer

        Dim nIndex As Integer
        Dim fNumItr As Single = 1.0F
        Dim fNumThisParam, fValueFrom, fValueTo, fIncrement, fCurrent, fBisectionFrom, fBisectionTo As Single

        For nIndex = 0 To oMarketState.NumParameters - 1
            If oMarketState.ParameterOptimize(nIndex) Then
                fValueFrom = oMarketState.ParameterMinValue(nIndex)
                fValueTo = oMarketState.ParameterMaxValue(nIndex)
                fIncrement = oMarketState.ParameterIncValue(nIndex)

                ' A zero increment, a minimum above the maximum or a negative step count returns
                ' Integer.MinValue as the invalid marker.
                If fIncrement = 0 OrElse fValueFrom > fValueTo Then
                    Return Integer.MinValue
                End If

                fNumThisParam = (fValueTo - fValueFrom) / fIncrement
                If fNumThisParam < 0 Then
                    Return Integer.MinValue
                End If

                Select Case oMarketState.OptimizationMethod
                    Case CITSMarketState.enuITSOptimizationMethod.enuExhaustive
                        fNumItr = fNumItr * fNumThisParam
                    Case CITSMarketState.enuITSOptimizationMethod.enuIncremental
                        fNumItr = fNumItr + fNumThisParam
                    Case Else
                        fCurrent = oMarketState.ParameterFixedValue(nIndex)
                        fBisectionFrom = 1.0F
                        fBisectionTo = 1.0F

                        ' Each side starts at 1, and only the larger side's count is added.
                        DetermineBisectionNumIterations(fValueFrom, fCurrent, fIncrement, fBisectionFrom)
                        DetermineBisectionNumIterations(fCurrent, fValueTo, fIncrement, fBisectionTo)

                        fNumItr = fNumItr + Math.Max(fBisectionFrom, fBisectionTo)
                End Select
            End If
        Next

        ' Single can exceed the Integer range for large exhaustive grids, so the value is clamped
        ' before CInt, which would otherwise overflow.
        If fNumItr > Integer.MaxValue Then
            Return Integer.MaxValue
        Else
            Return CInt(fNumItr)
        End If

    End Function

    ''' <summary>
    ''' Adds one per halving of the remaining span, moving only the lower bound to the midpoint,
    ''' until the span is below the increment. E.g. 0 to 100 by 10 starting from 1: spans 100, 50,
    ''' 25 and 12.5 each add one, 6.25 stops, giving 5.
    ''' </summary>
    Private Sub DetermineBisectionNumIterations(fMin As Single, fMax As Single, fInc As Single, ByRef fNumIter As Single)
        If Math.Abs(fMax - fMin) < fInc OrElse fMin >= fMax Then
            Exit Sub
        End If
        fNumIter = fNumIter + 1.0F
        DetermineBisectionNumIterations(fMin + (fMax - fMin) / 2.0F, fMax, fInc, fNumIter)
    End Sub

	''' <summary>
	''' Gathers symbols marked Exclusive from the user-selected symbol lists of every state except
	''' sExcludeMarketState, matched by name case-insensitively. The result set compares symbols
	''' case-sensitively.
	''' </summary>
	Public Function GetExclusiveSymbols(sExcludeMarketState As String) As HashSet(Of String)

		Dim cEquities As New HashSet(Of String)

		For Each oMarketState In moListMarketStates
			If oMarketState.SymbolsMethod <> CITSMarketState.enuITSSymbolsMethod.enuUserSelection Then Continue For
			If String.Compare(oMarketState.Name, sExcludeMarketState, True) = 0 Then Continue For
			For Each sSymbol In oMarketState.UserSymbols.Values
				If sSymbol.Exclusive AndAlso Not cEquities.Contains(sSymbol.Symbol) Then cEquities.Add(sSymbol.Symbol)
			Next
		Next

		Return cEquities

	End Function

	''' <summary>
	''' Display labels pass through TL; the CAR label belongs to enuECGainPercent and the Smooth
	''' label to enuHans, which enuDradefen shares.
	''' </summary>
	Public Shared Function ScalarMethodName(nScalarMethod As enuScalarMethod) As String

		Select Case nScalarMethod
			Case enuScalarMethod.enuInvalid
				Return TL("Invalid")
			Case enuScalarMethod.enuHR
				Return TL("HR")
            Case enuScalarMethod.enuECGainPercent
                Return TL("CAR")
			Case enuScalarMethod.enuOVStability
				Return TL("Stability")
			Case enuScalarMethod.enuOVConsistency
				Return TL("Consistency")
			Case enuScalarMethod.enuMark1
				Return TL("Mark I")
			Case enuScalarMethod.enuMark2
				Return TL("Mark II")
			Case enuScalarMethod.enuHans
				Return TL("Smooth")
			Case Else
				Return "???"
		End Select

	End Function

	''' <summary>
	''' Reverses ScalarMethodName by lowercasing both sides and checking each member in turn; an
	''' unknown name, including "???", gives enuInvalid. A Nothing name throws on ToLower.
	''' </summary>
	Public Shared Function ScalarMethodEnum(sName As String) As enuScalarMethod

		Dim sIName As String = sName.ToLower
		If sIName = ScalarMethodName(enuScalarMethod.enuInvalid).ToLower Then
			Return enuScalarMethod.enuInvalid
		ElseIf sIName = ScalarMethodName(enuScalarMethod.enuHR).ToLower Then
			Return enuScalarMethod.enuHR
		ElseIf sIName = ScalarMethodName(enuScalarMethod.enuECGainPercent).ToLower Then
			Return enuScalarMethod.enuECGainPercent
		ElseIf sIName = ScalarMethodName(enuScalarMethod.enuOVStability).ToLower Then
			Return enuScalarMethod.enuOVStability
		ElseIf sIName = ScalarMethodName(enuScalarMethod.enuOVConsistency).ToLower Then
			Return enuScalarMethod.enuOVConsistency
		ElseIf sIName = ScalarMethodName(enuScalarMethod.enuMark1).ToLower Then
			Return enuScalarMethod.enuMark1
		ElseIf sIName = ScalarMethodName(enuScalarMethod.enuMark2).ToLower Then
			Return enuScalarMethod.enuMark2
		ElseIf sIName = ScalarMethodName(enuScalarMethod.enuHans).ToLower Then
			Return enuScalarMethod.enuHans
		End If

		Return enuScalarMethod.enuInvalid

	End Function

	' PARAMETERS
    Public Sub BuildParametersList()
		'This function combines the parameters of ALL market states
		Dim sMarketStatePrefix As String

		' Replaces the index map and resets the count, then for each state grows the arrays by its
		' parameter count and copies its values at offset mnNumParameters. States Default with Len
		' and Mult and Bear with Len give Len, Mult and Bear-Len at indices 0 to 2. Every type
		' becomes enuValue and uses-unit False.
		mcolParamIndexToName = New Dictionary(Of Integer, String)

		mnNumParameters = 0
		' Shrinks every array to zero length; ReDim Preserve then grows them state by state.
		AllocParamsArray(mnNumParameters)
		For Each oMarketState As CITSMarketState In moListMarketStates
			AllocParamsArray(mnNumParameters + oMarketState.NumParameters)

			' An unnamed or Default state adds no prefix; any other name is followed by "-".
			If oMarketState.Name = String.Empty OrElse String.Compare(oMarketState.Name, "Default", True) = 0 Then
				sMarketStatePrefix = String.Empty
			Else
				sMarketStatePrefix = oMarketState.Name & "-"
			End If

			For nIndex As Integer = 0 To oMarketState.NumParameters - 1
				masParamName(mnNumParameters + nIndex) = sMarketStatePrefix & oMarketState.ParameterName(nIndex)
				manParamType(mnNumParameters + nIndex) = enuParamType.enuValue
				mabParamUsesUnit(mnNumParameters + nIndex) = False
				mafParamValue(mnNumParameters + nIndex) = oMarketState.ParameterValue(nIndex)
				mafParamMinValue(mnNumParameters + nIndex) = oMarketState.ParameterMinValue(nIndex)
				mafParamMaxValue(mnNumParameters + nIndex) = oMarketState.ParameterMaxValue(nIndex)
                mafParamIncValue(mnNumParameters + nIndex) = oMarketState.ParameterIncValue(nIndex)
                mafParamFixValue(mnNumParameters + nIndex) = oMarketState.ParameterFixedValue(nIndex)
                mabParamOptimized(mnNumParameters + nIndex) = oMarketState.ParameterOptimize(nIndex)
                mafParamOptimizedValue(mnNumParameters + nIndex) = oMarketState.ParameterOptimizedValue(nIndex)
				mcolParamIndexToName.Add(mnNumParameters + nIndex, masParamName(mnNumParameters + nIndex))
            Next
            mnNumParameters += oMarketState.NumParameters
        Next

	End Sub

	''' <summary>
	''' Walks the states in the order and at the offsets BuildParametersList used, copying optimized
	''' values into the flat array; each state's parameter count must be unchanged since that build.
	''' </summary>
	Friend Sub SetOptimizedParametersFromMarketStates()

		Dim nAllocMethodMaxIndex As Integer = 0
		For Each oState As CITSMarketState In moListMarketStates
			For nIndex As Integer = 0 To oState.NumParameters - 1
				mafParamOptimizedValue(nAllocMethodMaxIndex + nIndex) = oState.ParameterOptimizedValue(nIndex)
			Next
			nAllocMethodMaxIndex += oState.NumParameters
		Next

	End Sub

	''' <summary>
	''' Same walk as SetOptimizedParametersFromMarketStates, copying current values instead.
	''' </summary>
	Friend Sub SetCurrentParametersFromMarketStates()

		Dim nAllocMethodMaxIndex As Integer = 0
		For Each oState As CITSMarketState In moListMarketStates
			For nIndex As Integer = 0 To oState.NumParameters - 1
				mafParamValue(nAllocMethodMaxIndex + nIndex) = oState.ParameterValue(nIndex)
			Next
			nAllocMethodMaxIndex += oState.NumParameters
		Next

	End Sub

    ''' <summary>
    ''' ReDim Preserve to nNumParams - 1 keeps existing entries and sizes every parallel array to
    ''' nNumParams; zero gives empty arrays.
    ''' </summary>
    Private Sub AllocParamsArray(nNumParams As Integer)

        ReDim Preserve masParamName(nNumParams - 1)
        ReDim Preserve manParamType(nNumParams - 1)
        ReDim Preserve mabParamUsesUnit(nNumParams - 1)
        ReDim Preserve mafParamValue(nNumParams - 1)
        ReDim Preserve mafParamMinValue(nNumParams - 1)
        ReDim Preserve mafParamMaxValue(nNumParams - 1)
        ReDim Preserve mafParamIncValue(nNumParams - 1)
        ReDim Preserve mafParamFixValue(nNumParams - 1)
        ReDim Preserve mafParamOptimizedValue(nNumParams - 1)
        ReDim Preserve mabParamOptimized(nNumParams - 1)

    End Sub

    ''' <summary>
    ''' Pushes parameters down into each state's children; CheckVersion calls it before saving the
    ''' custom copy.
    ''' </summary>
    Public Sub SetChildsParameters()

        For Each oMarketState In moListMarketStates
            oMarketState.SetChildsParameters()
        Next

    End Sub

    ''' <summary>
    ''' Finds the flat entry by building the same prefixed name BuildParametersList uses, compared
    ''' case-insensitively, and updates only the first match through the setters below, which also
    ''' update the owning state. fDefault is stored as the fixed value. An unknown name changes
    ''' nothing.
    ''' </summary>
    Public Sub SetMarketStateParameterValues(ByVal sMarketState As String, ByVal sParameter As String, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single, ByVal fDefault As Single)

        If sMarketState <> String.Empty AndAlso String.Compare(sMarketState, "Default", True) <> 0 Then
            sParameter = sMarketState & "-" & sParameter
        End If

        For n As Integer = 0 To NumParameters - 1
            If String.Compare(masParamName(n), sParameter, True) = 0 Then
                SetParameterOptimized(n, bOptimize)
                SetParameterMinValue(n, fMin)
                SetParameterMaxValue(n, fMax)
                SetParameterIncrementValue(n, fIncrement)
                SetParameterFixedValue(n, fDefault)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Each setter stores into the flat array, then finds the owning state by rebuilding every
    ''' state's prefixed names and updates the first case-insensitive match only. Names can
    ''' coincide, e.g. state A with parameter B-C and state A-B with parameter C both give A-B-C,
    ''' and the earlier state wins. An index outside the flat range throws.
    ''' </summary>
    Public Sub SetParameterMinValue(ByVal nIndex As Integer, ByVal fValue As Single)

		mafParamMinValue(nIndex) = fValue

		Dim sMarketStatePrefix As String
		For Each oMarketState As CITSMarketState In moListMarketStates
			If oMarketState.Name = String.Empty OrElse String.Compare(oMarketState.Name, "Default", True) = 0 Then
				sMarketStatePrefix = String.Empty
			Else
				sMarketStatePrefix = oMarketState.Name & "-"
			End If

			For nState As Integer = 0 To oMarketState.NumParameters - 1
				If String.Compare(sMarketStatePrefix & oMarketState.ParameterName(nState), masParamName(nIndex), True) = 0 Then
					oMarketState.SetParameterMinValue(nState, fValue)
					Exit Sub
				End If
			Next
		Next

	End Sub

	''' <summary>
	''' Same lookup as SetParameterMinValue, forwarding the maximum to the owning state.
	''' </summary>
	Public Sub SetParameterMaxValue(ByVal nIndex As Integer, ByVal fValue As Single)

		mafParamMaxValue(nIndex) = fValue

		Dim sMarketStatePrefix As String
		For Each oMarketState As CITSMarketState In moListMarketStates
			If oMarketState.Name = String.Empty OrElse String.Compare(oMarketState.Name, "Default", True) = 0 Then
				sMarketStatePrefix = String.Empty
			Else
				sMarketStatePrefix = oMarketState.Name & "-"
			End If

			For nState As Integer = 0 To oMarketState.NumParameters - 1
				If String.Compare(sMarketStatePrefix & oMarketState.ParameterName(nState), masParamName(nIndex), True) = 0 Then
					oMarketState.SetParameterMaxValue(nState, fValue)
					Exit Sub
				End If
			Next
		Next

	End Sub

	''' <summary>
	''' Same lookup, forwarding the increment through the state's SetParameterIncValue.
	''' </summary>
	Public Sub SetParameterIncrementValue(ByVal nIndex As Integer, ByVal fValue As Single)

		mafParamIncValue(nIndex) = fValue

		Dim sMarketStatePrefix As String
		For Each oMarketState As CITSMarketState In moListMarketStates
			If oMarketState.Name = String.Empty OrElse String.Compare(oMarketState.Name, "Default", True) = 0 Then
				sMarketStatePrefix = String.Empty
			Else
				sMarketStatePrefix = oMarketState.Name & "-"
			End If

			For nState As Integer = 0 To oMarketState.NumParameters - 1
				If String.Compare(sMarketStatePrefix & oMarketState.ParameterName(nState), masParamName(nIndex), True) = 0 Then
					oMarketState.SetParameterIncValue(nState, fValue)
					Exit Sub
				End If
			Next
		Next

	End Sub

	''' <summary>
	''' Same lookup, forwarding the optimize flag through the state's SetParameterOptimize.
	''' </summary>
	Public Sub SetParameterOptimized(ByVal nIndex As Integer, ByVal bOptimized As Boolean)

		mabParamOptimized(nIndex) = bOptimized

		Dim sMarketStatePrefix As String
		For Each oMarketState As CITSMarketState In moListMarketStates
			If oMarketState.Name = String.Empty OrElse String.Compare(oMarketState.Name, "Default", True) = 0 Then
				sMarketStatePrefix = String.Empty
			Else
				sMarketStatePrefix = oMarketState.Name & "-"
			End If

			For nState As Integer = 0 To oMarketState.NumParameters - 1
				If String.Compare(sMarketStatePrefix & oMarketState.ParameterName(nState), masParamName(nIndex), True) = 0 Then
					oMarketState.SetParameterOptimize(nState, bOptimized)
					Exit Sub
				End If
			Next
		Next

	End Sub

	''' <summary>
	''' Same lookup, forwarding the fixed value.
	''' </summary>
	Public Sub SetParameterFixedValue(ByVal nIndex As Integer, ByVal fValue As Single)

        mafParamFixValue(nIndex) = fValue

		Dim sMarketStatePrefix As String
		For Each oMarketState As CITSMarketState In moListMarketStates
			If oMarketState.Name = String.Empty OrElse String.Compare(oMarketState.Name, "Default", True) = 0 Then
				sMarketStatePrefix = String.Empty
			Else
				sMarketStatePrefix = oMarketState.Name & "-"
			End If

			For nState As Integer = 0 To oMarketState.NumParameters - 1
				If String.Compare(sMarketStatePrefix & oMarketState.ParameterName(nState), masParamName(nIndex), True) = 0 Then
					oMarketState.SetParameterFixedValue(nState, fValue)
					Exit Sub
				End If
			Next
		Next

	End Sub

	''' <summary>
	''' Same lookup, forwarding the optimized value.
	''' </summary>
	Public Sub SetParameterOptimizedValue(ByVal nIndex As Integer, ByVal fValue As Single)

        mafParamOptimizedValue(nIndex) = fValue

		Dim sMarketStatePrefix As String
		For Each oMarketState As CITSMarketState In moListMarketStates
			If oMarketState.Name = String.Empty OrElse String.Compare(oMarketState.Name, "Default", True) = 0 Then
				sMarketStatePrefix = String.Empty
			Else
				sMarketStatePrefix = oMarketState.Name & "-"
			End If

			For nState As Integer = 0 To oMarketState.NumParameters - 1
				If String.Compare(sMarketStatePrefix & oMarketState.ParameterName(nState), masParamName(nIndex), True) = 0 Then
					oMarketState.SetParameterOptimizedValue(nState, fValue)
					Exit Sub
				End If
			Next
		Next

	End Sub

	''' <summary>
	''' As the Default property, indexing the method itself, e.g. oMethod(2), returns this minimum.
	''' </summary>
	Default Public ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
		Get
			ParameterMinValue = mafParamMinValue(nIndex)
		End Get
	End Property

	''' <summary>
	''' Like the other Array properties, returns the live array, so writes through it change flat
	''' values without reaching any state.
	''' </summary>
	Public ReadOnly Property ArrayParameterMinValue() As Single()
		Get
			Return mafParamMinValue
		End Get
	End Property

	Public ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
		Get
			ParameterMaxValue = mafParamMaxValue(nIndex)
		End Get
	End Property

	Public ReadOnly Property ArrayParameterMaxValue() As Single()
		Get
			Return mafParamMaxValue
		End Get
	End Property

	Public ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
		Get
			ParameterIncrementValue = mafParamIncValue(nIndex)
		End Get
	End Property

	Public ReadOnly Property ArrayParameterIncrementValue() As Single()
		Get
			Return mafParamIncValue
		End Get
	End Property

    Public ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
        Get
            ParameterOptimized = mabParamOptimized(nIndex)
        End Get
    End Property

	Public ReadOnly Property ParameterOptimizedValue(ByVal nIndex As Integer) As Single
        Get
            ParameterOptimizedValue = mafParamOptimizedValue(nIndex)
        End Get
    End Property

    Public ReadOnly Property ArrayParameterOptimized() As Boolean()
        Get
            Return mabParamOptimized
        End Get
    End Property

    ''' <summary>
    ''' Returns the largest afMaxParam entry among parameters typed enuWarmup, starting from 0 so
    ''' negatives are ignored, rounded by CInt to the nearest integer with halves going to even.
    ''' afMaxParam needs at least NumParameters entries.
    ''' </summary>
    Public Overridable Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        If Not mbParamSet Then
            Throw New System.ApplicationException("WarmupPeriod called without to set the parameters first.")
        End If

        Dim i As Integer
        Dim sErr As Single

        For i = 0 To mnNumParameters - 1
            If manParamType(i) = enuParamType.enuWarmup Then
                If afMaxParam(i) > sErr Then sErr = afMaxParam(i)
            End If
        Next

        Return CInt(sErr)

    End Function

    ''' <summary>
    ''' Setting it changes only the count; the arrays keep their size.
    ''' </summary>
    Public Property NumParameters() As Integer
        Get
            NumParameters = mnNumParameters
        End Get
        Set(ByVal Value As Integer)
            mnNumParameters = Value
        End Set
    End Property

    Public ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            ParameterName = masParamName(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Reports enuValue for every index until parameters are marked set.
    ''' </summary>
    Public ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
        Get
            If Not mbParamSet Then Return enuParamType.enuValue
            Return manParamType(nIndex)
        End Get
    End Property

	Public ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single
		Get
			Return mafParamFixValue(nIndex)
		End Get
	End Property

	Public ReadOnly Property ArrayParameterFixedValue() As Single()
		Get
			Return mafParamFixValue
		End Get
	End Property

	Public Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamValue(nIndex)
        End Get
		Set(fValue As Single)
			mafParamValue(nIndex) = fValue
		End Set
	End Property


    ''' <summary>
    ''' The getter returns the live array. The setter copies into the existing array, reallocating
    ''' without preserving when lengths differ, so the caller's array is never kept; Nothing as
    ''' value throws.
    ''' </summary>
    Public Property ArrParameterValue() As Single()
        Get
            Return mafParamValue
        End Get
		Set(value As Single())
			If Not mafParamValue.Length = value.Length Then
				ReDim mafParamValue(value.Length - 1)
			End If
			Array.Copy(value, mafParamValue, value.Length)
		End Set
	End Property

	''' <summary>
	''' Lists current values with ToString in the current culture, e.g. 10 and 2.5 give " (10, 2.5)"
	''' once the trailing ", " is cut; no parameters give an empty string.
	''' </summary>
	Public Function ParametersDescription() As String

        Dim i As Integer
        Dim sRet As String

        sRet = ""
        If mnNumParameters = 0 Then
            Return ""
        End If

        For i = 0 To mnNumParameters - 1
            Dim nType As enuParamType = manParamType(i)
            sRet &= mafParamValue(i).ToString() & ", "
        Next

        sRet = sRet.Substring(0, sRet.Length - 2)
        Return " (" & sRet & ")"

    End Function

End Class
End Namespace
