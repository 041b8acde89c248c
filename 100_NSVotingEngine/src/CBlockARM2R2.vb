Option Strict Off
Option Explicit On

Imports System.Collections.SortedList
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports dao
Imports CallaRo
Imports PrilaVikStoreAPI
Imports PelviLix
Imports PelviLix.modSignals
Imports System.Math

''' <summary>
''' Strategy block that filters voted signals through an ARM2 knowledge base. Canned threshold sets
''' are loaded once per process into shared fields, and each instance works on its own copies.
''' </summary>
<Serializable()> Public Class CBlockARM2R2
	Inherits CallaRo.CStrategyBlockBase
	Implements ISerializable

#Region " Inner Classes "
	''' <summary>
	''' One set of knowledge-base lookup thresholds. atKBLookup(0) holds the user's custom
	''' thresholds and atKBLookup(1..n) the canned levels read from the ini. nIndex is the accuracy
	''' level in use and selects which entry FetchRecord receives; 0 means custom.
	''' </summary>
	Public Structure TypeCannedSettings

		Public sName As String
		Public nIndex As Integer
		Friend atKBLookup() As CARM2KB.TypeKBLookup
		Public bAvailable As Boolean

		Public Sub New(ByVal sIniPath As String, ByVal sName As String, ByVal nMaxAccuracy As Integer, ByVal sSection As String)

			Dim nMinAdv As Integer
			Dim nMinHit As Integer
			Dim fDev As Single
			Dim fRR As Single
			Dim nIndex As Integer

			Me.sName = sName
			bAvailable = True

			' Get the number of lookups.
			Me.nIndex = nMaxAccuracy

			' The array has nMaxAccuracy + 1 slots because slot 0 is reserved for the custom
			' thresholds. For example, nMaxAccuracy 5 gives slots 0..5.
			ReDim atKBLookup(nMaxAccuracy)
			' The custom slot starts at -999 in every field. ApplySettings replaces it when the
			' strategy holds saved custom values.
			atKBLookup(0) = New CARM2KB.TypeKBLookup(-999, -999, -999, -999)

			' Load the lookups themselves.
			For nIndex = 1 To nMaxAccuracy
				' Sections are named sSection plus the level number, for example
				' "TARGET_1".."TARGET_5" or "C0 TARGET_1". A missing key yields -999.
				nMinAdv = CInt(CIni.LoadStringFromIni(sIniPath, sSection & nIndex.ToString(), "MinAdv", (-999).ToString()))
				nMinHit = CInt(CIni.LoadStringFromIni(sIniPath, sSection & nIndex.ToString(), "Minhit", (-999).ToString()))
				fDev = CSng(CIni.LoadStringFromIni(sIniPath, sSection & nIndex.ToString(), "Deviat", (-999).ToString()))
				fRR = CSng(CIni.LoadStringFromIni(sIniPath, sSection & nIndex.ToString(), "RewardRisk", (-999).ToString()))
				atKBLookup(nIndex) = New CARM2KB.TypeKBLookup(nMinAdv, nMinHit, fDev, fRR)
			Next nIndex

		End Sub

		''' <summary>
		''' Copies the array element by element so the target gets its own array. Replacing slot 0
		''' on an instance then leaves the shared canned settings unchanged.
		''' </summary>
		Friend Sub CopyTo(ByRef tData As TypeCannedSettings)

			Dim nIndex As Integer

			tData.sName = sName
			tData.nIndex = Me.nIndex
			tData.bAvailable = bAvailable

			' A structure reset to Nothing has no array. The copy then gets an empty array rather
			' than Nothing.
			If atKBLookup Is Nothing Then
				ReDim tData.atKBLookup(-1)
			Else
				ReDim tData.atKBLookup(atKBLookup.Length - 1)
				For nIndex = 0 To atKBLookup.Length - 1
					 tData.atKBLookup(nIndex) = atKBLookup(nIndex)
				 Next nIndex
			End If


		End Sub

	End Structure
#End Region


#Region " Class Constants "
	''' <summary>
	''' Base names only. UserAppPath is prefixed, and ".ini" and ".kb" are appended. Both files must
	''' exist for a market to be available.
	''' </summary>
	Friend Const STOCKSKBFILE As String = "\Stocks1"
	Friend Const FUNDSKBFILE As String = "\Funds1"
	Friend Const FUTURESKBFILE As String = "\Futures2"

	''' <summary>
	''' Minimum hit rate, in percent, a signal needs to pass outside optimization. The comparison is
	''' inclusive.
	''' </summary>
	Private Const ADVISORCUTOFF As Short = 60
#End Region


#Region " Class Variables "
	' Add any class level variable declarations here.

	Private Shared mbInitialized As Boolean
	''' <summary>
	''' Shared canned settings and knowledge bases, filled once by LoadCannedSettings. Instances
	''' copy them in the constructor.
	''' </summary>
	Private Shared mtCannedStocks As TypeCannedSettings
	Private Shared mtCannedFunds As TypeCannedSettings
	Private Shared matCannedFutures() As TypeCannedSettings
	Private Shared moStocksKB As CARM2KB
	Private Shared moFundsKB As CARM2KB
	Private Shared moFuturesKB As CARM2KB

	''' <summary>
	''' Per-instance copies that the settings dialog and the saved strategy modify.
	''' </summary>
	Private mtStocks As TypeCannedSettings
	Private mtFunds As TypeCannedSettings
	Private matFutures() As TypeCannedSettings
