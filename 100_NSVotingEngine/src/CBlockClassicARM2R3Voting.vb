' Combines a voting block and an ARM2 Release 3 filter block into one strategy block that the
' engine handles as a single unit. Most calls are forwarded to both children, the voting child
' first and the ARM2R3 child second, so the filter always acts on the output of the vote.
' SynchronizeVoteProperties copies the vote tolerance into the filter and forces the vote method
' to enuAny, and it reruns after deserialization, loading, saving and a confirmed edit. Dispose
' and the editor's Terminate call release what the children hold. Option Strict Off here permits
' implicit narrowing conversions and late binding throughout the file.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports dao
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports PelviLix
Imports NSVotingEngineResource
''' <summary>
''' Serialized through a custom ISerializable pair, so only the two children and the unique ID are
''' written. It also implements IDisposable so that the children can be released.
''' </summary>
<Serializable()> _
Public Class CBlockClassicARM2R3Voting
    Inherits CStrategyBlockBase
    Implements IDisposable, Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Typed as the base class but always created or deserialized as CBlockVoting; the casts in
    ''' SynchronizeVoteProperties, EditSettingsEx and DoVoteProbe depend on that.
    ''' </summary>
    Private moVote As CStrategyBlockBase    'CBlockVoting
    ''' <summary>
    ''' Always holds a CBlockARM2R3, the second child in every forwarded call.
    ''' </summary>
    Private moARM2R3 As CStrategyBlockBase  'CBlockARM2R3

    ''' <summary>
    ''' New blocks start with default children and are not synchronized until settings are loaded,
    ''' saved or edited.
    ''' </summary>
    Public Sub New()
        moVote = New CBlockVoting
        moARM2R3 = New CBlockARM2R3
    End Sub

    ''' <summary>
    ''' Deserialization constructor; its keys and declared types must match those written by
    ''' GetObjectData.
    ''' </summary>
    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, _
                      ByVal oContext As System.Runtime.Serialization.StreamingContext)
        moVote = CType(oData.GetValue("moVote", GetType(CBlockVoting)), CBlockVoting)
        moARM2R3 = CType(oData.GetValue("moARM2R3", GetType(CBlockARM2R3)), CBlockARM2R3)
        ' Goes through the UniqueID property, so both restored children receive the parent's ID.
        UniqueID = oData.GetString("msUniqueID")
        ' Runs last, because it casts both children and reads the vote tolerance.
        SynchronizeVoteProperties()
    End Sub

    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, _
                      ByVal oContext As System.Runtime.Serialization.StreamingContext)
        ' Fixed keys and declared types; renaming any key stops stored blocks from being read
        ' back.
        oData.AddValue("moVote", moVote, GetType(CBlockVoting))
        oData.AddValue("moARM2R3", moARM2R3, GetType(CBlockARM2R3))
        ' Only the parent's ID is stored; the children's IDs are overwritten from it on read-back.
        oData.AddValue("msUniqueID", msUniqueID)
    End Sub

    ''' <summary>
    ''' Private interface implementation that delegates to the protected GetObjectData carrying the
    ''' permission demand.
    ''' </summary>
    Private Sub ISerializable_GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, _
                      ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        Me.GetObjectData(oData, oContext)
    End Sub

    ''' <summary>
    ''' Disposes only the children that implement IDisposable and leaves any other child alone.
    ''' There is no guard flag, so a second call repeats the children's Dispose calls.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If TypeOf moVote Is IDisposable Then CType(moVote, IDisposable).Dispose()
        If TypeOf moARM2R3 Is IDisposable Then CType(moARM2R3, IDisposable).Dispose()
    End Sub

    Public Overrides Function Name() As String
        ' A fixed short name for this composite.
        Return "ARM2R3"
    End Function

    Public Overrides Property UniqueID() As String
        Get
            Return msUniqueID
        End Get
        Set(ByVal sValue As String)
            msUniqueID = sValue
            moVote.UniqueID = sValue
            ' Fans the ID out, so the parent and both children share one ID after every
            ' assignment.
            moARM2R3.UniqueID = sValue
        End Set
    End Property

    Public Overrides Function Description() As String
        Return TL("ARM2 Release 3 Voting", New Object() {})
    End Function

    Public Overrides Function LongDescription() As String
        Return TL("Vote arrays of signals and generates a voteline. Then filter the signals using the ARM2 Release 3 Neural Networks.", New Object() {})
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return "" 'Not used in this engine
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Return 0 'Not used in this engine
        End Get
    End Property

    ' v1.2.022 Multiple connections should be an attribute of the parent block-voting block
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            ' Only the voting child decides this; the ARM2R3 child is not consulted.
            Return moVote.AcceptsMultipleConnections
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            ' Or evaluates both operands, so both children are queried; the result is true if
            ' either has tracks.
            Return moVote.HasTracks Or moARM2R3.HasTracks
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            ' True when either child votes.
            Return moVote.HasVote Or moARM2R3.HasVote
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            ' True as soon as either child reports filters.
            Return moVote.HasFilters Or moARM2R3.HasFilters
        End Get
    End Property

    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            ' Dirty when either child has unsaved changes, for example a clean vote child and a
            ' dirty filter child give True.
            Return moVote.Dirty Or moARM2R3.Dirty
        End Get
    End Property

    Public Overrides ReadOnly Property SettingsDate() As Date
        Get
            ' Picks the later of the two settings dates through their OLE Automation values; for
            ' example, 7.0 against 6.75 returns the date for 7.0.
            Return Date.FromOADate(Math.Max(moVote.SettingsDate.ToOADate, moARM2R3.SettingsDate.ToOADate))
        End Get
    End Property

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        ' Convenience overload that passes Nothing for the DAO database and the OLE DB connection.
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As Database, ByVal oADOConn As OleDbConnection)
        ' The vote child loads first, so its tolerance is current when the sync below copies it
        ' into the filter.
        moVote.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
        moARM2R3.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
        ' Overwrites the filter's loaded tolerance with the vote tolerance and resets the vote
        ' method to enuAny.
        SynchronizeVoteProperties()
    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        moVote.SaveSettings(sPath, bReSave)
        moARM2R3.SaveSettings(sPath, bReSave)
        ' Reapplies the coupling to the in-memory children after both have saved under the same
        ' path.
        SynchronizeVoteProperties()
    End Sub

    ''' <summary>
    ''' The ARM2R3 cast runs first, so a mistyped child throws before either assignment happens.
    ''' Tolerance then flows one way only, from vote to filter, and the vote method is always forced
    ''' to enuAny.
    ''' </summary>
    Private Sub SynchronizeVoteProperties()
        Dim oARM2R3 As CBlockARM2R3 = CType(moARM2R3, CBlockARM2R3)
        Dim oVote As CBlockVoting = CType(moVote, CBlockVoting)
        oARM2R3.Tolerance = oVote.Tolerance
        oVote.VoteMethod = CBlockVoting.enuVoteMethod.enuAny
    End Sub

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        ' Deletes both children's settings from the same path; nothing is reloaded, so no resync
        ' is needed.
        moVote.DeleteSettings(sPath)
        moARM2R3.DeleteSettings(sPath)
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, _
                                  ByVal sStrategyPath As String, _
                                  ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        ' delAddBlock is dropped and both delegates reach EditSettingsEx as Nothing, so the
        ' Strategy Wizard refusal is never hit from here.
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, _
                                             ByVal sPath As String, _
                                             ByVal delAddParam As DelegateAddStrategyFinderParameter, _
                                             ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

        ' Any one of the three ARM2 authorizations opens the editor; with none, the user is told
        ' and False is returned.
        If Not (goSecurity.AuthorizedARM2Stocks Or goSecurity.AuthorizedARM2Futures Or goSecurity.AuthorizedARM2Funds) Then
            MsgBox(TL("You're not authorized to use ARM2.", New Object() {}), MsgBoxStyle.Exclamation, "Not Authorized")
            Return False
        End If

        ' A non-Nothing delAddParam means a Strategy Wizard request, which is refused because the
        ' block has no parameters to offer.
        If delAddParam IsNot Nothing Then
            ' MsgBoxStyle.OkOnly is zero, so adding it yields the same style as Information alone.
            MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment.", New Object() {}), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, TL("Strategy Wizard", New Object() {}))
            Return False
        End If

        Dim oVoteBlock As CBlockVoting = CType(moVote, CBlockVoting)
        Dim oARM2R3Block As CBlockARM2R3 = CType(moARM2R3, CBlockARM2R3)
        Dim bResult As Boolean

        Dim frmUI = New frmBlockClassicARM2R3Voting
        frmUI.BlockReadOnly = Me.BlockReadOnly
        oVoteBlock.InitUI(frmUI.ctlBlockVoting1, False, False, True, Nothing)
        ' Here the control comes first and the path second.
        oARM2R3Block.InitUI(frmUI.ctlBlockARM2R31, sPath)

        ' Values are copied back only on OK; any other result leaves both children unchanged and
        ' returns False.
        bResult = (frmUI.ShowDialog = DialogResult.OK)
        If bResult Then
            oVoteBlock.GetValuesFromUI(frmUI.ctlBlockVoting1)
            oARM2R3Block.GetValuesFromUI(frmUI.ctlBlockARM2R31)
            ' Resyncs so that a tolerance edited in the voting control reaches the filter and the
            ' vote method returns to enuAny.
            SynchronizeVoteProperties()
        End If
        ' Terminate is called on the ARM2R3 control on both outcomes, after its values have been
        ' read and before the form is disposed.
        frmUI.ctlBlockARM2R31.Terminate()
        frmUI.Dispose()
        Return bResult
    End Function

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        moVote.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
        ' Both children receive the same arrays ByRef; anything the vote child writes is what the
        ' ARM2R3 child sees.
        moARM2R3.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
    End Sub

    ''' <summary>
    ''' Empty, as are SetParameters and SetBlocks: the composite contributes no parameters and
    ''' ignores incoming parameters and block links.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
    End Sub

    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, _
                                   ByVal asBaseUniqueID() As String, _
                                   ByVal asStrategy() As String, _
                                   ByVal asUniqueID() As String, _
                                   ByVal nIndex As Integer, _
                                   ByVal bSaveSettings As Boolean)
    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, _
                              ByVal sName As String, _
                              ByVal oDP As CNSDPBase, _
                              ByVal nPeriodicity As enuPeriodicity, _
                              ByVal nCompression As Short, _
                              ByVal nStartRec As Integer, _
                              ByVal nNumRec As Integer, _
                              ByVal oSymbol As LandeBex, _
                              ByVal oResult As CVotingResultBase, _
                              ByVal oSignals As CVotingSignalsBase, _
                              ByVal oPlot As CSystemPlotExBase, _
                              ByVal oDisplaySettings As INSDisplaySettings, _
                              ByRef tSettings As TypeAnalyzeSettings)

        ' The vote plot is drawn first and the ARM2R3 plot second, on the same plot object and
        ' record window.
        moVote.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
        moARM2R3.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, _
                                    ByVal nShift As Short, _
                                    ByVal sStrategyID As String, _
                                    ByVal sBlockID As String, _
                                    ByVal oDP As CNSDPBase, _
                                    ByVal oResult As CVotingResultBase, _
                                    ByVal oSignals As CVotingSignalsBase, _
                                    ByRef tSettings As TypeAnalyzeSettings, _
                                    ByVal oSymbol As LandeBex, _
                                    ByVal nPeriodicity As enuPeriodicity, _
                                    ByVal nCompression As Short, _
                                    ByVal lRec As Integer, _
                                    ByVal sStrategyPath As String)

        ' Button 1 with nShift 0 opens the vote assistant, and button 1 with nShift 1 opens the
        ' combined probe; any other combination is ignored.
        If nButton = 1S And nShift = 0S Then
            DoAssistant(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, nPeriodicity, nCompression, lRec, sStrategyPath)
        ElseIf nButton = 1S And nShift = 1S Then
            ' This DoVoteProbe takes the record before the symbol.
            DoVoteProbe(oSignals, tSettings.dBTEndDate, oDP, lRec, oSymbol)
        End If
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, _
                       ByVal nShift As Short, _
                       ByVal sUniqueID As String, _
                       ByVal oDP As CNSDPBase, _
                       ByVal oResult As CVotingResultBase, _
                       ByVal oSignals As CVotingSignalsBase, _
                       ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, _
                       ByRef tSettings As TypeAnalyzeSettings, _
                       ByVal sName As String, _
                       ByVal nType As enuTrackType)
        ' Track clicks reach only the voting child.
        moVote.ClickTrack(nButton, nShift, sUniqueID, oDP, oResult, oSignals, nPeriodicity, nCompression, tSettings, sName, nType)
    End Sub

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, _
                                ByVal nPeriodicity As enuPeriodicity, _
                                ByVal nCompression As Short, _
                                ByVal lStartRec As Integer, _
                                ByVal lNumRec As Integer, _
                                ByVal bOptimize As Boolean, _
                                ByRef tSettings As TypeAnalyzeSettings, _
                                ByVal oSymbol As LandeBex, _
                                ByVal oResult As CVotingResultBase, _
                                ByRef oSignals As CVotingSignalsBase, _
                                ByRef anScoreLong() As Short, _
                                ByRef anScoreShort() As Short)

        ' Authorization depends on the data's symbol type; a refusal returns silently, leaving
        ' oSignals and the score arrays as passed in.
        If Not goSecurity.AuthorizedARM2(oDP.SymbolType) Then Exit Sub
        'An example of a track being in the arm2 block as it is run (analyzed) 4 times (load, unload, eod, analyze (historical performance))
        moVote.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
        ' Runs after the vote on the same ByRef oSignals and score arrays, so the filter sees
        ' whatever the vote child left in them.
        moARM2R3.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
    End Sub

    Private Sub DoAssistant(ByVal nButton As Short, _
                            ByVal nShift As Short, _
                            ByVal sStrategyID As String, _
                            ByVal sBlockID As String, _
                            ByVal oDP As CNSDPBase, _
                            ByVal oResult As CVotingResultBase, _
                            ByVal oSignals As CVotingSignalsBase, _
                            ByRef tSettings As TypeAnalyzeSettings, _
                            ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short, _
                            ByVal lRec As Integer, _
                            ByVal sStrategyPath As String)

        ' Forwards to the voting child's ClickVote with Nothing for the symbol.
        moVote.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, Nothing, nPeriodicity, nCompression, lRec, sStrategyPath)
    End Sub

    Private Sub DoVoteProbe(ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, _
                            ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal oSymbol As LandeBex)

        ' Accepts only records 0 through NumRec - 1; with NumRec 50, a value of 50 or -1 exits
        ' before any form is built.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then Exit Sub
        Dim uVotingProbe As ctlBlockVotingProbe = Nothing
        Dim uARM2Probe As ctlBlockARM2R3Probe = Nothing
        ' Both probe variables start as Nothing and are handed to the form constructor before the
        ' setup calls use them.
        Dim oProbeForm = New frmBlockClassicARM2R3Probe(uVotingProbe, uARM2Probe)
        ' One sign variable is shared by both setup calls, the vote setup first and the ARM2R3
        ' setup second.
        Dim nSign As modSignals.enuSigSign = Nothing

        CType(moVote, CBlockVoting).SetupVoteProbe(uVotingProbe, oSignals, oDP, nRec, nSign)
        ' The ARM2R3 setup takes oSignals and dBTEndDate before oDP, then nRec, oSymbol and the
        ' sign.
        CType(moARM2R3, CBlockARM2R3).SetupVoteProbe(uARM2Probe, oSignals, dBTEndDate, oDP, nRec, oSymbol, nSign)

        ' Shown modally and disposed once the user closes it.
        oProbeForm.ShowDialog()
        oProbeForm.Dispose()
    End Sub

End Class
