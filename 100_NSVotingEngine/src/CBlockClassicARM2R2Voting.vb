' Combines a voting block and an ARM2 Release 2 filter block into one strategy block that the
' engine handles as a single unit. Most calls are forwarded to both children in a fixed order: the
' voting child first, then the ARM2R2 child, so the filter always works on what the vote has just
' produced. SynchronizeVoteProperties couples the two children. It copies the vote tolerance into
' the filter and forces the vote method to enuAny, and it reruns after deserialization, loading,
' saving and a confirmed edit. Editing and analysis are gated by goSecurity authorization checks,
' while track clicks and the assistant reach only the voting child.
Option Strict On
Option Explicit On

Imports CallaRo
Imports dao
Imports System.Data.OleDb
Imports PelviLix
Imports NSVotingEngineResource
Imports System.Collections.Generic

''' <summary>
''' Serialized through a custom ISerializable pair (the protected constructor and GetObjectData), so
''' only the two children and the unique ID are written; no other state of this object is stored.
''' </summary>
<Serializable()> _
Public Class CBlockClassicARM2R2Voting
    Inherits CStrategyBlockBase
    Implements Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Typed as the base class but always created or deserialized as CBlockVoting; the CType casts
    ''' in SynchronizeVoteProperties, EditSettingsEx and DoVoteProbe depend on that and would throw
    ''' InvalidCastException otherwise.
    ''' </summary>
    Private moVote As CStrategyBlockBase    'CBlockVoting
    ''' <summary>
    ''' Always holds a CBlockARM2R2 for the same reason; it is the second child in every forwarded
    ''' call.
    ''' </summary>
    Private moARM2R2 As CStrategyBlockBase    'CBlockARM2R2

    ''' <summary>
    ''' A new block starts with default children and no synchronization, so the tolerance coupling
    ''' first takes effect once settings are loaded, saved or edited.
    ''' </summary>
    Public Sub New()
        moVote = New CBlockVoting
        moARM2R2 = New CBlockARM2R2
    End Sub

    ''' <summary>
    ''' Deserialization constructor; it must read exactly the keys and declared types that
    ''' GetObjectData writes.
    ''' </summary>
    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, _
                      ByVal oContext As System.Runtime.Serialization.StreamingContext)
        moVote = CType(oData.GetValue("moVote", GetType(CBlockVoting)), CBlockVoting)
        moARM2R2 = CType(oData.GetValue("moARM2R2", GetType(CBlockARM2R2)), CBlockARM2R2)
        ' Assigned through the UniqueID property rather than the field, so both freshly read
        ' children receive the parent's ID as well.
        UniqueID = oData.GetString("msUniqueID")
        ' Runs last, because it casts both children and reads the vote tolerance, which needs both
        ' in place.
        SynchronizeVoteProperties()
    End Sub

    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, _
                      ByVal oContext As System.Runtime.Serialization.StreamingContext)
        ' Fixed keys and declared types; renaming any key stops stored blocks from being read
        ' back.
        oData.AddValue("moVote", moVote, GetType(CBlockVoting))
        oData.AddValue("moARM2R2", moARM2R2, GetType(CBlockARM2R2))
        ' Only the parent's ID is stored; the children's IDs are overwritten from it by the
        ' UniqueID setter when the block is read back.
        oData.AddValue("msUniqueID", msUniqueID)
    End Sub

    ''' <summary>
    ''' Private implementation of the interface member; it delegates to the protected GetObjectData,
    ''' where the permission demand is declared.
    ''' </summary>
    Private Sub ISerializable_GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, _
                      ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements Runtime.Serialization.ISerializable.GetObjectData
        Me.GetObjectData(oData, oContext)
    End Sub

    ''' <summary>
    ''' A fixed short name for the composite, separate from the children's own names.
    ''' </summary>
    Public Overrides Function Name() As String
        Return "ARM2R2"
    End Function

    Public Overrides Property UniqueID() As String
        Get
            Return msUniqueID
        End Get
        Set(ByVal sValue As String)
            ' Fans the ID out to both children, so all three share one ID after every assignment,
            ' including the one during deserialization.
            msUniqueID = sValue
            moVote.UniqueID = sValue
            moARM2R2.UniqueID = sValue
        End Set
    End Property

    Public Overrides Function Description() As String
        Return TL("ARM2 Release 2 Voting", New Object() {})
    End Function

    Public Overrides Function LongDescription() As String
        Return TL("Vote arrays of signals and generates a voteline. Then filter the signals using the ARM2 Release 2 Knowledge Base.", New Object() {})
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
            ' Only the voting child decides this; the ARM2R2 child is not consulted.
            Return moVote.AcceptsMultipleConnections
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            ' VB Or on Booleans evaluates both operands, so both children are always queried; the
            ' composite has tracks if either child has them.
            Return moVote.HasTracks Or moARM2R2.HasTracks
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            ' Same rule: true when either child votes, for example vote True and filter False
            ' gives True.
            Return moVote.HasVote Or moARM2R2.HasVote
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            ' True as soon as either child reports filters.
            Return moVote.HasFilters Or moARM2R2.HasFilters
        End Get
    End Property

    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            ' The composite counts as changed when either child has unsaved changes, for example a
            ' clean vote child and a dirty filter child give True.
            Return moVote.Dirty Or moARM2R2.Dirty
        End Get
    End Property

    Public Overrides ReadOnly Property SettingsDate() As Date
        Get
            ' Takes the later of the two settings dates by comparing their OLE Automation values;
            ' for example, 10.5 against 12.25 returns the date for 12.25.
            Return Date.FromOADate(Math.Max(moVote.SettingsDate.ToOADate, moARM2R2.SettingsDate.ToOADate))
        End Get
    End Property

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        ' Convenience overload that passes Nothing for both the DAO database and the OLE DB
        ' connection.
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As Database, ByVal oADOConn As OleDbConnection)
        ' Both children load from the same paths and password. The vote child loads first, so its
        ' tolerance is current when SynchronizeVoteProperties copies it.
        moVote.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
        moARM2R2.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
        ' Re-couples the children after loading, so the filter's tolerance follows the vote
        ' tolerance whatever the filter's own stored settings held.
        SynchronizeVoteProperties()
    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        ' Both children save under the same path, and the coupling is then reapplied to the
        ' in-memory children.
        moVote.SaveSettings(sPath, bReSave)
        moARM2R2.SaveSettings(sPath, bReSave)
        SynchronizeVoteProperties()
    End Sub

    ''' <summary>
    ''' Enforces the two rules that tie the children together: the filter's Tolerance always mirrors
    ''' the vote's Tolerance, and the vote always uses enuAny, whatever method was loaded or chosen
    ''' in the dialog.
    ''' </summary>
    Private Sub SynchronizeVoteProperties()
        Dim oVote As CBlockVoting = CType(moVote, CBlockVoting)
        Dim oARM2R3 As CBlockARM2R2 = CType(moARM2R2, CBlockARM2R2)
        oARM2R3.Tolerance = oVote.Tolerance
        oVote.VoteMethod = CBlockVoting.enuVoteMethod.enuAny
    End Sub

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        ' Removes both children's settings from the same path. No resync follows because nothing
        ' is reloaded.
        moVote.DeleteSettings(sPath)
        moARM2R2.DeleteSettings(sPath)
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, _
                                  ByVal sStrategyPath As String, _
                                  ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        ' delAddBlock is not forwarded, and both delegates reach EditSettingsEx as Nothing, so
        ' this path never hits the Strategy Wizard refusal.
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, _
                                             ByVal sPath As String, _
                                             ByVal delAddParam As DelegateAddStrategyFinderParameter, _
                                             ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

        ' Any one of the three ARM2 authorizations is enough to open the editor; with none, the
        ' user is told and False is returned before anything changes.
        If Not (goSecurity.AuthorizedARM2Stocks Or goSecurity.AuthorizedARM2Futures Or goSecurity.AuthorizedARM2Funds) Then
            MsgBox(TL("You're not authorized to use ARM2.", New Object() {}), MsgBoxStyle.Exclamation, "Not Authorized")
            Return False
        End If

        ' A non-Nothing delAddParam comes from a Strategy Wizard request. The block offers no
        ' parameters (GetParameterList and SetParameters are empty), so it refuses and returns
        ' False.
        If delAddParam IsNot Nothing Then
            MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment.", New Object() {}), MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, TL("Strategy Wizard", New Object() {}))
            Return False
        End If

        Dim oVoteBlock As CBlockVoting = CType(moVote, CBlockVoting)
        Dim oARM2R2Block As CBlockARM2R2 = CType(moARM2R2, CBlockARM2R2)
        Dim bResult As Boolean

        Dim frmUI = New frmBlockClassicARM2R2Voting
        ' The read-only flag is set on the dialog before either child fills its control.
        frmUI.BlockReadOnly = Me.BlockReadOnly
        oVoteBlock.InitUI(frmUI.ctlBlockVoting1, False, False, True, Nothing)
        ' This child's InitUI takes the path first and the control second, the reverse of how the
        ' shared form is passed to the voting child.
        oARM2R2Block.InitUI(sPath, frmUI.ctlBlockARM2R21)

        ' Child values are copied back only on OK; any other result leaves both children untouched
        ' and returns False.
        bResult = (frmUI.ShowDialog = DialogResult.OK)
        If bResult Then
            oVoteBlock.GetValuesFromUI(frmUI.ctlBlockVoting1)
            oARM2R2Block.GetValuesFromUI(frmUI.ctlBlockARM2R21)
            ' Resyncs after the copy-back, so a tolerance edited in the voting control reaches the
            ' filter and any vote method chosen there is reset to enuAny.
            SynchronizeVoteProperties()
        End If
        ' Disposed on both outcomes, but only after the values have been read out of its controls.
        frmUI.Dispose()
        Return bResult
    End Function

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        ' Both children receive the same arrays ByRef, so anything the vote child writes into or
        ' reassigns is what the ARM2R2 child sees.
        moVote.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
        moARM2R2.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
    End Sub

    ''' <summary>
    ''' Empty, as are SetParameters and SetBlocks: the composite adds nothing to parameter lists and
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

        ' The vote plot is drawn first and the ARM2R2 plot second, on the same plot object and
        ' record window.
        moVote.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
        moARM2R2.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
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
        ' Button 1 without Shift (nShift 0) opens the vote assistant, and button 1 with Shift
        ' (nShift 1) opens the combined probe; any other combination does nothing.
        If nButton = 1S And nShift = 0S Then
            DoAssistant(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, nPeriodicity, nCompression, lRec, sStrategyPath)
        ElseIf nButton = 1S And nShift = 1S Then
            ' The probe is positioned at the clicked record lRec and also receives the backtest
            ' end date from tSettings.
            DoVoteProbe(oSignals, tSettings.dBTEndDate, oDP, oSymbol, lRec)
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
        ' Track clicks go only to the voting child; the ARM2R2 child never receives them.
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

        ' Authorization depends on the data's symbol type. When it is refused the method returns
        ' silently, leaving oSignals and the score arrays as the caller passed them.
        If Not goSecurity.AuthorizedARM2(oDP.SymbolType) Then Exit Sub
        'An example of a track being in the arm2 block as it is run (analyzed) 4 times (load, unload, eod, analyze (historical performance))
        moVote.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
        ' Runs after the vote on the same ByRef oSignals and score arrays, so any replacement the
        ' vote child makes is what the ARM2R2 filter receives.
        moARM2R2.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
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

        ' Forwards to the voting child's ClickVote with Nothing for the symbol, so the assistant
        ' shown is the vote block's own.
        moVote.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, Nothing, nPeriodicity, nCompression, lRec, sStrategyPath)
    End Sub

    Private Sub DoVoteProbe(ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal oSymbol As LandeBex, ByVal nRec As Integer)

        ' Guards the record index: with NumRec 100 only 0 through 99 pass, while 100 or -1 exit
        ' before any form is created. Or evaluates both comparisons.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then Exit Sub
        Dim uVotingProbe As ctlBlockVotingProbe = Nothing
        Dim uARM2Probe As ctlBlockARM2R2Probe = Nothing
        ' Both probe variables start as Nothing and are handed to the form constructor before the
        ' setup calls below use them.
        Dim oProbeForm = New frmBlockClassicARM2R2Probe(uVotingProbe, uARM2Probe)
        ' One sign variable is passed to both setup calls, the vote setup first and the ARM2R2
        ' setup second.
        Dim nSign As modSignals.enuSigSign = Nothing

        CType(moVote, CBlockVoting).SetupVoteProbe(uVotingProbe, oSignals, oDP, nRec, nSign)
        ' Argument order differs from the vote setup: this call takes oDP before dBTEndDate and
        ' oSignals after it, with oSymbol near the end.
        CType(moARM2R2, CBlockARM2R2).SetupVoteProbe(uARM2Probe, oDP, dBTEndDate, oSignals, oSymbol, nRec, nSign)

        ' Shown modally and disposed as soon as the user closes it.
        oProbeForm.ShowDialog()
        oProbeForm.Dispose()
    End Sub

End Class