#End Region


#Region " Class Properties "
	Private mnTolerance As Integer
	Friend Property Tolerance() As Integer
		Get
			Return mnTolerance
		End Get
		Set(ByVal nValue As Integer)
			mnTolerance = nValue
		End Set
	End Property
#End Region


	''' <summary>
	''' Loads every market whose .ini and .kb files are both present. A missing market is left as a
	''' default structure with bAvailable False and no KB, so saving and loading skip it.
	''' </summary>
	Private Shared Sub LoadCannedSettings()

		Dim sFuturesINIPath As String
		Dim nIndex As Integer
		Dim sCommodity As String

		If FileExists(UserAppPath & STOCKSKBFILE & ".ini") And FileExists(UserAppPath & STOCKSKBFILE & ".kb") Then
			' Stocks and funds have five canned accuracy levels.
			mtCannedStocks = New TypeCannedSettings(UserAppPath & STOCKSKBFILE & ".ini", "General", 5, "TARGET_")
			moStocksKB = New CARM2KB(UserAppPath & STOCKSKBFILE & ".ini", UserAppPath & STOCKSKBFILE & ".kb")
		Else
			mtCannedStocks = Nothing
			moStocksKB = Nothing
		End If

		If FileExists(UserAppPath & FUNDSKBFILE & ".ini") And FileExists(UserAppPath & FUNDSKBFILE & ".kb") Then
			mtCannedFunds = New TypeCannedSettings(UserAppPath & FUNDSKBFILE & ".ini", "General", 5, "TARGET_")
			moFundsKB = New CARM2KB(UserAppPath & FUNDSKBFILE & ".ini", UserAppPath & FUNDSKBFILE & ".kb")
		Else
			mtCannedFunds = Nothing
			moFundsKB = Nothing
		End If


		' Futures commodities are listed as COMMODITY_0, COMMODITY_1, ... in the "CANNED SETTINGS"
		' section. Reading stops at the first missing or empty key. Each commodity's position in
		' this array is its index everywhere else.
		ReDim matCannedFutures(-1)
		nIndex = 0
		sFuturesINIPath = UserAppPath & FUTURESKBFILE & ".ini"
		If FileExists(UserAppPath & FUTURESKBFILE & ".ini") And FileExists(UserAppPath & FUTURESKBFILE & ".kb") Then
			sCommodity = CIni.LoadStringFromIni(sFuturesINIPath, "CANNED SETTINGS", "COMMODITY_" & nIndex.ToString(), "")
			moFuturesKB = New CARM2KB(UserAppPath & FUTURESKBFILE & ".ini", UserAppPath & FUTURESKBFILE & ".kb")

			Do While Len(sCommodity) > 0
				ReDim Preserve matCannedFutures(nIndex)
				' Futures have three canned levels per commodity, in sections "C<n>
				' TARGET_1".."C<n> TARGET_3".
				matCannedFutures(nIndex) = New TypeCannedSettings(sFuturesINIPath, sCommodity, 3, "C" & nIndex.ToString() & " TARGET_")
				nIndex += 1
				sCommodity = CIni.LoadStringFromIni(sFuturesINIPath, "CANNED SETTINGS", "COMMODITY_" & nIndex.ToString(), "")
			Loop
		Else
			moFuturesKB = Nothing
		End If

		' Set even when files are missing, so a later run does not retry loading until the process
		' restarts.
		mbInitialized = True

	End Sub

#Region " Class Methods "

	' This is the class constructor.

	Public Sub New()

		MyBase.New() ' this is required by .Net
		' The full type name is the section and table key for saved settings. Renaming the class
		' or namespace leaves existing saved settings unreachable.
		msUniqueID = Me.GetType().ToString

		' No timeframes are supported.
		mcolTimeframes = New System.Collections.SortedList(New CPeriod, 5)

		' A new block starts dirty so its first save stamps a settings date.
		mbDirty = True

		' The canned settings must be loaded before the copies below. With no futures file,
		' matCannedFutures is empty and matFutures becomes an empty array.
		If Not mbInitialized Then LoadCannedSettings()
		mtCannedStocks.CopyTo(mtStocks)
		mtCannedFunds.CopyTo(mtFunds)

		ReDim matFutures(matCannedFutures.Length - 1)
		Dim nIndex As Integer
		For nIndex = 0 To matCannedFutures.Length - 1
			matCannedFutures(nIndex).CopyTo(matFutures(nIndex))
		Next nIndex

	End Sub
#End Region


#Region " IPersist Implementation "

	Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)

		' The chained constructor builds the canned copies first. ApplySettings needs them for
		' bAvailable and for the slot-0 defaults.
		Me.New()
		Dim oIni As CIni

		oIni = DirectCast(oData.GetValue("oIni", GetType(CIni)), CIni)
		ApplySettings(oIni)
		mbDirty = True
		mdSettingsDate = Now

	End Sub

	''' <summary>
	''' Serialization stores the same key/value snapshot that SaveSettings writes, wrapped in a
	''' CIni.
	''' </summary>
	<SecurityPermissionAttribute(SecurityAction.Demand, SerializationFormatter:=True)> _
	Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData

		Dim oIni As CIni

		oIni = New CIni
		SaveINISettings(oIni)
		oData.AddValue("oIni", oIni, GetType(CIni))

	End Sub

#End Region


