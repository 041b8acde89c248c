' Combines a voting block and an advisor-filtering block into one strategy block, forwarding most
' calls to both inner blocks, usually the voting block first. The filter takes its vote method and
' tolerance from the voting block, so SynchronizeVoteProperties runs after deserialization,
' loading, saving and a confirmed edit to keep the two in step. Dirty state and settings date are
' merged from both children, while description, connections and the track, vote and filter
' capabilities come from the voting block alone. Serialization stores both children and the unique
' ID under fixed keys.
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports VB = Microsoft.VisualBasic
Imports PelviLix.modSignals
Imports CallaRo
Imports System.Collections
Imports System.Data.OleDb

<Serializable()> Public Class CBlockClassicOTVoting
	Inherits CStrategyBlockBase
	Implements ISerializable

	''' <summary>
	''' Typed as the base class, but every constructor gives it a CBlockVoting, and the casts in
	''' SynchronizeVoteProperties, EditSettingsEx and DoVoteProbe depend on that.
	''' </summary>
	Private moVote As CStrategyBlockBase
	''' <summary>
	''' Typed as the base class, but every constructor gives it a CBlockAdvisorFiltering, which the
	''' later casts to that type depend on.
	''' </summary>
	Private moAdvisorFilter As CStrategyBlockBase

	Public Sub New()
		moVote = New CBlockVoting
		moAdvisorFilter = New CBlockAdvisorFiltering
	End Sub

	<SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
	Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
		' The keys "moVote", "moAdvisorFilter" and "msUniqueID" must match the ones read in the deserialization
		' constructor, or stored blocks will no longer load.
		oData.AddValue("moVote", moVote, GetType(CBlockVoting))
		oData.AddValue("moAdvisorFilter", moAdvisorFilter, GetType(CBlockAdvisorFiltering))
		' The ID is written from the field; on load it goes back through the UniqueID setter,
		' which also pushes it into both children.
		oData.AddValue("msUniqueID", msUniqueID)
	End Sub

	''' <summary>
	''' Runs instead of New() during deserialization, so the children exist only once they are read
	''' from the stream.
	''' </summary>
	Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
		moVote = CType(oData.GetValue("moVote", GetType(CBlockVoting)), CBlockVoting)
		moAdvisorFilter = CType(oData.GetValue("moAdvisorFilter", GetType(CBlockAdvisorFiltering)), CBlockAdvisorFiltering)
		' Must come after both children are restored, because the UniqueID setter writes the ID
		' into each child.
		UniqueID = oData.GetString("msUniqueID")
		' Re-applies the voting block's vote method and tolerance to the filter, whatever the
		' filter's stored copy held.
		SynchronizeVoteProperties()
	End Sub

	Public Overloads Overrides Function Name() As String
		Return "Vote"
	End Function

	''' <summary>
	''' Setting the ID gives both children the same ID as this block; the getter reads only this
	''' block's own field.
	''' </summary>
	Public Overrides Property UniqueID As String
		Get
			Return msUniqueID
		End Get
		Set(value As String)
			msUniqueID = value
			moVote.UniqueID = value
			moAdvisorFilter.UniqueID = value
		End Set
	End Property

	''' <summary>
	''' Falls back to the localized "Classic OT" text only when the voting child is Nothing.
	''' </summary>
	Public Overloads Overrides Function Description() As String
		If moVote IsNot Nothing Then
			Return moVote.Description
		Else
			Return modLocalize.TL("Classic OT")
		End If
	End Function

	Public Overloads Overrides Function LongDescription() As String
		Return modLocalize.TL("Vote arrays of signals and generates a voteline. Then filter the signals using the advisor ratings and specific cutoff values.")
	End Function

	Public Overrides ReadOnly Property Symbol() As String
		Get
			Return ""
		End Get
	End Property

	Public Overrides ReadOnly Property Timeframe As Integer
		Get
			Return 0
		End Get
	End Property

	Public Overrides ReadOnly Property AcceptsMultipleConnections As Boolean
		Get
			Return moVote.AcceptsMultipleConnections
		End Get
	End Property

	Public Overrides ReadOnly Property HasTracks() As Boolean
		Get
			Return moVote.HasTracks
		End Get
	End Property

	Public Overrides ReadOnly Property HasVote() As Boolean
		Get
			Return moVote.HasVote
		End Get
	End Property

	Public Overrides ReadOnly Property HasFilters() As Boolean
		Get
			Return moVote.HasFilters
		End Get
	End Property

	''' <summary>
	''' True if either child has unsaved changes; VB's Or evaluates both sides.
	''' </summary>
	Public Overrides ReadOnly Property Dirty() As Boolean
		Get
			Return moVote.Dirty Or moAdvisorFilter.Dirty
		End Get
	End Property

	Public Overrides ReadOnly Property SettingsDate() As Date
		Get
			' Compares the two dates as OLE Automation numbers and returns whichever child's
			' settings date is later.
			Return Date.FromOADate(Math.Max(moVote.SettingsDate.ToOADate(), moAdvisorFilter.SettingsDate.ToOADate()))
		End Get
	End Property

	''' <summary>
	''' Same load with no DAO database and no OleDb connection.
	''' </summary>
	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, sProfilePath As String, sResultsPath As String, ByVal sStrategyPassWord As String)
		LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
	End Sub

	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, sProfilePath As String, sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection)
		moVote.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
		moAdvisorFilter.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
		' Syncing after both loads means the filter's vote method and tolerance follow the voting
		' block's loaded values, overriding what the filter loaded for them.
		SynchronizeVoteProperties()
	End Sub

	Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
		moVote.SaveSettings(sPath, bReSave)
		moAdvisorFilter.SaveSettings(sPath, bReSave)
		SynchronizeVoteProperties()
	End Sub

	''' <summary>
	''' Copies VoteMethod and Tolerance one way only, from voting to filtering; the filter's own
	''' values for these two are overwritten each time.
	''' </summary>
	Private Sub SynchronizeVoteProperties()
		Dim oCBlockVoting = CType(moVote, CBlockVoting)
		Dim oCBlockAdvisorFiltering = CType(moAdvisorFilter, CBlockAdvisorFiltering)
		oCBlockAdvisorFiltering.VoteMethod = oCBlockVoting.VoteMethod
		oCBlockAdvisorFiltering.Tolerance = oCBlockVoting.Tolerance
	End Sub

	Public Overrides Sub DeleteSettings(ByVal sPath As String)
		moVote.DeleteSettings(sPath)
		moAdvisorFilter.DeleteSettings(sPath)
	End Sub

	''' <summary>
	''' Opens the dialog with no parameter delegate, so it runs in normal edit mode with OK and
	''' Cancel.
	''' </summary>
	Public Overloads Overrides Function EditSettings(sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
		Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
	End Function

	Public Overrides Function EditSettingsEx(sProfileName As String, ByVal sPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
		Dim oCBlockVoting = CType(moVote, CBlockVoting)
		Dim oCBlockAdvisorFiltering = CType(moAdvisorFilter, CBlockAdvisorFiltering)

		' When the user lacks Strategy Wizard 3 rights and the call is for picking parameters, a
		' message is shown and False returned without opening the dialog; plain editing goes on
		' either way.
		If Not modMain.goSecurity.AuthorizedStrategyWizard3() Then
			If delAddParam IsNot Nothing Then
				MsgBox(modLocalize.TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, modLocalize.TL("Strategy Wizard"))
				Return False
			End If
		End If

		Dim oFormClassicOTVoting As New frmBlockClassicOTVoting()
		oFormClassicOTVoting.BlockReadOnly = BlockReadOnly

		' Stored in the base class field for AddStrategyFinderParameters to use while the dialog
		' is open.
		mdelAddParam = delAddParam
		If mdelAddParam IsNot Nothing Then
			Dim delAddParam2 As New CStrategyBlockBase.DelegateAddStrategyFinderParameter(AddressOf AddStrategyFinderParameters)
		End If

		' Parameter-picking mode: OK becomes Close, Cancel is hidden, and both child editors get a
		' delegate that routes picks through this block.
		If delAddParam IsNot Nothing Then
			oFormClassicOTVoting.cmdOK.Text = modLocalize.TL("&Close")
			oFormClassicOTVoting.cmdCancel.Visible = False
			oCBlockVoting.InitUI(oFormClassicOTVoting.ctlBlockVoting1, False, True, False, New CStrategyBlockBase.DelegateAddStrategyFinderParameter(AddressOf AddStrategyFinderParameters))
			oCBlockAdvisorFiltering.InitUI(oFormClassicOTVoting.ctlAdvisorFiltering1, New CStrategyBlockBase.DelegateAddStrategyFinderParameter(AddressOf AddStrategyFinderParameters))
		Else
			oCBlockVoting.InitUI(oFormClassicOTVoting.ctlBlockVoting1, False, True, False, Nothing)
			oCBlockAdvisorFiltering.InitUI(oFormClassicOTVoting.ctlAdvisorFiltering1, Nothing)
		End If

		EditSettingsEx = (oFormClassicOTVoting.ShowDialog() = System.Windows.Forms.DialogResult.OK)

		' Values are read back from the controls only when the dialog ends with OK, then synced so
		' the filter takes up any edited vote method or tolerance.
		If EditSettingsEx Then
			oCBlockVoting.GetValuesFromUI(oFormClassicOTVoting.ctlBlockVoting1)
			oCBlockAdvisorFiltering.GetValuesFromUI(oFormClassicOTVoting.ctlAdvisorFiltering1)
			SynchronizeVoteProperties()
		End If

		' Disposed whether or not the edit was confirmed.
		oFormClassicOTVoting.Dispose()
	End Function

	Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
		moVote.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
		moAdvisorFilter.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
	End Sub

	Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
		moVote.GetParameterList(colList)
		moAdvisorFilter.GetParameterList(colList)
	End Sub

	Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)
		moVote.SetParameters(colList, bResetTraining)
		moAdvisorFilter.SetParameters(colList, bResetTraining)
	End Sub

	''' <summary>
	''' Both children get False for saving, so neither writes on its own; this block then saves once
	''' for both. The filter is updated before the voting block.
	''' </summary>
	Public Overrides Sub SetBlocks(sBaseStrategy As String, asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
		moAdvisorFilter.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, nIndex, False)
		moVote.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, nIndex, False)

		If bSaveSettings Then
			' The settings file is the base strategy name with an .ots extension, in the
			' Strategies folder under the user application path.
			Dim sPath = PelviLix.modAppUtils.UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"

			' Deleting and then resaving through this block's own methods clears and rewrites both
			' children's settings, followed by a sync.
			DeleteSettings(sPath)
			SaveSettings(sPath, True)
		End If
	End Sub

	' Drawing
	Public Overrides Sub Plot(sUniqueID As String, sName As String, oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, nStartRec As Integer, nNumRec As Integer, oSymbol As LandeBex, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
		' Both children draw onto the same plot, the voting block first so the filter's drawing
		' goes on top of it.
		moVote.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
		moAdvisorFilter.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
	End Sub

	''' <summary>
	''' Button 1 with no shift runs DoAssistant, button 1 with shift value 1 opens the vote probe,
	''' and any other combination does nothing.
	''' </summary>
	Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
		If nButton = 1 And nShift = 0 Then
			DoAssistant()
		ElseIf nButton = 1 And nShift = 1 Then
			DoVoteProbe(oSignals, oResult, oDP, lRec, tSettings)
		End If
	End Sub

	''' <summary>
	''' Only the voting block handles track clicks; the filter never sees them.
	''' </summary>
	Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, oDP As CNSDPBase, oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
		moVote.ClickTrack(nButton, nShift, sUniqueID, oDP, oResult, oSignals, nPeriodicity, nCompression, tSettings, sName, nType)
	End Sub

	' Analysis
	Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
		' The voting block runs first so the filter works on the signals and long/short scores it
		' produced; these are passed by reference, so anything the voting block assigns reaches
		' the filter.
		moVote.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
		moAdvisorFilter.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
	End Sub

	''' <summary>
	''' Whether optimization is skipped is decided by the filter block alone.
	''' </summary>
	Public Overrides Function NoOptimization() As Boolean
		Return moAdvisorFilter.NoOptimization
	End Function

	Private Sub DoAssistant()

	End Sub

	Private Sub DoVoteProbe(ByVal oSignals As CVotingSignalsBase, oResult As CVotingResultBase, oDP As CNSDPBase, nRec As Integer, ByVal tSettings As TypeAnalyzeSettings)
		' Records outside 0 to NumRec - 1 are ignored; with NumRec = 100, record 99 is probed and
		' record 100 exits.
		If nRec > oDP.NumRec - 1 Or nRec < 0 Then Exit Sub

		Dim oCtlBlockVotingProbe As ctlBlockVotingProbe
		Dim oCtlBlockAdvisorFilteringProbe As ctlBlockAdvisorFilteringProbe
		Dim oFormClassicOTVotingProbe = New frmBlockClassicOTVotingProbe(oCtlBlockVotingProbe, oCtlBlockAdvisorFilteringProbe)

		Dim oCBlockVoting = CType(moVote, CBlockVoting)
		Dim oCBlockAdvisorFiltering = CType(moAdvisorFilter, CBlockAdvisorFiltering)
		Dim TradingDir As enuSigSign

		' The voting probe setup is given the same signals, data and record as the filter probe,
		' so both panels show the same bar.
		oCBlockVoting.SetupVoteProbe(oCtlBlockVotingProbe, oSignals, oDP, nRec, TradingDir)
		oCBlockAdvisorFiltering.SetupVoteProbe(oCtlBlockAdvisorFilteringProbe, oSignals, oResult, oDP, nRec, tSettings)

		' Modal; the form is disposed as soon as the user closes it.
		oFormClassicOTVotingProbe.ShowDialog()
		oFormClassicOTVotingProbe.Dispose()
	End Sub

	''' <summary>
	''' Reads the cutoff straight from the filter child; Friend keeps it within this assembly.
	''' </summary>
	Friend Function AdvisorCutOff() As Single
		Return CType(moAdvisorFilter, CBlockAdvisorFiltering).AdvisorCutOff
	End Function
End Class
