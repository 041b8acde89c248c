' Defines the contract for one block of a strategy design. It saves, loads, edits and deletes the
' block's settings against a database path, and it votes, tracks, plots and reports stops and
' order details from a data provider. Calls carry periodicity and compression alongside record
' ranges, so one block serves several timeframes. Results flow back through INSVotingSignals and
' ByRef score arrays. TypeAnalyzeSettings is passed ByRef to the analysis, click, plot and stop
' calls, so a block can change the caller's copy.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.Guid("ACE3AFEF-1485-44C8-94C0-6FB0C755580B")> _
Public Interface INSStrategyBlock
  'Load the settigns entered by the user from database
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
    ''' <summary>
    ''' Overload that also receives a DAO database and an OleDb connection object beside the three
    ''' paths and the password.
    ''' </summary>
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDb.OleDbConnection)
    'Save the settings in database specified
    Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
    'Edit the settings entered for this block
    Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
    'Delete the settings for this block from design
    Sub DeleteSettings(ByVal sPath As String)
  'Gets the block description
  Function Name() As String
    'Description()
    Function Description() As String
    'LongDescription
    Function LongDescription() As String
    'HasVote
    ReadOnly Property HasVote() As Boolean
    'HasTracks
    ReadOnly Property HasTracks() As Boolean
    'HasFilters
    ReadOnly Property HasFilters() As Boolean
  'AcceptsMultipleConnections()
  ReadOnly Property AcceptsMultipleConnections() As Boolean
  'UniqueID()
  Property UniqueID() As String
  'Symbol()
  ReadOnly Property Symbol() As String
  'Timeframe()
  ReadOnly Property Timeframe() As Integer
  'Dirty()
  ReadOnly Property Dirty() As Boolean
  'SettingsDate()
  ReadOnly Property SettingsDate() As Date
    'Trainable()
    ReadOnly Property Trainable() As enuAITrain
    ''' <summary>
    ''' Both arrays are ByRef and arrive with the count nNumPCs, in the same periodicity and
    ''' compression terms the other calls take one at a time.
    ''' </summary>
    Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
  'Analyze()
    Sub Analyze(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByRef oVotedSignals As INSVotingSignals, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
  'ClickVote() 
  Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
  ''' <summary>
  ''' Unlike ClickVote, this is addressed by unique ID, track name and enuTrackType, and takes no
  ''' record number, symbol or strategy path.
  ''' </summary>
  Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
  'Plot()
    Sub Plot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oSignals As INSVotingSignals, ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
  'GetCurrentStops. Make sure PriceBand.Top and PriceBand.Bottom are set if needed, otherwise stops will be off
  Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo)
  'GetParametersOfRightClickedItem()
  Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()

  ''' <summary>
  ''' Uses the same enuAITrain type as Trainable, so both answers are read on one scale.
  ''' </summary>
  ReadOnly Property GloballyOptimizable As enuAITrain

	''' <summary>
	''' Reports the order through ByRef outputs (signal and entry dates, advisor number, closest
	''' stop name and level, and chart template) alongside the Boolean result.
	''' </summary>
	Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
    
    ''' <summary>
    ''' These capabilities are Boolean functions rather than properties, so each read is a method
    ''' call.
    ''' </summary>
    Function MechanicalExits() As Boolean
    Function NoOptimization() As Boolean
	  Function UsesOptions() As Boolean
    ''' <summary>
    ''' BlockReadOnly and BlockChecked are read-write, while most of the block's other state is
    ''' read-only.
    ''' </summary>
    Property BlockReadOnly() As Boolean
    ReadOnly Property Setup() As String
    ReadOnly Property ChartTemplate() As String
    Property BlockChecked() As Boolean

	End Interface