#Region " Class Overrides "
	' Add any overridden methods for this block block.
	' Overridden CStrategyBlockBase Members:
	Public Overrides Function Name() As String

		Name = "ARM2R2KB"

	End Function

	Public Overrides Function Description() As String

		Description = "ARM2 Release 2 knowledge base"

	End Function

	Public Overrides Function LongDescription() As String

		LongDescription = "Filter signals using the ARM2 Knowledge Base."

	End Function

	Public Overrides ReadOnly Property Symbol() As String
		' Get the symbol this block belongs to.  Analyze will be called with a CNSDPBase whose
		' Symbol property matches this value.  Return an empty string to process all symbols

		Get
			Symbol = "" ' return empty string for all symbols
		End Get
	End Property

	Public Overrides ReadOnly Property Timeframe() As Integer
		' Get the timeframe this block belongs to represented as a CPeriod passed as Int32.
		' Analyze will be called with CNSDPBase whose Periodicity matches this value.
		' Return 0 to process all timeframes.

		Get
			Timeframe = 0 ' Always return 0 for all timeframes
		End Get
	End Property

	Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
		' Return true if this block allows multiple input connections from strategies
		' If a block accepts multiple input connections, it probably has a Clear method
		' or some way to delete connections again

		Get
			AcceptsMultipleConnections = False
		End Get
	End Property

	Public Overrides ReadOnly Property HasTracks() As Boolean
		Get
			HasTracks = False
		End Get
	End Property

	Public Overrides ReadOnly Property HasVote() As Boolean
		Get
			HasVote = False
		End Get
	End Property

	Public Overrides ReadOnly Property HasFilters() As Boolean
		Get
			HasFilters = True
		End Get
	End Property

	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
		' Load block settings from the strategy file (called upon Strategy Load)
		' Don't complain if the block doesn't exist in the strategy (could be new version)

		LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)

	End Sub

	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
		' Load block settings from the strategy file (called upon Strategy Load)
		' Don't complain if the block doesn't exist in the strategy (could be new version)

		Dim oIni As CIni
		Dim sSource As String


		If oDB Is Nothing Then
			sSource = sStrategyPath
		Else
			sSource = oDB.Name
		End If
		goProcess.ProcessMajor = TL("Loading: %1: %2", Path.GetFileNameWithoutExtension(sSource), msUniqueID)

		oIni = New CIni(sSource, msUniqueID, sStrategyPassWord, oDB)

		ApplySettings(oIni)
		' ApplySettings returns 1/1/1970 when no date is stored. A date is then stamped now and
		' written back so later optimization checks have a reference.
		If mdSettingsDate = #1/1/1970# Then
			mdSettingsDate = Now
			oIni.SaveData("General", "SettingsDate", mdSettingsDate)
		End If

		mbDirty = False
		oIni.Dispose()

	End Sub

	Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
		' Save block settings into this strategy (called before strategy save)

		Dim oIni As CIni

		oIni = New CIni(sPath, msUniqueID)
		goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)
		' The settings date advances only when something changed. Analyze compares tSettings
		' against this date through NeedToOptimize.
		If mbDirty Then mdSettingsDate = Now
		SaveINISettings(oIni)
		mbDirty = False
		oIni.Dispose()

	End Sub

	''' <summary>
	''' Writes "Accuracy" and the slot-0 custom thresholds per market. Canned levels are not saved
	''' because they are reread from the ini. ApplySettings reads the same keys, so the two methods
	''' must stay in step.
	''' </summary>
	Friend Sub SaveINISettings(ByVal oIni As CIni)

		Dim sSection As String
		Dim nIndex As Integer

		If mtStocks.bAvailable Then
			oIni.SaveData("Stocks", "Accuracy", mtStocks.nIndex)
			oIni.SaveData("Stocks", "CustomMinAdvisor", mtStocks.atKBLookup(0).nMinAdvisor)
			oIni.SaveData("Stocks", "CustomMinHits", mtStocks.atKBLookup(0).nMinHits)
			oIni.SaveData("Stocks", "CustomMinDeviation", mtStocks.atKBLookup(0).fMinDeviation)
			oIni.SaveData("Stocks", "CustomMinRewardRisk", mtStocks.atKBLookup(0).fMinRewardRisk)
		End If

		If matFutures.Length > 0 Then
			For nIndex = 0 To matFutures.Length - 1
				' The section number is the commodity's position in the ini list. Reordering the
				' COMMODITY_n keys makes saved futures settings apply to different commodities.
				sSection = "Futures: " & nIndex
				oIni.SaveData(sSection, "Accuracy", matFutures(nIndex).nIndex)
				oIni.SaveData(sSection, "CustomMinAdvisor", matFutures(nIndex).atKBLookup(0).nMinAdvisor)
				oIni.SaveData(sSection, "CustomMinHits", matFutures(nIndex).atKBLookup(0).nMinHits)
				oIni.SaveData(sSection, "CustomMinDeviation", matFutures(nIndex).atKBLookup(0).fMinDeviation)
				oIni.SaveData(sSection, "CustomMinRewardRisk", matFutures(nIndex).atKBLookup(0).fMinRewardRisk)
			Next nIndex
		End If

		If mtFunds.bAvailable Then
			oIni.SaveData("Funds", "Accuracy", mtFunds.nIndex)
			oIni.SaveData("Funds", "CustomMinAdvisor", mtFunds.atKBLookup(0).nMinAdvisor)
			oIni.SaveData("Funds", "CustomMinHits", mtFunds.atKBLookup(0).nMinHits)
			oIni.SaveData("Funds", "CustomMinDeviation", mtFunds.atKBLookup(0).fMinDeviation)
			oIni.SaveData("Funds", "CustomMinRewardRisk", mtFunds.atKBLookup(0).fMinRewardRisk)
		End If

		oIni.SaveData("General", "SettingsDate", mdSettingsDate)

	End Sub

	''' <summary>
	''' Missing keys fall back to the current values, so a strategy without saved settings keeps the
	''' canned defaults. The default accuracy is the highest canned level: 5 for stocks and funds, 3
	''' for futures.
	''' </summary>
	Private Sub ApplySettings(ByVal oIni As CIni)

		Dim sSection As String
		Dim nIndex As Integer
		Dim nMinAdv As Integer
		Dim nMinHits As Integer
		Dim fDev As Single
		Dim fRR As Single

		If mtStocks.bAvailable Then
			mtStocks.nIndex = oIni.LoadData("Stocks", "Accuracy", 5)
			nMinAdv = oIni.LoadData("Stocks", "CustomMinAdvisor", mtStocks.atKBLookup(0).nMinAdvisor)
			nMinHits = oIni.LoadData("Stocks", "CustomMinHits", mtStocks.atKBLookup(0).nMinHits)
			fDev = oIni.LoadData("Stocks", "CustomMinDeviation", mtStocks.atKBLookup(0).fMinDeviation)
			fRR = oIni.LoadData("Stocks", "CustomMinRewardRisk", mtStocks.atKBLookup(0).fMinRewardRisk)
			mtStocks.atKBLookup(0) = New CARM2KB.TypeKBLookup(nMinAdv, nMinHits, fDev, fRR)
		End If

		If matFutures.Length > 0 Then
			For nIndex = 0 To matFutures.Length - 1
				sSection = "Futures: " & nIndex
				matFutures(nIndex).nIndex = oIni.LoadData(sSection, "Accuracy", 3)
				nMinAdv = oIni.LoadData(sSection, "CustomMinAdvisor", matFutures(nIndex).atKBLookup(0).nMinAdvisor)
				nMinHits = oIni.LoadData(sSection, "CustomMinHits", matFutures(nIndex).atKBLookup(0).nMinHits)
				fDev = oIni.LoadData(sSection, "CustomMinDeviation", matFutures(nIndex).atKBLookup(0).fMinDeviation)
				fRR = oIni.LoadData(sSection, "CustomMinRewardRisk", matFutures(nIndex).atKBLookup(0).fMinRewardRisk)
				matFutures(nIndex).atKBLookup(0) = New CARM2KB.TypeKBLookup(nMinAdv, nMinHits, fDev, fRR)
			Next nIndex
		End If

		If mtFunds.bAvailable Then
			mtFunds.nIndex = oIni.LoadData("Funds", "Accuracy", 5)
			nMinAdv = oIni.LoadData("Funds", "CustomMinAdvisor", mtFunds.atKBLookup(0).nMinAdvisor)
			nMinHits = oIni.LoadData("Funds", "CustomMinHits", mtFunds.atKBLookup(0).nMinHits)
			fDev = oIni.LoadData("Funds", "CustomMinDeviation", mtFunds.atKBLookup(0).fMinDeviation)
			fRR = oIni.LoadData("Funds", "CustomMinRewardRisk", mtFunds.atKBLookup(0).fMinRewardRisk)
			mtFunds.atKBLookup(0) = New CARM2KB.TypeKBLookup(nMinAdv, nMinHits, fDev, fRR)
		End If

		mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

	End Sub

	Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
		' Return true if settings are altered, false otherwise.  
		' Used for all blocks EXCEPT strategy finders who implement EditSettingsEx instead
		' Displays block specific settings dialog.  This property can also be used by blocks that
		' need to create other blocks that get attached.
		' Block is passed a function for the creation of other blocks.
		' this function adds the block to the strategy and should be called with the 
		' type to add as sUniqueID and the settings ini file for the new block in question.

		Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

	End Function

	Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
		' Version of EditSettings that takes delegate function which automatically adds a
		' CParameterEx object to the block (strategy finders)
		' Default EditSettings implementation calls this with Nothing as the first parameter which
		' should signify that no slots are needed.

		Dim bChanged As Boolean
		Dim oForm As frmBlockARM2R2

		' Any one of the three market authorizations is enough to open the dialog.
		If Not (goSecurity.AuthorizedARM2Stocks() Or goSecurity.AuthorizedARM2Futures() Or goSecurity.AuthorizedARM2Funds()) Then
			MsgBox(TL("You're not authorized to use ARM2."), MsgBoxStyle.Exclamation, "Not Authorized")
			Return False
		End If

		oForm = New frmBlockARM2R2
		InitUI(sPath, oForm.ctlBlockARM2R21)

		' Values are taken from the control only when the dialog closes with OK.
		bChanged = (oForm.ShowDialog = DialogResult.OK)
		If bChanged Then
			GetValuesFromUI(oForm.ctlBlockARM2R21)
		End If

		oForm.Dispose()

		Return bChanged

	End Function

	Public Overrides Sub DeleteSettings(ByVal sPath As String)
		' Delete block specific settings from the strategy file.
		' This function should be called from CStrategy.DeleteSettings only.

		Dim oADOConn As CADOConnection
		Dim sSQL As String

		oADOConn = New CADOConnection( _
				"Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
				"Jet OLEDB:Engine Type=5;" & _
				"Jet OLEDB:Compact Without Replica Repair=False;" & _
				"Jet OLEDB:Create System Database=False;" & _
				"Jet OLEDB:Database Locking Mode=1;" & _
				"Jet OLEDB:Don't Copy Locale on Compact=False;" & _
				"Jet OLEDB:Encrypt Database=False;" & _
				"Jet OLEDB:Global Bulk Transactions=1;" & _
				"Jet OLEDB:Global Partial Bulk Ops=2;" & _
				"Jet OLEDB:Registry Path=;" & _
				"Jet OLEDB:SFP=False;" & _
				"Jet OLEDB:System database=;" & _
				"Extended Properties=;" & _
				"Mode=Share Deny None;" & _
				"Persist Security Info=False;" & _
				"Data Source=" & sPath)

		oADOConn.Open()
		If oADOConn.TableExists(msUniqueID) Then
			' The table name is bracketed because the unique ID is a dotted type name.
			sSQL = "DROP TABLE [" & msUniqueID & "]"
			oADOConn.ExecuteNonQuery(sSQL)
		End If
		oADOConn.Close()
		oADOConn.Dispose()

	End Sub


	Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
		' Must set the number and type of timeframes available to the block.  If anything needs
		' to be set (such as the periodicity and compression of the voting/probe function) they
		' should be set here as well.
		' NOTE: Numbering should start at 0 to be consistent with all other indexes used.  
		' Default lowest timeframe should be numbered 0, next highest 1, etc....
		' if any vote or track plotting is done, it will use this lowest timeframe as a default

		Dim oPeriod As CPeriod
		Dim nIndex As Integer

		' Any previous timeframes are replaced. SortedList.Add throws ArgumentException if two
		' entries compare equal under CPeriod.
		mcolTimeframes = New System.Collections.SortedList(New CPeriod, nNumPCs)
		For nIndex = 0 To nNumPCs - 1
			oPeriod = New CPeriod(CType(anPeriodicity.GetValue(nIndex), enuPeriodicity), CType(anCompression.GetValue(nIndex), Short))
			mcolTimeframes.Add(oPeriod, oPeriod)
		Next nIndex

	End Sub

	Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
		' Get a list of all parameters that this block supports.  If this block supports a vote method
		' of making a buy/sell signal, this will form the basis of the parameters tested in the optimization phase.
		' Only parameters that contribute significantly to deciding buys/sells should be listed here
		' A detailed list (generated by this block) is then reduced the common long and short parameters
		' that perform best across all dates and symbols.  These are then re_optimized by each individual symbol.
		' Colllist was cleared by calling block

	End Sub

	Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)
		' Set parameters in this block
		' Make sure they are within the ranges being optimized

	End Sub

	Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
		' Set blocks to this block (i.e. for strategy finders)

	End Sub

	Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As CallaRo.LandeBex, ByVal oResult As CallaRo.CVotingResultBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oDisplaySettings As CallaRo.INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)

	End Sub

	Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CallaRo.CNSDPBase,
		ByVal oResult As CallaRo.CVotingResultBase, ByVal oSignals As CallaRo.CVotingSignalsBase,
		ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As CallaRo.LandeBex, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)

		If (nButton = 1 And nShift = 0) Then
			DoAssistant()
		ElseIf (nButton = 1 And nShift = 1) Then
			DoVoteProbe()
		End If

	End Sub

	Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String,
		ByVal oDP As CallaRo.CNSDPBase, ByVal oResult As CallaRo.CVotingResultBase, ByVal oSignals As CallaRo.CVotingSignalsBase,
		ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

	End Sub

	Public Overrides Sub Analyze(ByVal oDP As CallaRo.CNSDPBase, ByVal nPeriodicity As CallaRo.enuPeriodicity,
		ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings,
		ByVal oSymbol As CallaRo.LandeBex, ByVal oResult As CallaRo.CVotingResultBase, ByRef oSignals As CallaRo.CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
		' This is the workhorse of the block.  It Analyzes a daily or weekly price series
		' and produces any or all of the Voting, Tracking, and Signal Filtering outputs
		' oDP holds the open high low close etc... prices and dates
		' bOptimize is true if this analysis is just to optimize, use this
		' to determine the sScoreReport.  The sScoreReport can consist of any
		' string data that adds information to the optimization output file and
		' can be used for debugging purposes to output internal scores.

		Dim nToday As Integer
		Dim tPeriod As CPeriod

		' Both values are added as Integer to give the last record. For
		' example, lStartRec 0 and lNumRec 250 give nToday 249.
		nToday = lStartRec + lNumRec - 1
		tPeriod = New CPeriod(nPeriodicity, nCompression)
		DoAnalyze(DirectCast(oDP, COTDPBase), tPeriod, lStartRec, nToday, bOptimize, oSymbol, oSignals, Nothing, -1, tSettings.dBTEndDate)
		If CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization) Then tSettings.bOptimized = True

	End Sub

