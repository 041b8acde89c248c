' Defines the abstract base that every strategy building block derives from. Subclasses supply the
' typed MustOverride members for analysis, vote and track clicks, plotting and settings storage,
' and inherit opt-in defaults plus a few stored flags. Calls that arrive through INSStrategyBlock
' land in the private bridge methods, which cast each interface argument to its base class and
' forward it to the typed member. Bridges whose typed target has an oResult parameter pass Nothing
' for it. AddStrategyFinderParameters forwards parameter descriptions through mdelAddParam, which
' nothing in this class assigns, so a subclass must set it before any report is delivered. The
' IOTVBAScriptNotify members report the block's Name, hold an integer ID assigned by the host, and
' provide empty notification handlers.
Option Strict On
Option Explicit On


''' <summary>
''' Base for strategy building blocks. Subclasses supply analysis, voting, plotting and settings
''' storage. The interface bridges below cast interface arguments to the base classes and forward
''' them to the typed overrides.
''' </summary>
Public MustInherit Class CStrategyBlockBase
  Implements INSStrategyBlock, IOTVBAScriptNotify


  ''' <summary>
  ''' AddStrategyFinderParameters reports through this delegate. While it is Nothing, those reports
  ''' are dropped.
  ''' </summary>
  Protected mdelAddParam As DelegateAddStrategyFinderParameter
  ''' <summary>
  ''' Same delegate type that EditSettings and EditSettingsEx receive as an argument. The base never
  ''' reads or assigns this field, so any use of it is up to subclasses.
  ''' </summary>
  Protected mdelAddBlock As DelegateAddStrategyMakerBlock
  ''' <summary>
  ''' Backing field for UniqueID. AddStrategyFinderParameters also copies it into element 1 of every
  ''' reported array, so those reports carry Nothing there until an ID is set.
  ''' </summary>
  Protected msUniqueID As String
  ''' <summary>
  ''' Backs Checked only. It is independent of mbBlockChecked, so setting one flag never changes the
  ''' other.
  ''' </summary>
  Protected mbChecked As Boolean
  ''' <summary>
  ''' The base ChartTemplate property returns a constant empty string and does not read this field.
  ''' </summary>
  Protected msChartTemplate As String
  ''' <summary>
  ''' Dirty reports this value. Nothing in the base sets it, so it stays False unless a subclass
  ''' changes it.
  ''' </summary>
  Protected mbDirty As Boolean
  ''' <summary>
  ''' SettingsDate reports this value. It stays at the default Date value (Date.MinValue) until a
  ''' subclass assigns it.
  ''' </summary>
  Protected mdSettingsDate As Date
  ''' <summary>
  ''' This list is Nothing until a subclass creates one. The base never touches it.
  ''' </summary>
  Protected mcolTimeframes As SortedList
  ''' <summary>
  ''' Stays 0 until the script host assigns an ID through VBAScriptNotifyUniqueID.
  ''' </summary>
  Private mnVBAScriptUniqueID As Integer = 0
  ''' <summary>
  ''' Backing for BlockChecked, False by default.
  ''' </summary>
  Private mbBlockChecked As Boolean
  ''' <summary>
  ''' Backing for BlockReadOnly, False by default.
  ''' </summary>
  Private mbBlockReadOnly As Boolean


  ''' <summary>
  ''' This is the signature mdelAddParam must match. AddStrategyFinderParameters passes its six
  ''' arguments through unchanged, except that it first overwrites asParam(1).
  ''' </summary>
  Public Delegate Sub DelegateAddStrategyFinderParameter(ByVal asParam() As String, ByVal nType As enuFieldType, ByVal bDisplayValues As Boolean, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal fDisplayIncrement As Single)
  ''' <summary>
  ''' Matches the delAddBlock argument that EditSettings and EditSettingsEx receive.
  ''' </summary>
  Public Delegate Sub DelegateAddStrategyMakerBlock(ByVal sUniqueID As String, ByVal sType As String, ByVal bChecked As Boolean, ByVal bFromTemplateFlowChart As Boolean)

  ''' <summary>
  ''' colList is passed by reference value, so any entries an override adds or changes are visible
  ''' to the caller.
  ''' </summary>
  Public MustOverride Sub GetParameterList(ByVal colList As SortedList)

  ''' <summary>
  ''' This method is reached only through the class type. INSStrategyBlock has no bridge to it in
  ''' this class.
  ''' </summary>
  Public MustOverride Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)

  ''' <summary>
  ''' Like SetParameters, this is not forwarded from INSStrategyBlock by any bridge here.
  ''' </summary>
  Public MustOverride Sub SetBlocks(ByVal sBaseStrategy As String, _
                                    ByVal asBaseUniqueID() As String, _
                                    ByVal asStrategy() As String, _
                                    ByVal asUniqueID() As String, _
                                    ByVal nIndex As Integer, _
                                    ByVal bSaveSettings As Boolean)

  ''' <summary>
  ''' Implements the interface member directly, so no cast or bridge sits between the caller and the
  ''' override.
  ''' </summary>
  Public MustOverride ReadOnly Property AcceptsMultipleConnections() As Boolean Implements INSStrategyBlock.AcceptsMultipleConnections


  ''' <summary>
  ''' When this is called through INSStrategyBlock, oResult is Nothing, so overrides must accept a
  ''' missing result object. oVotedSignals is ByRef so that an override may replace it.
  ''' </summary>
  Public MustOverride Sub Analyze(ByVal oDP As CNSDPBase, _
                                  ByVal nPeriodicity As enuPeriodicity, _
                                  ByVal nCompression As Short, _
                                  ByVal lStartRec As Integer, _
                                  ByVal lNumRec As Integer, _
                                  ByVal bOptimize As Boolean, _
                                  ByRef tSettings As TypeAnalyzeSettings, _
                                  ByVal oSymbol As LandeBex, _
                                  ByVal oResult As CVotingResultBase, _
                                  ByRef oVotedSignals As CVotingSignalsBase, _
                                  ByRef anScoreLong() As Short, _
                                  ByRef anScoreShort() As Short)

  ''' <summary>
  ''' Through the interface, oResult is always Nothing here too.
  ''' </summary>
  Public MustOverride Sub ClickTrack(ByVal nButton As Short, _
                                     ByVal nShift As Short, _
                                     ByVal sUniqueId As String, _
                                     ByVal oDP As CNSDPBase, _
                                     ByVal oResult As CVotingResultBase, _
                                     ByVal oSignals As CVotingSignalsBase, _
                                     ByVal nPeriodicity As enuPeriodicity, _
                                     ByVal nCompression As Short, _
                                     ByRef tSettings As TypeAnalyzeSettings, _
                                     ByVal sName As String, _
                                     ByVal nType As enuTrackType)

  ''' <summary>
  ''' When ClickVote2 forwards an interface call, oResult arrives as Nothing, so overrides must
  ''' handle a missing result object.
  ''' </summary>
  Public MustOverride Sub ClickVote(ByVal nButton As Short, _
                                    ByVal nShift As Short, _
                                    ByVal sStrategyId As String, _
                                    ByVal sBlockId As String, _
                                    ByVal oDP As CNSDPBase, _
                                    ByVal oResult As CVotingResultBase, _
                                    ByVal oSignals As CVotingSignalsBase, _
                                    ByRef tSettings As TypeAnalyzeSettings, _
                                    ByVal oSymbol As LandeBex, _
                                    ByVal nPeriodicity As enuPeriodicity, _
                                    ByVal nCompression As Short, _
                                    ByVal lRec As Integer, _
                                    ByVal sStrategyPath As String)

  ''' <summary>
  ''' This and the other members marked Implements without a bridge are called with the interface's
  ''' own arguments unchanged.
  ''' </summary>
  Public MustOverride Sub DeleteSettings(ByVal sPath As String) Implements INSStrategyBlock.DeleteSettings

  Public MustOverride Function Description() As String Implements INSStrategyBlock.Description

  ''' <summary>
  ''' This is the only editing entry point bound to INSStrategyBlock. It receives no parameter
  ''' delegate.
  ''' </summary>
  Public MustOverride Function EditSettings(ByVal sProfileName As String, _
                      ByVal sPath As String, _
                      ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean Implements INSStrategyBlock.EditSettings

  ''' <summary>
  ''' EditSettingsEx also receives a DelegateAddStrategyFinderParameter. It is not bound to the
  ''' interface, so only callers holding the class type reach it.
  ''' </summary>
  Public MustOverride Function EditSettingsEx(ByVal sProfileName As String, _
                      ByVal sPath As String, _
                      ByVal delAddParam As DelegateAddStrategyFinderParameter, _
                      ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

  ''' <summary>
  ''' These three flags are abstract, so each subclass must state whether it provides filters,
  ''' tracks and a vote.
  ''' </summary>
  Public MustOverride ReadOnly Property HasFilters() As Boolean Implements INSStrategyBlock.HasFilters
  Public MustOverride ReadOnly Property HasTracks() As Boolean Implements INSStrategyBlock.HasTracks
  Public MustOverride ReadOnly Property HasVote() As Boolean Implements INSStrategyBlock.HasVote

  ''' <summary>
  ''' Both LoadSettings overloads implement matching INSStrategyBlock overloads directly. Callers
  ''' may use either one.
  ''' </summary>
  Public MustOverride Sub LoadSettings(ByVal sStrategyPath As String, _
                       ByVal sProfilePath As String, _
                       ByVal sResultsPath As String, _
                       ByVal sStrategyPassWord As String) Implements INSStrategyBlock.LoadSettings

  ''' <summary>
  ''' This marks the DAO/OleDb overload as not CLS-compliant, which suppresses compliance checks for
  ''' this member.
  ''' </summary>
  <System.CLSCompliant(False)> _
  Public MustOverride Sub LoadSettings(ByVal sStrategyPath As String, _
                       ByVal sProfilePath As String, _
                       ByVal sResultsPath As String, _
                       ByVal sStrategyPassWord As String, _
                       ByVal oDB As DAO.Database, _
                       ByVal oADOConn As System.Data.OleDb.OleDbConnection) Implements INSStrategyBlock.LoadSettings

  ''' <summary>
  ''' Like Description and Name, this implements the interface member with no bridge.
  ''' </summary>
  Public MustOverride Function LongDescription() As String Implements INSStrategyBlock.LongDescription

  ''' <summary>
  ''' VBAScriptNotifyName returns this by default, so script notification depends on it as well.
  ''' </summary>
  Public MustOverride Function Name() As String Implements INSStrategyBlock.Name

  ''' <summary>
  ''' Through Plot2, oResult is Nothing, and oPlot must already be a CSystemPlotExBase, or the cast
  ''' throws before this runs.
  ''' </summary>
  Public MustOverride Sub Plot(ByVal sUniqueId As String, _
                               ByVal sName As String, _
                               ByVal oDP As CNSDPBase, _
                               ByVal nPeriodicity As enuPeriodicity, _
                               ByVal nCompression As Short, _
                               ByVal lStartRec As Integer, _
                               ByVal lNumRec As Integer, _
                               ByVal oSymbol As LandeBex, _
                               ByVal oResult As CVotingResultBase, _
                               ByVal oSignals As CVotingSignalsBase, _
                               ByVal oPlot As CSystemPlotExBase, _
                               ByVal oDisplaySettings As INSDisplaySettings, _
                               ByRef tSettings As TypeAnalyzeSettings)

  ''' <summary>
  ''' Implemented directly against INSStrategyBlock.SaveSettings.
  ''' </summary>
  Public MustOverride Sub SaveSettings(ByVal sPath As String, _
                                       ByVal bReSave As Boolean) Implements INSStrategyBlock.SaveSettings
  ''' <summary>
  ''' The arrays are ByRef, and SetTimeFrames2 passes its own ByRef parameters straight through. An
  ''' array that an override replaces therefore reaches the interface caller.
  ''' </summary>
  Public MustOverride Sub SetTimeFrames(ByVal nNumPCs As Short, _
                                        ByRef anPeriodicity() As enuPeriodicity, _
                                        ByRef anCompression() As Short)

  ''' <summary>
  ''' The defaults below make a block opt in. By default it is not allowed as the last block, uses
  ''' no options and is excluded from optimization until it overrides these.
  ''' </summary>
  Public Overridable ReadOnly Property AllowedAsLastBlock() As Boolean
    Get
      ' Subclasses that may end a strategy must override this to return True.
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Overridable, so a subclass may compute read-only state instead of using the stored flag.
  ''' </summary>
  Public Overridable Property BlockReadOnly() As Boolean Implements INSStrategyBlock.BlockReadOnly
    Get
      Return mbBlockReadOnly
    End Get
    Set(ByVal value As Boolean)
      mbBlockReadOnly = value
    End Set
  End Property

  ''' <summary>
  ''' The interface form reaches this through GetParametersOfRightClickedItem1, which passes Nothing
  ''' for oResults.
  ''' </summary>
  Public Overridable Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, _
                                            ByVal sName As String, ByVal nPeriodicity As enuPeriodicity, _
                                            ByVal nCompression As Short, ByVal oResults As CVotingResultBase, _
                                            ByVal oSignals As CVotingSignalsBase, _
                                            ByVal bSystem As Boolean, _
                                            ByRef tSettings As TypeAnalyzeSettings, _
                                            ByRef bValidParams As Boolean) As Single()
    ' The default returns no array and leaves bValidParams at whatever value the caller passed in.
    Return Nothing
  End Function

  ''' <summary>
  ''' This default keeps options off until a subclass overrides it.
  ''' </summary>
  Public Overridable Function UsesOptions() As Boolean Implements INSStrategyBlock.UsesOptions
    Return (False)
  End Function

  ''' <summary>
  ''' Unlike the other defaults, this one is True.
  ''' </summary>
  Public Overridable Function MechanicalExits() As Boolean Implements INSStrategyBlock.MechanicalExits
    Return True
  End Function

  ''' <summary>
  ''' Returns True, which keeps the block excluded from optimization until overridden.
  ''' </summary>
  Public Overridable Function NoOptimization() As Boolean Implements INSStrategyBlock.NoOptimization
    Return (True)
  End Function

  ''' <summary>
  ''' Overridable, and the getter and setter work only on msUniqueID. That same field is what
  ''' AddStrategyFinderParameters stamps into its reports.
  ''' </summary>
  Public Overridable Property UniqueID() As String Implements INSStrategyBlock.UniqueID
    Get
      Return msUniqueID
    End Get
    Set(ByVal Value As String)
      msUniqueID = Value
    End Set
  End Property

  ''' <summary>
  ''' Returning enuAITrainNone marks the block as not trainable unless a subclass overrides this.
  ''' </summary>
  Public Overridable ReadOnly Property Trainable() As enuAITrain Implements INSStrategyBlock.Trainable
    Get
      Return enuAITrain.enuAITrainNone
    End Get
  End Property

  ''' <summary>
  ''' Also returns enuAITrainNone by default, independently of Trainable.
  ''' </summary>
  Public Overridable ReadOnly Property GloballyOptimizable() As enuAITrain Implements INSStrategyBlock.GloballyOptimizable
    Get
      Return enuAITrain.enuAITrainNone
    End Get
  End Property


  ''' <summary>
  ''' Read-only here. Only code with access to mbDirty can change what it reports.
  ''' </summary>
  Public Overridable ReadOnly Property Dirty() As Boolean Implements INSStrategyBlock.Dirty
    Get
      Return mbDirty
    End Get
  End Property

  ''' <summary>
  ''' Reports mdSettingsDate as stored, with no conversion.
  ''' </summary>
  Public Overridable ReadOnly Property SettingsDate() As Date Implements INSStrategyBlock.SettingsDate
    Get
      Return mdSettingsDate
    End Get
  End Property

  ''' <summary>
  ''' Symbol, Timeframe, Setup and ChartTemplate all return fixed empty or zero values unless
  ''' overridden.
  ''' </summary>
  Public Overridable ReadOnly Property Symbol() As String Implements INSStrategyBlock.Symbol
    Get
      Return ""
    End Get
  End Property

  Public Overridable ReadOnly Property Timeframe() As Integer Implements INSStrategyBlock.Timeframe
    Get
      Return 0
    End Get
  End Property

  Public Overridable ReadOnly Property Setup() As String Implements INSStrategyBlock.Setup
    Get
      Return ""
    End Get
  End Property

  Public Overridable ReadOnly Property ChartTemplate() As String Implements INSStrategyBlock.ChartTemplate
    Get
      Return ""
    End Get
  End Property

  ''' <summary>
  ''' Checked and BlockChecked are stored separately. Only BlockChecked is exposed through
  ''' INSStrategyBlock.
  ''' </summary>
  Public Overridable Property Checked() As Boolean
    Get
      Return mbChecked
    End Get
    Set(value As Boolean)
      mbChecked = value
    End Set
  End Property

  ''' <summary>
  ''' This is the flag exposed through INSStrategyBlock. It is stored in mbBlockChecked, apart from
  ''' Checked.
  ''' </summary>
  Public Overridable Property BlockChecked() As Boolean Implements INSStrategyBlock.BlockChecked
    Get
      Return mbBlockChecked
    End Get
    Set(ByVal value As Boolean)
      mbBlockChecked = value
    End Set
  End Property

  ''' <summary>
  ''' When this is called through the interface, oResult is Nothing.
  ''' </summary>
  Public Overridable Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
    'does nothing by default.  Override and return stop info for strategy.

  End Sub


  ''' <summary>
  ''' Returning False means there are no details. The ByRef outputs keep whatever values the caller
  ''' passed in.
  ''' </summary>
  Public Overridable Function CurrentOrderDetails(ByVal oDP As CNSDPBase, _
                                                  ByVal oSignals As CVotingSignalsBase, _
                                                  ByVal nPeriodicity As enuPeriodicity, _
                                                  ByVal nCompression As Short, _
                                                  ByRef dSignalDate As Date, _
                                                  ByRef dEntryDate As Date, _
                                                  ByRef nAdvisor As Integer, _
                                                  ByRef sClosestStop As String, _
                                                  ByRef fClosestStopLevel As Single, _
                                                  ByRef sChartTemplate As String) As Boolean
    ' Because it returns False, the ByRef outputs are never written.
    Return False
  End Function

  ''' <summary>
  ''' This and the other empty overridable subs below are no-op hooks. Calling them on a block that
  ''' does not override them has no effect.
  ''' </summary>
  Public Overridable Sub DeleteSymbolResults(ByVal sSymbol As String, _
                                  ByVal sCountry As String, _
                                  ByVal sExchange As String, _
                                  ByVal nSymbolType As enuSymbolType)
  End Sub
  Public Overridable Sub DeleteResultsNotInFL(ByVal sProfilePath As String)
  End Sub
  Public Overridable Sub DeleteResultsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, _
                  ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
  End Sub

  ''' <summary>
  ''' This and AcquireResultsDatabase are both empty by default, so the base imposes no pairing or
  ''' order between them.
  ''' </summary>
  Public Overridable Sub ReleaseResultsDatabase()
  End Sub
  Public Overridable Sub AcquireResultsDatabase(ByVal sResultsDB As String)
  End Sub

  ''' <summary>
  ''' An empty default, so calling this is harmless on blocks without a cache override.
  ''' </summary>
  Public Overridable Sub ResetCache()
  End Sub

  ''' <summary>
  ''' An empty default, so colList is left unchanged unless overridden.
  ''' </summary>
  Public Overridable Sub PruneAI(ByVal colList As SortedList)
  End Sub

  ''' <summary>
  ''' Protected, so instances are created only through subclass constructors.
  ''' </summary>
  Protected Sub New()

  End Sub

  ''' <summary>
  ''' Reports one parameter to whoever registered mdelAddParam. asParam must have at least two
  ''' elements, because element 1 is overwritten with this block's unique ID. Arrays are references,
  ''' so the caller's array is changed as well.
  ''' </summary>
  Public Sub AddStrategyFinderParameters(ByVal asParam() As String, _
                                                ByVal nType As enuFieldType, _
                                                ByVal bDisplayValues As Boolean, _
                                                ByVal fDisplayMin As Single, _
                                                ByVal fDisplayMax As Single, _
                                                ByVal fDisplayIncrement As Single)

    ' Returning here happens before asParam is touched, so without a delegate the caller's array
    ' stays unchanged.
    If mdelAddParam Is Nothing Then
      Return
    End If

    ' For example, a two-element array {"A","B"} is passed on as {"A", msUniqueID}. A one-element
    ' array throws IndexOutOfRangeException, and a Nothing array throws NullReferenceException.
    asParam(1) = msUniqueID
    mdelAddParam.Invoke(asParam, nType, bDisplayValues, fDisplayMin, fDisplayMax, fDisplayIncrement)
  End Sub

#Region " INSStrategyBlock "

  ''' <summary>
  ''' oDP must be a CNSDPBase, and oVotedSignals must be Nothing or a CVotingSignalsBase. Any other
  ''' type throws InvalidCastException before the typed Analyze runs.
  ''' </summary>
  Private Sub Analyze2(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByRef oVotedSignals As INSVotingSignals, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short) Implements INSStrategyBlock.Analyze
    ' The typed override takes the signals ByRef as the base type, so they pass through a local
    ' and are copied back. A replacement made by the override therefore reaches the interface
    ' caller.
    Dim oVVotedSignals As CVotingSignalsBase = DirectCast(oVotedSignals, CVotingSignalsBase)

    ' oResult is passed as Nothing because the interface has no result argument.
    Me.Analyze(DirectCast(oDP, CNSDPBase), nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, Nothing, oVVotedSignals, anScoreLong, anScoreShort)

    oVotedSignals = oVVotedSignals
  End Sub

  Private Sub ClickTrack1(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType) Implements INSStrategyBlock.ClickTrack
    ' Every bridge here follows the same rule. DirectCast of Nothing yields Nothing, while an
    ' object of any other type throws InvalidCastException.
    ClickTrack(nButton, nShift, sUniqueId, DirectCast(oDP, CNSDPBase), Nothing, DirectCast(oSignals, CVotingSignalsBase), nPeriodicity, nCompression, tSettings, sName, nType)
  End Sub

  ''' <summary>
  ''' The interface form has no result argument, so Nothing is passed. bValidParams and tSettings
  ''' are ByRef all the way through, so values an override assigns reach the interface caller.
  ''' </summary>
  Private Function GetParametersOfRightClickedItem1(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single() Implements INSStrategyBlock.GetParametersOfRightClickedItem
    Return Me.GetParametersOfRightClickedItem(sUniqueId, sName, nPeriodicity, nCompression, Nothing, DirectCast(oSignals, CVotingSignalsBase), bSystem, tSettings, bValidParams)
  End Function

  ''' <summary>
  ''' The interface ClickVote has no result argument, so the typed override receives Nothing for
  ''' oResult, while oDP and oSignals are cast.
  ''' </summary>
  Private Sub ClickVote2(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyId As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String) Implements INSStrategyBlock.ClickVote
    Me.ClickVote(nButton, nShift, sStrategyId, sBlockId, DirectCast(oDP, CNSDPBase), Nothing, DirectCast(oSignals, CVotingSignalsBase), tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
  End Sub

  ''' <summary>
  ''' No cast is needed, because the parameter types already match. The ByRef arrays go straight
  ''' through.
  ''' </summary>
  Private Sub SetTimeFrames2(ByVal nNumPCs As Short, ByRef anSAPeriodicity() As enuPeriodicity, ByRef anSACompression() As Short) Implements INSStrategyBlock.SetTimeFrames
    Me.SetTimeFrames(nNumPCs, anSAPeriodicity, anSACompression)
  End Sub

  ''' <summary>
  ''' This makes three casts: the data provider, the signals and the plot object. A wrong type in
  ''' any of them throws before Plot runs.
  ''' </summary>
  Private Sub Plot2(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oSignals As INSVotingSignals, ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings) Implements INSStrategyBlock.Plot
    Plot(sUniqueId, sName, DirectCast(oDP, CNSDPBase), nPeriodicity, nCompression, lStartRec, lNumRec, oSymbol, Nothing, _
                        DirectCast(oSignals, CVotingSignalsBase), DirectCast(oPlot, CSystemPlotExBase), oDisplaySettings, tSettings)
  End Sub

  Private Sub GetCurrentStops1(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo) Implements INSStrategyBlock.GetCurrentStops
    ' The stop info must be a CStopInfoBase, or the cast throws before GetCurrentStops runs.
    GetCurrentStops(sUniqueId, DirectCast(oDP, CNSDPBase), DirectCast(oSignals, CVotingSignalsBase), Nothing, tSettings, DirectCast(oStopInfo, CStopInfoBase))
  End Sub

  ''' <summary>
  ''' Unlike the other bridges, the typed target has no result parameter, so nothing is passed as
  ''' Nothing. The ByRef outputs are handed straight through.
  ''' </summary>
  Private Function CurrentOrderDetails1(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean Implements INSStrategyBlock.CurrentOrderDetails
    Return CurrentOrderDetails(DirectCast(oDP, CNSDPBase), DirectCast(oSignals, CVotingSignalsBase), nPeriodicity, nCompression, dSignalDate, dEntryDate, nAdvisor, sClosestStop, fClosestStopLevel, sChartTemplate)
  End Function


#End Region


#Region " IOTVBAScriptNotify "

  Public Overridable ReadOnly Property VBAScriptNotifyName() As String Implements IOTVBAScriptNotify.VBAScriptNotifyName
    Get
      ' This calls the MustOverride Name, so the subclass's name must be available whenever script
      ' notification asks for it.
      Return Name()
    End Get
  End Property

  ''' <summary>
  ''' Not overridable, unlike the name and priority. The value is whatever the host last assigned,
  ''' or 0.
  ''' </summary>
  Public Property VBAScriptNotifyUniqueID() As Integer Implements IOTVBAScriptNotify.VBAScriptNotifyUniqueID
    Get
      Return mnVBAScriptUniqueID
    End Get
    Set(ByVal value As Integer)
      mnVBAScriptUniqueID = value
    End Set
  End Property

  ''' <summary>
  ''' Every block reports medium priority unless a subclass overrides this.
  ''' </summary>
  Public Overridable ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority Implements IOTVBAScriptNotify.VBAScriptNotifyPriority
    Get
      Return enumNotifyPriority.enuMedium
    End Get
  End Property

  ''' <summary>
  ''' The script notifications do nothing by default. Override them to react to changed or deleted
  ''' scripts.
  ''' </summary>
  Public Overridable Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String) Implements IOTVBAScriptNotify.VBAScriptDeleted
  End Sub

  ''' <summary>
  ''' The arrays are ByRef, so an override could replace them. The default leaves them untouched.
  ''' </summary>
  Public Overridable Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String) Implements IOTVBAScriptNotify.VBAScriptChanged
  End Sub

  ''' <summary>
  ''' Empty by default. An override can use it to act once after VBAScriptChanged calls.
  ''' </summary>
  Public Overridable Sub VBAScriptChangedFinalCall() Implements IOTVBAScriptNotify.VBAScriptChangedFinalCall
  End Sub

  ''' <summary>
  ''' Empty by default, so updated delegates have no effect on a block that does not override this.
  ''' </summary>
  Public Overridable Sub DelegatesUpdated(nCompileType As enuVBACompileProject) Implements IOTVBAScriptNotify.DelegatesUpdated
  End Sub

#End Region


End Class