#End Region


#Region " Class Methods "

	''' <summary>
	''' Picks the thresholds and KB for the symbol type. Unlisted stock-like types fall back to the
	''' stock KB. Returns False when that market's KB files were not found.
	''' </summary>
	Friend Function GetSymbolKBAndCmdty(ByVal nSymbolType As enuSymbolType, ByRef tCannedSettings As TypeCannedSettings, ByRef oARM2KB As CARM2KB, ByVal nCommodity As Short) As Boolean

		Select Case nSymbolType
			Case enuSymbolType.StockQuote, enuSymbolType.StockIndex, enuSymbolType.StockCustom
				tCannedSettings = mtStocks
				oARM2KB = moStocksKB
			Case enuSymbolType.Fund
				tCannedSettings = mtFunds
				oARM2KB = moFundsKB
			Case enuSymbolType.FutureCash, enuSymbolType.FutureContinuation, enuSymbolType.FutureContract
				' nCommodity must be a valid position in matFutures, which follows the order of
				' the COMMODITY_n keys.
				If nCommodity < 0 Or nCommodity >= matFutures.Length Then Return False
				tCannedSettings = matFutures(nCommodity)
				oARM2KB = moFuturesKB

			Case enuSymbolType.Unspecified, enuSymbolType.MutualFund, enuSymbolType.Option, enuSymbolType.CashIndex
				tCannedSettings = mtStocks
				oARM2KB = moStocksKB

			Case Else
				Return False
		End Select

		Return (oARM2KB IsNot Nothing)

	End Function

#Region " IO Methods "


	Friend Sub InitUI(ByVal sStrategyPath As String, ByVal oCtl As ctlBlockARM2R2)

		Dim matFuturesCopy() As TypeCannedSettings

		' Array.CopyTo copies each structure, but each copy's atKBLookup still refers to the same
		' array as the one in matFutures.
		ReDim matFuturesCopy(matFutures.Length - 1)
		matFutures.CopyTo(matFuturesCopy, 0)
		oCtl.Initialize(sStrategyPath, msUniqueID, mtStocks, matFuturesCopy, mtFunds)

	End Sub

	''' <summary>
	''' Change detection compares CIni snapshots taken before and after reading the control. mbDirty
	''' is only ever set here, never cleared.
	''' </summary>
	Friend Sub GetValuesFromUI(ByVal oCtl As ctlBlockARM2R2)

		Dim oIniOrig As CIni
		Dim oIniNew As CIni

		oIniOrig = New CIni
		oIniNew = New CIni

		SaveINISettings(oIniOrig)

		oCtl.GetValues(mtStocks, matFutures, mtFunds)

		SaveINISettings(oIniNew)

		mbDirty = mbDirty Or (oIniNew.CompareTo(oIniOrig) <> 0)

	End Sub

#End Region

#Region " Voting Methods "

	''' <summary>
	''' With nProbeRec -1, this sets the block's vote line. Otherwise it captures the KB output for
	''' that record into tARM2Probe and leaves the vote line alone.
	''' </summary>
	Private Sub DoAnalyze(ByVal oDP As COTDPBase, ByVal oPeriod As CPeriod, ByVal lStartRec As Integer,
		ByVal nEndRec As Integer, ByVal bOptimize As Boolean, ByVal oSymbol As LandeBex,
		ByRef oSignals As CVotingSignalsBase, ByRef tARM2Probe As CARM2KB.ARM2_KBOutput, ByVal nProbeRec As Integer,
		ByVal dBTEndDate As DateTime)

		Dim oARM2KB As CARM2KB
		Dim nCommodity As Short
		Dim tSystemsSig As CVotingSignals.TypeTrack
		Dim anArmRec() As Integer  'array of records for arm signals
		Dim anArmSig() As Integer  'true signal for each record
		Dim anScoreArm() As Short  'score at this record
		Dim nIndex As Integer
		Dim anSysLong()() As Integer
		Dim asSystem() As String
		Dim nNumSystems As Integer
		Dim tSysStats() As TypeSysStats
		Dim nWarmup As Integer
		Dim sSKB As String
		Dim SPos As Integer
		Dim tCannedSettings As TypeCannedSettings
		Dim nMarketRec As Integer
		Dim kboutput As CARM2KB.ARM2_KBOutput

		Dim afOpen(), afClose(), afHigh(), afLow(), afVolume() As Single
		Dim asParam() As Single = {1}
		Dim oStratDP As COTDPBase = oDP

		If Not goSecurity.AuthorizedARM2(oDP.SymbolType) Then Return
		If Not CPeriod.IsTimeBased(oPeriod.Periodicity) Then Return

		' Makes sure we actually do analyze when we get to vote-time
		tSystemsSig = New CVotingSignals.TypeTrack(oSignals, oPeriod, Nothing, Nothing)
		' With no voted signals there is nothing to filter, and the vote line is left as it was.
		If tSystemsSig.nNumSignals = 0 Then Return

		' Set up this block's track record.
		nNumSystems = oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression)
		ReDim anSysLong(0 To nNumSystems - 1)
		ReDim tSysStats(0 To nNumSystems - 1)
		ReDim asSystem(0 To nNumSystems - 1)

		' Scores are indexed by record number, so the array covers records 0..nEndRec.
		ReDim anScoreArm(0 To nEndRec)
		nWarmup = 0
		' Systems with signals are packed into the first nWarmup slots of anSysLong, asSystem and
		' tSysStats. Later slots stay empty, and nWarmup is passed on as the system count.
		For nIndex = 0 To nNumSystems - 1
			If oSignals.TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, CShort(nIndex), 0, nEndRec + 1,
				sSKB, False, False, 0, 0, anSysLong(nWarmup), 0) > 0 Then

				' Strips the text after the last "-" and then after the last ":" to get the system
				' name. For example, "ABC:X-Y" becomes "ABC:X" and then "ABC". The result keys
				' gcolAllSystemObjects and the KB lookup.
				SPos = sSKB.LastIndexOf("-"c)
				If SPos < 0 Then
					asSystem(nWarmup) = sSKB
				Else
					asSystem(nWarmup) = Mid(sSKB, 1, sSKB.LastIndexOf("-"c))
				End If

				SPos = sSKB.LastIndexOf(":"c)
				If SPos >= 0 Then
					sSKB = asSystem(nWarmup)
					asSystem(nWarmup) = Mid(sSKB, 1, sSKB.LastIndexOf(":"c))
				End If

				oSignals.TrackStatistics(oPeriod.Periodicity, oPeriod.Compression, CShort(nIndex), dBTEndDate, tSysStats(nWarmup))
				nWarmup = nWarmup + 1
			End If
		Next nIndex

		' Finds the KB corresponding to this symbol.
		nCommodity = CARM2KB.GetCommodityIndex(oSymbol.Commodity)
		If GetSymbolKBAndCmdty(oDP.SymbolType, tCannedSettings, oARM2KB, nCommodity) = False Then
			' Without a KB for this symbol, the vote line is cleared so no signal passes the
			' filter.
			oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
			Return
		End If

		afOpen = oDP.ArrOpen : afClose = oDP.ArrClose : afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afVolume = oDP.ArrVolume

		' Index 0 and index 1 of each pivot calculation feed the P and V arrays for the short,
		' medium and long terms.
		Dim anShortPPivots() As Integer = oStratDP.GetDPCalculation(enuDPCalculationType.picPivotLines, enuTerm.ShortTerm, asParam).ArrayIntegerData(0)
		Dim anMediumPPivots() As Integer = oStratDP.GetDPCalculation(enuDPCalculationType.picPivotLines, enuTerm.MediumTerm, asParam).ArrayIntegerData(0)
		Dim anLongPPivots() As Integer = oStratDP.GetDPCalculation(enuDPCalculationType.picPivotLines, enuTerm.LongTerm, asParam).ArrayIntegerData(0)
		Dim anShortVPivots() As Integer = oStratDP.GetDPCalculation(enuDPCalculationType.picPivotLines, enuTerm.ShortTerm, asParam).ArrayIntegerData(1)
		Dim anMediumVPivots() As Integer = oStratDP.GetDPCalculation(enuDPCalculationType.picPivotLines, enuTerm.MediumTerm, asParam).ArrayIntegerData(1)
		Dim anLongVPivots() As Integer = oStratDP.GetDPCalculation(enuDPCalculationType.picPivotLines, enuTerm.LongTerm, asParam).ArrayIntegerData(1)

		' Analyze the records.
		For nIndex = 0 To tSystemsSig.nNumSignals - 1

			nMarketRec = tSystemsSig.anRec(nIndex)
			' Only voted signals inside the requested record range are scored.
			If nMarketRec >= lStartRec And nMarketRec <= nEndRec Then

				AnalyzeDay(oDP.Date(nMarketRec), afOpen, afClose, afHigh, afLow, afVolume, nMarketRec, nEndRec, anShortPPivots, anMediumPPivots, anLongPPivots, anShortVPivots, anMediumVPivots, anLongVPivots, bOptimize, oSignals, tCannedSettings, oARM2KB, nCommodity, tSystemsSig.anSig(nIndex), anSysLong, asSystem, tSysStats, nWarmup, anArmRec, anArmSig, anScoreArm, kboutput)
				If nProbeRec = nMarketRec Then tARM2Probe = kboutput

			End If
		Next nIndex

		If nProbeRec = -1 Then
			If anArmSig Is Nothing Then
				oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
			Else
				' Only records that passed the KB remain as signals. The same score array is used
				' for both long and short.
				oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, anArmSig.GetLength(0), anArmSig, anArmRec, Nothing, anScoreArm, anScoreArm)
			End If
		End If

	End Sub

	''' <summary>
	''' Scores one voted signal. A system counts only if its own signal at nToday has the same sign.
	''' The first agreeing system with a positive KB hit rate decides the score.
	''' </summary>
	Private Sub AnalyzeDay(ByVal dToday As Date, ByVal afOpen() As Single, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single, ByVal nToday As Integer, ByVal nEnd As Integer, ByVal anShortPPivots() As Integer, ByVal anMediumPPivots() As Integer, ByVal anLongPPivots() As Integer, ByVal anShortVPivots() As Integer, ByVal anMediumVPivots() As Integer, ByVal anLongVPivots() As Integer, ByVal bOptimize As Boolean, ByRef oSignals As CVotingSignalsBase, ByVal tCannedSettings As TypeCannedSettings, ByVal oARM2KB As CARM2KB, ByVal nCommodity As Short, ByVal nVotedSig As Integer, ByVal anSysSig()() As Integer, ByVal asSystem() As String, ByRef atSysStats() As TypeSysStats, ByVal nNumSystems As Integer, ByRef anARMRec() As Integer, ByRef anARMSig() As Integer, ByRef anARMScore() As Short, ByRef kboutput As CARM2KB.ARM2_KBOutput)

		Dim aK1Key As CARM2KB.ARM2_CalcKeyOutput
		Dim pivotpoint As CARM2KB.ARM2_PivotPoint = Nothing
		Dim nIndex As Integer
		Dim nMaxAdv As Single
		Dim nSigAdv As Single
		Dim nMktSig As enuSigSign
		Dim nSysSig As enuSigSign
		Dim pfParam As Single
		Dim sMarketPosition As Char
		Dim FilterDescrip As String

		Dim afParm() As Single
		Dim oSDK As CallaRo.CSystemBase

		aK1Key = New CARM2KB.ARM2_CalcKeyOutput
		kboutput = New CARM2KB.ARM2_KBOutput

		' Searches systems for signal and advisor score.
		nMktSig = SigSign(nVotedSig)
		For nIndex = 0 To nNumSystems - 1
			' mnTolerance is passed through to GetSignal for each system's signal at nToday.
			nSysSig = SigSign(GetSignal(nToday, anSysSig(nIndex), mnTolerance, False))
			If nSysSig = enuSigSign.Bullish Then
				sMarketPosition = "L"
			ElseIf nSysSig = enuSigSign.Bearish Then
				sMarketPosition = "S"
			Else
				sMarketPosition = " "
			End If

			' If the system offers a signal, look up the score.
			If nMktSig = nSysSig Then

				' Pivot points are computed at most once per day, and only when some system agrees
				' with the vote.
				If pivotpoint Is Nothing Then
					pivotpoint = New CARM2KB.ARM2_PivotPoint

					pivotpoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anShortPPivots, anShortVPivots, enuTerm.ShortTerm)
					pivotpoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anMediumPPivots, anMediumVPivots, enuTerm.MediumTerm)
					pivotpoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anLongPPivots, anLongVPivots, enuTerm.LongTerm)

				End If

				afParm = atSysStats(nIndex).resParm
				oSDK = gcolAllSystemObjects(asSystem(nIndex))
				pfParam = 0
				If oSDK.NumParameters > 0 Then
					' The first parameter is used only when its name contains "Periods", compared
					' case-insensitively. Otherwise 0 is passed.
					If InStr(oSDK.ParameterName(0), "Periods", CompareMethod.Text) Then pfParam = afParm(0)
				End If

				' Check the key.
				aK1Key = oARM2KB.CalcKey(nToday, dToday, pfParam, afOpen, afClose, afHigh, afLow, afVolume, pivotpoint)
				' Without a key the day gets no score and no signal.
				If aK1Key Is Nothing Then Return

				' The thresholds come from the selected accuracy level, either slot 0 for custom
				' or a canned level.
				kboutput = oARM2KB.FetchRecord(asSystem(nIndex), afParm, sMarketPosition, enuTerm.MediumTerm, nCommodity, tCannedSettings.atKBLookup(tCannedSettings.nIndex), aK1Key)
				If kboutput IsNot Nothing Then
					' The hit rate is GHits / (GHits + LHits) * 100. For example, 13 and 7 give
					' 65, which passes the 60 cutoff.
					If CShort(kboutput.nGHits + kboutput.nLHits) <> 0 Then
						nSigAdv = kboutput.nGHits / CShort(kboutput.nGHits + kboutput.nLHits) * 100
						If nSigAdv > nMaxAdv Then
							nMaxAdv = nSigAdv
							FilterDescrip = kboutput.skbInfo
							' nMaxAdv starts at 0, so the first positive hit rate ends the search.
							Exit For
						End If
					End If
				End If
			End If
		Next

		' If nMaxAdv is set (meaning some system generated a signal for this rec),
		' then set nShortScore and nLongScore.
		If nMaxAdv > 0 Then
			' During optimization every scored signal is kept regardless of the cutoff.
			If bOptimize Or nMaxAdv >= ADVISORCUTOFF Then
				' Vote the appropriate score for the current signal.
				If anARMRec Is Nothing Then
					ReDim anARMRec(0)
					ReDim anARMSig(0)
				Else
					' The arrays grow by one slot per accepted signal. anARMRec and anARMSig stay
					' parallel.
					ReDim Preserve anARMRec(anARMRec.GetLength(0))
					ReDim Preserve anARMSig(anARMSig.GetLength(0))
				End If
				anARMRec(anARMRec.GetLength(0) - 1) = nToday
				anARMSig(anARMSig.GetLength(0) - 1) = nVotedSig
				' CShort rounds to the nearest value. For example, 66.67 is stored as 67.
				anARMScore(nToday) = CShort(nMaxAdv)
			End If
		End If

	End Sub

	Private Sub DoAssistant()

	End Sub

	Private Sub DoVoteProbe()

	End Sub


#End Region

	Friend Sub SetupVoteProbe(ByRef oARMR2Probe As ctlBlockARM2R2Probe, ByVal oDP As CNSDPBase, ByVal dBTEndDate As Date, ByVal oSignals As CVotingSignalsBase, ByVal oSymbol As LandeBex, ByVal nRec As Integer, ByVal nVotedSignal As enuSigSign)

		Dim tARMProbe As CARM2KB.ARM2_KBOutput
		Dim tPeriod As CPeriod

		tPeriod = New CPeriod(oDP.Periodicity, oDP.Compression)
		' Runs from record 0 to nRec with nRec as the probe record, so only the KB output for nRec
		' is collected.
		DoAnalyze(oDP, tPeriod, 0, nRec, False, oSymbol, oSignals, tARMProbe, nRec, dBTEndDate)
		oARMR2Probe.SetupVoteProbe(oDP, oSignals, nRec, tARMProbe, nVotedSignal)

	End Sub

#End Region

End Class
