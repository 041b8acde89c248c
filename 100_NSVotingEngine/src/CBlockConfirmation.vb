' Confirms the signals of the first child signal line: each signal is kept only if enough other
' lines show a signal in the same direction within a tolerance window, and the surviving signals
' become the container's vote line. Those other lines are the container's own tracks, the votes or
' tracks of the other children, or merged higher-timeframe signals. Analyze hands one period to
' AnalyzePC, which fills per-line arrays through GetSignalsToConfirmWith and passes them to
' ConfirmSignals. ConfirmSignals calls FindSignal for each line and ConfirmSignal for the rule,
' and the result is written with SetVoteLineRange. The tolerances, method, percentage and settings
' date are shared state, loaded by ApplySettings and written by SaveINISettings; serialization,
' file loading, SetBlocks and the editor all reuse these two methods, while mbDirty and
' mdSettingsDate track unsaved edits.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix
Imports PelviLix.modSignals
Imports PelviLix.modDateTime
Imports PelviLix.modFileIO
Imports PelviLix.modMath
Imports System.IO
Imports System.Runtime.Serialization

''' <summary>
''' Serialization goes through ISerializable. GetObjectData stores the settings as one CIni under
''' "oIni", and the protected constructor reads it back through ApplySettings, so only the values
''' SaveINISettings writes survive a round trip.
''' </summary>
<Serializable()> _
Public Class CBlockConfirmation
   Inherits CStrategyBlockBase
   Implements ISerializable

#Region "Private Members"
   ''' <summary>
   ''' Rule ConfirmSignal applies to the agreeing-line counts: enuAny needs one, enuAll needs the
   ''' count to equal the total, and enuPercentage needs a share at or above mfConfirmPct that also
   ''' beats the opposite direction. Values travel as integers in settings and parameter lists.
   ''' </summary>
   Public Enum enuConfirmationMethod
      enuAny = 0
      enuAll = 1
      enuPercentage = 2
   End Enum

   ''' <summary>
   ''' Internal vote block used only in the second-cross higher-timeframes mode, to merge aligned
   ''' higher-timeframe signal sets into one line; both constructors set it to vote method Any and
   ''' give it this block's unique ID.
   ''' </summary>
   Private moVote As CBlockVoting
   ''' <summary>
   ''' Records to look back from a signal for a confirming one, default 1. AnalyzePC passes 0
   ''' instead for lines whose timeframe compares lower than the analyzed period.
   ''' </summary>
   Private mnToleranceBefore As Integer
   ''' <summary>
   ''' Records to look ahead, default 1. A confirming signal found ahead can move the confirmed
   ''' signal forward to that record.
   ''' </summary>
   Private mnToleranceAfter As Integer
   Private mnConfirmMethod As enuConfirmationMethod
   ''' <summary>
   ''' Share compared by the percentage method, default 0.6. Counts are divided by the total, so
   ''' with 5 lines a long needs at least 3 agreeing longs and fewer shorts.
   ''' </summary>
   Private mfConfirmPct As Single
   ''' <summary>
   ''' Chooses how AnalyzePC gathers lines: enuSecondCrossOrNoCross switches to merged, aligned
   ''' higher-timeframe signals, and any other value confirms directly against tracks and child
   ''' votes.
   ''' </summary>
   Private mnHigherTimeframesMethod As CallaRo.enuHigherTimeframesMethod
      ''' <summary>
      ''' Exposed only through SignalsTimeframe and handed to the editor control in InitUI.
      ''' </summary>
      Private mnSignalsTimeframe As Integer
#End Region

#Region "Class Maintenance"
   ''' <summary>
   ''' Constructor
   ''' </summary>
   ''' <remarks></remarks>
   Public Sub New()
      MyBase.New()

      ' Each new instance takes the full type name as its ID, which names both its settings
      ' section and its database table.
      msUniqueID = Me.GetType.ToString
      moVote = New CBlockVoting
      moVote.VoteMethod = CBlockVoting.enuVoteMethod.enuAny
      moVote.UniqueID = msUniqueID

      ' Starting dirty makes the first SaveSettings stamp mdSettingsDate with the current time.
      mbDirty = True
   End Sub

   '+++ Added for Serialization
   Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
      Dim oIni As CIni

      ' The settings arrive as the single CIni written by GetObjectData.
      oIni = oData.GetValue("oIni", GetType(CIni))

      msUniqueID = Me.GetType.ToString

      ' ApplySettings runs before moVote exists; it only assigns the tolerance, method, percentage
      ' and date fields.
      Call ApplySettings(oIni)

      moVote = New CBlockVoting
      moVote.VoteMethod = CBlockVoting.enuVoteMethod.enuAny
      moVote.UniqueID = msUniqueID

      mbDirty = True
      ' Replaces the date ApplySettings just loaded, so a deserialized block carries the time of
      ' deserialization.
      mdSettingsDate = Now
   End Sub

   ' Added for Serialization
   <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
   Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
      Dim oIni As New CIni

      ' Reusing SaveINISettings keeps the serialized keys identical to the ones ApplySettings
      ' reads back.
      Call SaveINISettings(oIni)
      oData.AddValue("oIni", oIni, GetType(CIni))

   End Sub

   ''' <summary>
   ''' Unique name
   ''' </summary>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Overrides Function Name() As String
      Return "SimpleConfirmation"
   End Function

   ''' <summary>
   ''' Short description
   ''' </summary>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Overrides Function Description() As String
      Return "Confirms signals"
   End Function

   ''' <summary>
   ''' Long description
   ''' </summary>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Overrides Function LongDescription() As String
      Return "Performs signal's confirmaton between different signals lines, that can be the same periodicity or different periodicities"
   End Function

   ''' <summary>
   ''' Returns the default Symbol that the system will load
   ''' </summary>
   ''' <remarks></remarks>
   Public Overrides ReadOnly Property Symbol() As String
      Get
         Return ""
      End Get
   End Property

   Public Overrides ReadOnly Property Timeframe() As Integer
      Get

      End Get
   End Property

   ''' <summary>
   ''' Indicates this block is accepting input signals from other blocks
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
      Get
         ' Lets several signal lines feed this block: AnalyzePC treats child 0 as the line being
         ' confirmed and the rest as confirming lines.
         Return True
      End Get
   End Property

   ''' <summary>
   ''' Returns True if this block generates tracks
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Overrides ReadOnly Property HasTracks() As Boolean
      Get
         Return False
      End Get
   End Property

   ''' <summary>
   ''' Returns True if this block generates votes
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Overrides ReadOnly Property HasVote() As Boolean
      Get
         ' The block's output is a vote line, written by AnalyzePC through SetVoteLineRange.
         Return True
      End Get
   End Property

   ''' <summary>
   ''' Returns True if this block has filters
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Overrides ReadOnly Property HasFilters() As Boolean
      Get
         Return False
      End Get
   End Property

   ''' <summary>
   ''' Load the block settings
   ''' </summary>
   ''' <param name="sStrategyPath"></param>
   ''' <param name="sProfilePath"></param>
   ''' <param name="sResultsPath"></param>
   ''' <remarks></remarks>
   Public Overloads Overrides Sub LoadSettings(ByVal sStrategyPath As String, _
                                    ByVal sProfilePath As String, _
                                    ByVal sResultsPath As String, _
                                    ByVal sStrategyPassWord As String)

      ' Passes no DAO database and no ADO connection, so the full overload reads the settings from
      ' the strategy file path.
      Call LoadSettings(sStrategyPath, _
                        sProfilePath, _
                        sResultsPath, _
                        sStrategyPassWord, _
                        Nothing, _
                        Nothing)

   End Sub

   ''' <summary>
   ''' Load the block settings
   ''' </summary>
   ''' <param name="sStrategyPath"></param>
   ''' <param name="sProfilePath"></param>
   ''' <param name="sResultsPath"></param>
   ''' <remarks></remarks>
   Public Overloads Overrides Sub LoadSettings(ByVal sStrategyPath As String, _
                                    ByVal sProfilePath As String, _
                                    ByVal sResultsPath As String, _
                                    ByVal sStrategyPassWord As String, _
                                    ByVal oDB As DAO.Database, _
                                    ByVal oADOConn As System.Data.OleDb.OleDbConnection)
      Dim oIni As CIni
      Dim sFile As String

      ' With a DAO database, the settings are read from it and its Name appears in the progress
      ' text; otherwise sStrategyPath is the source.
      If oDB Is Nothing Then
         sFile = sStrategyPath
      Else
         sFile = oDB.Name
      End If

      goProcess.ProcessMajor = TL("Loading: %1: %2", Path.GetFileNameWithoutExtension(sFile), msUniqueID)

      ' Opens the section named by msUniqueID, using the strategy password.
      oIni = New CIni(sFile, msUniqueID, sStrategyPassWord, oDB)

      Call ApplySettings(oIni)

      ' The 1970 date is the default ApplySettings returns when no date is stored. It is replaced
      ' by the current time and written back, so later loads see a real date.
      If mdSettingsDate = #1/1/1970# Then
         'Force a correct date
         mdSettingsDate = Now()
         oIni.SaveData("General", "SettingsDate", mdSettingsDate)
      End If

      oIni.Dispose()

      ' Freshly loaded settings match storage, so no change is pending.
      mbDirty = False
   End Sub

   ''' <summary>
   ''' Save the block's settings.
   ''' </summary>
   ''' <param name="sPath"></param>
   ''' <remarks></remarks>
   Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
      Dim oIni As New CIni(sPath, msUniqueID)

      goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)

      ' The date moves only when something changed, so saving unchanged settings keeps the
      ' original timestamp.
      If mbDirty Then mdSettingsDate = Now

      Call SaveINISettings(oIni)

      ' Cleared after writing, so a later save without edits keeps the date.
      mbDirty = False

      oIni.Dispose()
   End Sub

   Public Overrides Function EditSettings(ByVal sProfileName As String, _
                                          ByVal sStrategyPath As String, _
                                          ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

      Dim bResult As Boolean

      ' Editing through this overload gives the editor no finder-parameter callback.
      bResult = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

      Return bResult
   End Function

   Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
      Dim bResult As Boolean
      Dim frmMe As New frmBlockConfirmation
      Dim delAddParamLocal As DelegateAddStrategyFinderParameter

      ' The local callback is created only when a delegate was supplied; otherwise the control
      ' receives Nothing.
      mdelAddParam = delAddParam

      If mdelAddParam IsNot Nothing Then

         delAddParamLocal = AddressOf AddStrategyFinderParameters

      End If

      InitUI(frmMe.ctlBlockConfirmation1, delAddParamLocal)
      ' Values are copied back only on OK, so Cancel leaves both the fields and the dirty flag as
      ' they were.
      bResult = (frmMe.ShowDialog() = Windows.Forms.DialogResult.OK)

      If bResult Then
         GetValuesFromUI(frmMe.ctlBlockConfirmation1)
      End If

      frmMe.Dispose()

      Return bResult
   End Function

   ''' <summary>
   ''' Delete this block's snippet from the current strategy
   ''' </summary>
   ''' <remarks></remarks>
   Public Overrides Sub DeleteSettings(ByVal sPath As String)
      ' Opens the strategy file as a Jet database through OLE DB; the table to drop is named after
      ' msUniqueID.
      Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

      oConn.Open()
      Try
         ' Checking first turns deleting an absent section into a no-op instead of a failing DROP.
         If oConn.TableExists(msUniqueID) Then
            oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
         End If
      Finally
         ' The Finally block closes and disposes the connection even when the DROP throws.
         oConn.Close()
         oConn.Dispose()
      End Try
   End Sub

   Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, _
                                      ByRef anPeriodicity() As enuPeriodicity, _
                                      ByRef anCompression() As Short)
      Dim i As Integer
      Dim oPC As CPeriod

      ' Keys are CPeriod objects ordered by the CPeriod comparer. SortedList.Add throws on a
      ' duplicate key, so each periodicity and compression pair may appear only once.
      mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

      ' Reads the first nNumPCs entries of both arrays, so each array must hold at least that many
      ' items.
      For i = 0 To nNumPCs - 1
         oPC = New CPeriod(CType(anPeriodicity.GetValue(i), enuPeriodicity), _
                           CType(anCompression.GetValue(i), Short))

         mcolTimeframes.Add(oPC, oPC)
      Next

   End Sub

   Public Overrides Sub GetParameterList(ByVal colList As SortedList)
      ' These names must match the keys SetParameters looks up. ConfirmMethod travels as an
      ' integer holding an enuConfirmationMethod value.
      colList.Add("ToleranceBefore", enuFieldType.eInteger)
      colList.Add("ToleranceAfter", enuFieldType.eInteger)
      colList.Add("ConfirmMethod", enuFieldType.eInteger)
      colList.Add("ConfirmPct", enuFieldType.eFloat)
   End Sub

   Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
      ' A key missing from the list leaves the current value untouched.
      If colList.Contains("ToleranceBefore") Then
         mnToleranceBefore = colList.Item("ToleranceBefore")
      End If

      If colList.Contains("ToleranceAfter") Then
         mnToleranceAfter = colList.Item("ToleranceAfter")
      End If

      If colList.Contains("ConfirmMethod") Then
         mnConfirmMethod = colList.Item("ConfirmMethod")
      End If

      If colList.Contains("ConfirmPct") Then
         mfConfirmPct = colList.Item("ConfirmPct")
      End If

      ' Stamps the settings date even when the list held none of the keys.
      mdSettingsDate = Now
   End Sub

   Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, _
                                  ByVal asBaseUniqueID() As String, _
                                  ByVal asStrategy() As String, _
                                  ByVal asUniqueID() As String, _
                                  ByVal nIndex As Integer, _
                                  ByVal bSaveSettings As Boolean)
      Dim sStrategy As String
      Dim sID As String
      Dim sFile As String
      Dim oIni As CIni

      ' Without a per-block strategy array, the base strategy and the base ID array are used;
      ' nIndex selects the entry in either case.
      If asStrategy Is Nothing Then
         sStrategy = sBaseStrategy
         sID = asBaseUniqueID(nIndex)
      Else
         sStrategy = asStrategy(nIndex)
         sID = asUniqueID(nIndex)
      End If

      ' Reads the .ots file under the user application path, in the section named by the chosen ID
      ' rather than by msUniqueID.
      sFile = UserAppPath() & "\Strategies\" & sStrategy & ".ots"
      oIni = New CIni(sFile, sID, "", Nothing)
      Call ApplySettings(oIni)
      oIni.Dispose()

      If bSaveSettings Then
         ' When saving, the old table in the base strategy file is dropped before writing, so that
         ' section ends up holding exactly the values just applied.
         sFile = UserAppPath() & "\Strategies\" & sBaseStrategy & ".ots"
         DeleteSettings(sFile)
         SaveSettings(sFile, True)
      End If
   End Sub
#End Region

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
      ' Only the requested pair is analyzed; AnalyzePC reads its signals and scores from child 0
      ' itself.
      Dim oPeriod As CPeriod = New CPeriod(nPeriodicity, nCompression)

      ' Without a signals container there is nothing to read from and nowhere to write the vote
      ' line.
      If oSignals Is Nothing Then
         Exit Sub
      End If

      Call AnalyzePC(oPeriod, _
                     oDP, _
                     lStartRec, _
                     lNumRec, _
                     oSignals, _
                     tSettings)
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

      ' Left button alone starts the assistant and left button with shift value 1 starts the vote
      ' probe; any other combination does nothing.
      If (nButton = 1) And (nShift = 0) Then
         Call DoAssistant()
      ElseIf (nButton = 1) And (nShift = 1) Then
         Call DoVoteProbe()
      End If
   End Sub

#Region "Private & Public properties & methods"
   ''' <summary>
   ''' Method to count higher periods crosses
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Friend Property HigherTimeframesMethod() As CallaRo.enuHigherTimeframesMethod
      Get
         Return mnHigherTimeframesMethod
      End Get
      Set(ByVal value As CallaRo.enuHigherTimeframesMethod)
         mnHigherTimeframesMethod = value
      End Set
   End Property

   ''' <summary>
   ''' Friend code can write ToleranceAfter, while ToleranceBefore is read-only; both set
   ''' FindSignal's search window.
   ''' </summary>
   Friend Property ToleranceAfter() As Integer
      Get
         Return mnToleranceAfter
      End Get
      Set(ByVal value As Integer)
         mnToleranceAfter = value
      End Set
   End Property

   Friend ReadOnly Property ToleranceBefore() As Integer
      Get
         Return mnToleranceBefore
      End Get
   End Property

   ''' <summary>
   ''' Exchanged with the editor only; AnalyzePC takes its timeframes from the signal lines.
   ''' </summary>
   Friend Property SignalsTimeframe() As Integer
      Get
         Return mnSignalsTimeframe
      End Get
      Set(ByVal value As Integer)
         mnSignalsTimeframe = value
      End Set
   End Property

   Friend Sub InitUI(ByVal oCtl As ctlBlockConfirmation, _
                     ByVal delAddParam As DelegateAddStrategyFinderParameter)

      ' The editor also receives SignalsTimeframe, but GetValuesFromUI reads back only the two
      ' tolerances, the method and the percentage.
      Call oCtl.Initialize(mnToleranceBefore, _
                           mnToleranceAfter, _
                           mnSignalsTimeframe, _
                           mnConfirmMethod, _
                           mfConfirmPct, _
                           delAddParam)
   End Sub

   ''' <summary>
   ''' Detects changes by writing the settings into two CIni objects, one before and one after the
   ''' control writes the fields, and comparing them.
   ''' </summary>
   Friend Sub GetValuesFromUI(ByVal oCtl As ctlBlockConfirmation)
      Dim oIni1 As New CIni
      Dim oIni2 As New CIni

      Call SaveINISettings(oIni1)

      Call oCtl.GetValues(mnToleranceBefore, _
                          mnToleranceAfter, _
                          mnConfirmMethod, _
                          mfConfirmPct)

      Call SaveINISettings(oIni2)

      ' The Or keeps an earlier unsaved change dirty even if this edit leaves the values
      ' unchanged.
      mbDirty = mbDirty Or (oIni2.CompareTo(oIni1) <> 0)
   End Sub

   Private Sub AnalyzePC(ByVal oPeriod As CPeriod, _
                         ByVal oDP As CNSDPBase, _
                         ByVal nStartRec As Integer, _
                         ByVal nNumRec As Integer, _
                         ByVal oSignals As CVotingSignalsBase, _
                         ByRef tSettings As TypeAnalyzeSettings)
      Dim i As Integer
      Dim nTrack As Integer
      Dim nNumTracks As Integer
      Dim nNumSignals As Integer
      Dim anSignals() As Integer
      Dim atPatternInfo() As TypePatternSystemInfo
      Dim anScoreLong() As Short
      Dim anScoreShort() As Short
      Dim anSigDst() As Integer
      Dim atPatternInfoDst() As TypePatternSystemInfo
      Dim anNumSigWith() As Integer
      Dim nToleranceBefore() As Integer
      Dim nToleranceAfter() As Integer
      Dim anSigWith()() As Integer
      Dim anSigToConfirmWith() As Integer
      Dim abStopOnExit() As Boolean
      Dim anPeriodicity() As enuPeriodicity
      Dim anCompression() As Short
      Dim anTrackIndexToConfirmWith() As Short
      Dim oPeriodToConfirmWith As CPeriod

      ' Empty data or an empty range leaves the vote line as it was.
      If (oDP.NumRec = 0) Or (nNumRec = 0) Then
         Exit Sub
      End If

      ' ConfirmSignals indexes these arrays by absolute record number, so they must span at least
      ' nStartRec + nNumRec entries.
      nNumSignals = oSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, anSignals, atPatternInfo, anScoreLong, anScoreShort)

      If nNumSignals = 0 Then
         Exit Sub
      End If

      ' Sets bOptimized in the caller's tSettings, which is passed ByRef, when NeedToOptimize
      ' returns True; nothing here clears it.
      If CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization) Then
         tSettings.bOptimized = True
      End If

      'Check how many signals we have to confirm with
      Dim i1 As Integer
      ' This first pass only counts the confirming lines to size the arrays, and the fill pass
      ' below walks the lines in the same order. For example, in direct mode a parent with 2
      ' tracks, a voting child 1 and a child 2 with 3 tracks gives 2 + 1 + 3 = 6.
      Dim nNumSigStart As Integer = 0

      If oSignals.HasTracks Then
         ' In second-cross mode the parent's tracks collapse into one merged line.
         If mnHigherTimeframesMethod = CallaRo.enuHigherTimeframesMethod.enuSecondCrossOrNoCross Then
            nNumSigStart += 1
         Else
            nNumSigStart += oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression)
         End If
      End If

      ' Children from index 1 up are confirming lines: a child that votes counts once, otherwise
      ' each of its tracks counts.
      For i = 1 To oSignals.NumChildSignals - 1
         If oSignals.ChildSignals(i).HasVote Then
            nNumSigStart += 1
         ElseIf oSignals.ChildSignals(i).HasTracks Then
            nNumSigStart += oSignals.ChildSignals(i).NumTracks(oPeriod.Periodicity, oPeriod.Compression)
         End If
      Next

      '//////////////////////////////////////////////////////////////////////////////////
      'PLEASE NOTE
      'When we load the results from disk, child 0 is already modified 
      'with the confirm signals. In that case, nNumSigStart woll be 0
      '     and the results are loaded directly on oSignals.ParentSignals 
      '           (ie: the confirmed signals)
      '/////////////////////////////////////////////////////////////////////////////////

      If nNumSigStart = 0 Then
         Call oSignals.ChildSignals(0).CopyTo(oSignals, False, True, False)
         Exit Sub
      End If

      ' Sized to the counted maximum; i1 tracks how many slots are actually filled and is later
      ' passed on as nNumConfirm.
      ReDim anSigWith(nNumSigStart - 1)
      ReDim anNumSigWith(nNumSigStart - 1)
      ReDim nToleranceBefore(nNumSigStart - 1)
      ReDim nToleranceAfter(nNumSigStart - 1)
      ReDim abStopOnExit(nNumSigStart - 1)
      ReDim anPeriodicity(nNumSigStart - 1)
      ReDim anCompression(nNumSigStart - 1)
      ReDim anTrackIndexToConfirmWith(nNumSigStart - 1)

      i1 = 0

      If oSignals.HasTracks Then
         If mnHigherTimeframesMethod = CallaRo.enuHigherTimeframesMethod.enuSecondCrossOrNoCross Then
            'Obtain the next higher periodicity signals
                  anNumSigWith(i1) = GetSignalsToConfirmWith(oDP, oPeriod, -1, nStartRec, nNumRec, oSignals, tSettings, anPeriodicity(i1), anCompression(i1), anSigToConfirmWith)
                  ' A line with no signals, including the -1 failure result, does not advance i1,
                  ' so the next line reuses its slot.
                  If anNumSigWith(i1) > 0 Then
                     anPeriodicity(i1) = oPeriod.Periodicity
                     anCompression(i1) = oPeriod.Compression
                     ' A value of -1 marks a voted or merged line rather than a track.
                     anTrackIndexToConfirmWith(i1) = -1
                     anSigWith(i1) = anSigToConfirmWith
                     ' The merged line gets the full tolerances because its period is set equal to
                     ' the analyzed one.
                     nToleranceBefore(i1) = mnToleranceBefore
                     nToleranceAfter(i1) = mnToleranceAfter
                     i1 += 1
                  End If
         Else
            'Horizontal mode. Confirmation done between the tracks
            nNumTracks = oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression)
            ' One slot per parent track, each compared in the track's own data timeframe when one
            ' is reported.
            For nTrack = 0 To nNumTracks - 1
               anNumSigWith(i1) = GetSignalsToConfirmWith(oDP, oPeriod, nTrack, nStartRec, nNumRec, oSignals, tSettings, anPeriodicity(i1), anCompression(i1), anSigToConfirmWith)
                     If anNumSigWith(i1) > 0 Then
                        ' The cast requires oSignals to be a CVotingSignals; a reported track
                        ' timeframe replaces the analyzed period for this slot.
                        oPeriodToConfirmWith = CType(oSignals, CVotingSignals).TrackSignalsDataTimeframe(oPeriod.Periodicity, oPeriod.Compression, nTrack)

                        If oPeriodToConfirmWith IsNot Nothing Then
                           anPeriodicity(i1) = oPeriodToConfirmWith.Periodicity
                           anCompression(i1) = oPeriodToConfirmWith.Compression
                        Else
                           anPeriodicity(i1) = oPeriod.Periodicity
                           anCompression(i1) = oPeriod.Compression
                        End If

                        anTrackIndexToConfirmWith(i1) = nTrack
                        anSigWith(i1) = anSigToConfirmWith

                        ' True when the analyzed periodicity compares greater than the line's
                        ' periodicity, or when the periodicities are equal and the analyzed
                        ' compression is larger.
                        Dim bIsHigher As Boolean = (oPeriod.Periodicity > anPeriodicity(i1)) OrElse (oPeriod.Periodicity = anPeriodicity(i1) AndAlso oPeriod.Compression > anCompression(i1))

                        ' With both tolerances at 0, FindSignal looks only at the signal's own
                        ' record: the backward loop covers just nRec and the forward loop is
                        ' empty.
                        nToleranceBefore(i1) = TIIf(bIsHigher, 0, mnToleranceBefore)
                        nToleranceAfter(i1) = TIIf(bIsHigher, 0, mnToleranceAfter)

                        i1 += 1
                     End If
            Next
         End If
      End If

      For i = 1 To oSignals.NumChildSignals - 1
         If oSignals.ChildSignals(i).HasVote Then
            ' In second-cross mode each voting child is confirmed against the merged
            ' higher-timeframe signals of the whole container, not against the child itself.
            If mnHigherTimeframesMethod = CallaRo.enuHigherTimeframesMethod.enuSecondCrossOrNoCross Then
               anNumSigWith(i1) = GetSignalsToConfirmWith(oDP, oPeriod, -1, nStartRec, nNumRec, oSignals, tSettings, anPeriodicity(i1), anCompression(i1), anSigToConfirmWith)
            Else
               anNumSigWith(i1) = GetSignalsToConfirmWith(oDP, oPeriod, -1, nStartRec, nNumRec, oSignals.ChildSignals(i), tSettings, anPeriodicity(i1), anCompression(i1), anSigToConfirmWith)
            End If
                  If anNumSigWith(i1) > 0 Then
                     anSigWith(i1) = anSigToConfirmWith
                     ' Only voted child lines stop the search at an exit signal; track lines keep
                     ' the default False.
                     abStopOnExit(i1) = True

                     ' The cast requires each child to be a CVotingSignals.
                     oPeriodToConfirmWith = CType(oSignals.ChildSignals(i), CVotingSignals).VotedSignalsDataTimeframe(oPeriod.Periodicity, oPeriod.Compression)

                     If oPeriodToConfirmWith IsNot Nothing Then
                        anPeriodicity(i1) = oPeriodToConfirmWith.Periodicity
                        anCompression(i1) = oPeriodToConfirmWith.Compression
                     Else
                        anPeriodicity(i1) = oPeriod.Periodicity
                        anCompression(i1) = oPeriod.Compression
                     End If

                     Dim bIsHigher As Boolean = (oPeriod.Periodicity > anPeriodicity(i1)) OrElse (oPeriod.Periodicity = anPeriodicity(i1) AndAlso oPeriod.Compression > anCompression(i1))

                     nToleranceBefore(i1) = TIIf(bIsHigher, 0, mnToleranceBefore)
                     nToleranceAfter(i1) = TIIf(bIsHigher, 0, mnToleranceAfter)
                     anTrackIndexToConfirmWith(i1) = -1
                     i1 += 1
                  End If
         ElseIf oSignals.ChildSignals(i).HasTracks Then
            nNumTracks = oSignals.ChildSignals(i).NumTracks(oPeriod.Periodicity, oPeriod.Compression)
            For nTrack = 0 To nNumTracks - 1
               If mnHigherTimeframesMethod = CallaRo.enuHigherTimeframesMethod.enuSecondCrossOrNoCross Then
                  ' As with voting children, second-cross mode reads from the whole container;
                  ' here nTrack is ignored by GetSignalsToConfirmWith.
                  anNumSigWith(i1) = GetSignalsToConfirmWith(oDP, oPeriod, nTrack, nStartRec, nNumRec, oSignals, tSettings, anPeriodicity(i1), anCompression(i1), anSigToConfirmWith)
               Else
                  anNumSigWith(i1) = GetSignalsToConfirmWith(oDP, oPeriod, nTrack, nStartRec, nNumRec, oSignals.ChildSignals(i), tSettings, anPeriodicity(i1), anCompression(i1), anSigToConfirmWith)
               End If

               oPeriodToConfirmWith = CType(oSignals.ChildSignals(i), CVotingSignals).TrackSignalsDataTimeframe(oPeriod.Periodicity, oPeriod.Compression, nTrack)

               If oPeriodToConfirmWith IsNot Nothing Then
                  anPeriodicity(i1) = oPeriodToConfirmWith.Periodicity
                  anCompression(i1) = oPeriodToConfirmWith.Compression
               Else
                  anPeriodicity(i1) = oPeriod.Periodicity
                  anCompression(i1) = oPeriod.Compression
               End If

               ' This branch fills a slot and advances i1 for every track, even when the count is
               ' 0 or -1. ConfirmSignals still skips such slots, because it calls FindSignal only
               ' when a count is above 0.
               anSigWith(i1) = anSigToConfirmWith

               Dim bIsHigher As Boolean = (oPeriod.Periodicity > anPeriodicity(i1)) OrElse (oPeriod.Periodicity = anPeriodicity(i1) AndAlso oPeriod.Compression > anCompression(i1))

               nToleranceBefore(i1) = TIIf(bIsHigher, 0, mnToleranceBefore)
               nToleranceAfter(i1) = TIIf(bIsHigher, 0, mnToleranceAfter)
               anTrackIndexToConfirmWith(i1) = nTrack
               i1 += 1
            Next
         End If
      Next

      ' The cast requires oDP to be a COTDPBase. anSigDst and atPatternInfoDst come back allocated
      ' and filled, and anScoreLong or anScoreShort may be rewritten at the records signals move
      ' to.
      Call ConfirmSignals(CType(oDP, COTDPBase), _
                          oSignals, _
                          nStartRec, _
                          nNumRec, _
                          anSignals, _
                          atPatternInfo, _
                          anScoreLong, _
                          anScoreShort, _
                          anSigDst, _
                          atPatternInfoDst, _
                          i1, _
                          anSigWith, _
                          anNumSigWith, _
                          nToleranceBefore, _
                          nToleranceAfter, _
                          abStopOnExit, _
                          anPeriodicity, _
                          anCompression, _
                          anTrackIndexToConfirmWith, _
                          mnConfirmMethod, _
                          mfConfirmPct)

      ' The confirmed signals replace the container's vote line for this period and range,
      ' together with the scores taken from child 0.
      Call oSignals.SetVoteLineRange(oPeriod.Periodicity, _
                                     oPeriod.Compression, _
                                     nStartRec, _
                                     nNumRec, _
                                     anSigDst, _
                                     atPatternInfoDst, _
                                     anScoreLong, _
                                     anScoreShort)

   End Sub

   Private Function GetSignalsToConfirmWith(ByVal oDP As CNSDPBase, _
                                            ByVal oPeriod As CPeriod, _
                                            ByVal nTrack As Integer, _
                                            ByVal nStartRec As Integer, _
                                            ByVal nNumRec As Integer, _
                                            ByVal oSignals As CVotingSignalsBase, _
                                            ByVal tSettings As TypeAnalyzeSettings, _
                                            ByRef nPeriodicity As enuPeriodicity, _
                                            ByRef nCompression As Short, _
                                            ByRef anSignals() As Integer) As Integer
      Dim x As Integer

      ' In second-cross mode nTrack is ignored, and the result always comes from the aligned
      ' higher-timeframe signals of oSignals.
      If mnHigherTimeframesMethod = CallaRo.enuHigherTimeframesMethod.enuSecondCrossOrNoCross Then
         Dim oNewSignalsTF() As CVotingSignalsBase
         Dim oSignalsTF As CVotingSignalsBase
         Dim nNumSignalsTF As Integer

         nNumSignalsTF = oSignals.GetAlignedSignals(oNewSignalsTF)

         If nNumSignalsTF = 0 Then
            Return -1 'We could not obtain valid analyzed higher timeframes signals
         End If

         ' Wraps the aligned sets as children of a temporary container so moVote can vote across
         ' them.
         oSignalsTF = New CVotingSignals("Dynamic", True, False, False, nNumSignalsTF)

         For x = 0 To nNumSignalsTF - 1
            oSignalsTF.ChildSignals(x) = oNewSignalsTF(x)
         Next

         ' moVote was set to vote method Any in the constructors; its result lands in oSignalsTF's
         ' vote line.
         moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, False, tSettings, Nothing, Nothing, oSignalsTF, Nothing, Nothing)

         If oSignalsTF.NumVotedSignals(oPeriod.Periodicity, oPeriod.Compression) = 0 Then
            Return -1 'Autocrossing generated 0 signals
         End If

         ' Returns the number of merged signals in the range and fills anSignals; nPeriodicity and
         ' nCompression stay untouched, so callers set the timeframe themselves.
         Return oSignalsTF.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, anSignals, Nothing, Nothing, Nothing)
      Else
         If nTrack < 0 Then
            ' A negative nTrack selects the container's own voted line.
            Return oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, anSignals, Nothing, Nothing, Nothing)
         Else
                  ' Track requests also report the track's timeframe through the ByRef
                  ' nPeriodicity and nCompression.
                  Return oSignals.TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nTrack, nStartRec, nNumRec, Nothing, False, False, nPeriodicity, nCompression, anSignals, 0)
         End If
      End If

   End Function

   Private Function ConfirmSignals(ByVal oDP As COTDPBase, _
                                   ByVal oSignals As CVotingSignals, _
                                   ByVal nStartRec As Integer, _
                                   ByVal nNumRec As Integer, _
                                   ByVal anSig() As Integer, _
                                   ByVal atPatternInfo() As TypePatternSystemInfo, _
                                   ByVal anLongScore() As Short, _
                                   ByVal anShortScore() As Short, _
                                   ByRef anSigDst() As Integer, _
                                   ByRef atPatternInfoDst() As TypePatternSystemInfo, _
                                   ByVal nNumConfirm As Integer, _
                                   ByVal anSigWith()() As Integer, _
                                   ByVal anNumSigWith() As Integer, _
                                   ByVal anToleranceBefore() As Integer, _
                                   ByVal anToleranceAfter() As Integer, _
                                   ByVal abStopOnExit() As Boolean, _
                                   ByVal anPeriodicity() As enuPeriodicity, _
                                   ByVal anCompression() As Short, _
                                   ByVal anTrackIndex() As Short, _
                                   ByVal nConfirmMethod As enuConfirmationMethod, _
                                   ByVal fConfirmPct As Single) As Boolean
      Dim nRec As Integer
      Dim i As Integer
      Dim nTotalLongs As Integer
      Dim nTotalShorts As Integer
      Dim nCurrentLongs As Integer
      Dim nCurrentShorts As Integer
      Dim nSig As Integer
      Dim nRecLong As Integer
      Dim nRecShort As Integer

      ' The output arrays are sized to the end record so they share absolute indexing with anSig;
      ' records without a confirmed signal stay 0.
      ReDim anSigDst(nStartRec + nNumRec - 1)
      ReDim atPatternInfoDst(nStartRec + nNumRec - 1)

      For nRec = nStartRec To nStartRec + nNumRec - 1
         nSig = anSig(nRec)

         ' The counters reset for each signal, so confirmations never carry over from one signal
         ' to the next.
         If nSig <> 0 Then
            nTotalLongs = 0
            nRecLong = 0
            nCurrentLongs = 0
            nTotalShorts = 0
            nRecShort = 0
            nCurrentShorts = 0

            ' For each filled slot, FindSignal's backward loop and forward loop each add at most
            ' one count, so the totals count lines, not signals.
            For i = 0 To nNumConfirm - 1
               If anNumSigWith(i) > 0 Then
                  Call FindSignal(nRec, nStartRec + nNumRec, nSig, anSig, anSigWith(i), anToleranceBefore(i), anToleranceAfter(i), abStopOnExit(i), nRecLong, nRecShort, nTotalLongs, nTotalShorts, nCurrentLongs, nCurrentShorts)
               End If
            Next i

            ' This first check uses only confirmations at or before the signal's record, and a
            ' passing signal stays where it is.
            If ConfirmSignal(nSig, anSigWith.Length, nTotalLongs, nTotalShorts, nConfirmMethod, fConfirmPct) Then
               anSigDst(nRec) = nSig
               atPatternInfoDst(nRec) = atPatternInfo(nRec)
            Else
               ' Otherwise the confirmations found ahead are added, and if they suffice the signal
               ' moves to the farthest confirming record. Example: a long at record 10, one line
               ' with a long at 12, tolerance after 2 and method Any. The first check fails, the
               ' second passes, and the long is written at 12 with record 10's score.
               If ConfirmSignal(nSig, anSigWith.Length, nTotalLongs + nCurrentLongs, nTotalShorts + nCurrentShorts, nConfirmMethod, fConfirmPct) Then
                  If SigSign(nSig) = enuSigSign.enuUp Then
                     'We have enough signals to confirm the two sets by taking into
                     'account the current ones
                     anSigDst(nRecLong) = nSig
                     atPatternInfoDst(nRecLong) = atPatternInfo(nRec)
                     anLongScore.SetValue(anLongScore.GetValue(nRec), nRecLong)
                     ' Resetting the loop variable makes the scan resume at nRecLong + 1, so any
                     ' main signals between the original record and the moved record are not
                     ' processed.
                     nRec = nRecLong
                  Else
                     anSigDst(nRecShort) = nSig
                     atPatternInfoDst(nRecShort) = atPatternInfo(nRec)
                     anShortScore.SetValue(anShortScore.GetValue(nRec), nRecShort)
                     nRec = nRecShort
                  End If
               End If
            End If
         End If
      Next nRec

      Return True
   End Function

   ''' <summary>
   ''' Counts the oDP trade bars between oDPConfirm's last trade date and the one before it; returns
   ''' -1 when oDPConfirm has no records.
   ''' </summary>
   Private Function CalcConfirmationOffset(ByVal oDP As COTDPBase, _
                                           ByVal oDPConfirm As COTDPBase) As Integer
      Dim dLastConfirmDate As Date

      If oDPConfirm.NumRec <= 0 Then
         Return -1
      End If

      dLastConfirmDate = oDPConfirm.Date(oDPConfirm.NumRec - 1)

      Dim dPrevConfirmDate As Date = oDPConfirm.TradePeriodPC.PrevTradeDate(dLastConfirmDate)

      Return oDP.TradePeriodPC.NumTradeBarsBetween(dPrevConfirmDate, dLastConfirmDate)
   End Function

   ''' <summary>
   ''' Converts the record's date with oDPConfirm's MakeTradeDate, optionally steps back one
   ''' oDPConfirm period, then looks the resulting date up in oDP.
   ''' </summary>
   Private Function ConvertDPRecordToConfirmRecord(ByVal nRec As Integer, _
                                                   ByVal oDP As COTDPBase, _
                                                   ByVal oDPConfirm As COTDPBase, _
                                                   ByVal bUsePreviousFullBar As Boolean) As Integer
      Dim dDate As Date
      Dim dDateConfirm As Date
      Dim nRecConfirm As Integer

      dDate = oDP.Date(nRec)
      dDateConfirm = oDPConfirm.TradePeriodPC.MakeTradeDate(dDate)

      If bUsePreviousFullBar Then
         dDateConfirm = oDPConfirm.TradePeriodPC.PrevTradeDate(dDateConfirm)
      End If

      nRecConfirm = oDP.FindRecordByDate(dDateConfirm)

      Return nRecConfirm
   End Function

   Private Function ConfirmSignal(ByVal nSig As Integer, _
                                  ByVal nTotalConfirm As Integer, _
                                  ByVal nNumLongs As Integer, _
                                  ByVal nNumShorts As Integer, _
                                  ByVal nMethod As enuConfirmationMethod, _
                                  ByVal fPercent As Single) As Boolean
      Dim nSigSign As enuSigSign

      nSigSign = SigSign(nSig)

      Select Case nMethod
         Case enuConfirmationMethod.enuAny
            ' Any: a long needs at least one long confirmation, and a short at least one short.
            If (((nSigSign = enuSigSign.enuUp) And (nNumLongs > 0)) Or _
                ((nSigSign = enuSigSign.enuDn) And (nNumShorts > 0))) Then
               Return True
            End If

         Case enuConfirmationMethod.enuAll
            ' All: the count must equal nTotalConfirm, which ConfirmSignals passes as the length
            ' of anSigWith. Slots that were never filled and lines with no signals still count
            ' toward that total.
            If (((nSigSign = enuSigSign.enuUp) And (nNumLongs = nTotalConfirm)) Or _
                ((nSigSign = enuSigSign.enuDn) And (nNumShorts = nTotalConfirm))) Then
               Return True
            End If

         Case enuConfirmationMethod.enuPercentage
            Dim nLongsPct As Double
            Dim nShortsPct As Double

            ' Example: total 5, 3 longs and 1 short give 0.6 and 0.2. A long passes with fPercent
            ' 0.6, because 0.6 > 0.2 and 0.6 >= 0.6. Equal long and short shares never confirm.
            nLongsPct = nNumLongs / nTotalConfirm
            nShortsPct = nNumShorts / nTotalConfirm

            If nSigSign = enuSigSign.enuUp Then
               If (nLongsPct > nShortsPct) And (nLongsPct >= fPercent) Then
                  Return True
               End If
            ElseIf nSigSign = enuSigSign.enuDn Then
               If (nShortsPct > nLongsPct) And (nShortsPct >= fPercent) Then
                  Return True
               End If
            End If

      End Select

      ' Signals that are neither up nor down, and any other method value, fall through to False.
      Return False
   End Function

   Private Sub FindSignal(ByVal nRec As Integer, _
                          ByVal nNumRec As Integer, _
                          ByVal nSig As Integer, _
                          ByVal anMainSig() As Integer, _
                          ByVal anSig() As Integer, _
                          ByVal nToleranceBefore As Integer, _
                          ByVal nToleranceAfter As Integer, _
                          ByVal bStopOnExit As Boolean, _
                          ByRef nSigRecLong As Integer, _
                          ByRef nSigRecShort As Integer, _
                          ByRef nNumLongsBefore As Integer, _
                          ByRef nNumShortsBefore As Integer, _
                          ByRef nNumLongsAfter As Integer, _
                          ByRef nNumShortsAfter As Integer)
      Dim nSigSign As enuSigSign
      Dim nSigStartSearch As Integer
      Dim nSigStopSearch As Integer
      Dim nSignSig As enuSigSign
      Dim x As Integer
      Dim bInFrontLong As Boolean
      Dim bInFrontShort As Boolean

      ' Here nNumRec is the end record (nStartRec + nNumRec passed by ConfirmSignals), not a
      ' count. The window is clamped to 0 through nNumRec - 1, so with nRec 1 and tolerance before
      ' 3 the search starts at 0.
      nSigStartSearch = nRec - nToleranceBefore
      If nSigStartSearch < 0 Then
         nSigStartSearch = 0
      End If

      nSigStopSearch = nRec + nToleranceAfter
      If nSigStopSearch > (nNumRec - 1) Then
         nSigStopSearch = nNumRec - 1
      End If

      nSigSign = SigSign(nSig)

      ' The backward scan starts at nRec itself, so a confirming signal on the same record counts
      ' as "before". A long or short main signal at nRec has the signal's own sign and does not
      ' stop the scan.
      For x = nRec To nSigStartSearch Step -1
         'See if we break down due to an opposite signal on the "dual" line
         If anMainSig(x) <> 0 Then
            nSignSig = SigSign(anMainSig(x))

            Select Case nSignSig
               Case enuSigSign.enuUp
                  ' A main-line signal in the opposite direction ends the backward window.
                  If nSignSig <> nSigSign Then
                     Exit For
                  End If

               Case enuSigSign.enuDn
                  If nSignSig <> nSigSign Then
                     Exit For
                  End If

               Case Else
                  ' A main-line exit signal also ends the window.
                  If IsExitSignal(anMainSig(x)) Then
                     Exit For
                  End If
            End Select
         End If

         'Now Check the signals to compare against
         If anSig(x) <> 0 Then
            nSignSig = SigSign(anSig(x))

            'It is in front, don't count any signals
            If nSignSig = enuSigSign.enuUp Then
               ' The first confirming signal nearest nRec is counted and the scan stops. The flag
               ' makes the forward scan skip counting the same direction for this line.
               nNumLongsBefore += 1
               bInFrontLong = True
               Exit For
            ElseIf nSignSig = enuSigSign.enuDn Then
               nNumShortsBefore += 1
               bInFrontShort = True
               Exit For
            Else
               ' Exit signals on the confirming line stop the scan only when bStopOnExit is set,
               ' which AnalyzePC does for voting child lines.
               If bStopOnExit Then
                  If IsExitSignal(anSig(x)) Then
                     Exit For
                  End If
               End If
            End If
         End If
      Next x

      ' The forward scan begins after nRec; it uses Exit Sub to end, because nothing follows it.
      For x = nRec + 1 To nSigStopSearch
         'See if we break down due to an opposite signal on the "dual" line
         If anMainSig(x) <> 0 Then
            nSignSig = SigSign(anMainSig(x))

            Select Case nSignSig
               Case enuSigSign.enuUp
                  If nSignSig <> nSigSign Then
                     Exit Sub
                  End If

               Case enuSigSign.enuDn
                  If nSignSig <> nSigSign Then
                     Exit Sub
                  End If

               Case Else
                  If IsExitSignal(anMainSig(x)) Then
                     Exit Sub
                  End If
            End Select
         End If

         'Now Check the signals to compare against
         If anSig(x) <> 0 Then
            nSignSig = SigSign(anSig(x))

            If nSignSig = enuSigSign.enuUp Then
               ' A long ahead is not counted for this line if a long was already found behind;
               ' either way the scan stops at the first directional signal.
               If bInFrontLong = False Then
                  nNumLongsAfter += 1
                  ' nSigRecLong is shared across all lines through ConfirmSignals, so it ends up
                  ' holding the farthest confirming record, where the signal may be moved.
                  If x > nSigRecLong Then
                     nSigRecLong = x
                  End If
               End If
               Exit For
            ElseIf nSignSig = enuSigSign.enuDn Then
               If bInFrontShort = False Then
                  nNumShortsAfter += 1
                  If x > nSigRecShort Then
                     nSigRecShort = x
                  End If
               End If
               Exit For
            Else
               If bStopOnExit Then
                  If IsExitSignal(anSig(x)) Then
                     Exit Sub
                  End If
               End If
            End If
         End If
      Next x

   End Sub

   Public Function IsExitSignal(ByVal nSig As Integer) As Boolean
      Dim nSignalType As Integer

      ' Example: 16 And 496 is 16, which is neither 0 nor 496, so the result is True. 496 masks to
      ' 496 and 496 And 4 is 0, so the result is False. 4 gives True through the second test.
      nSignalType = nSig And 496

      Return ((nSignalType <> 0) And (nSignalType <> 496)) Or _
             ((nSig And 4) <> 0)
   End Function

   ''' <summary>
   ''' Writes exactly the keys ApplySettings reads, all in section General; the higher-timeframes
   ''' method and the signals timeframe are not among them.
   ''' </summary>
   Friend Sub SaveINISettings(ByVal oIni As CIni)
      'Save the settings to the INI file
      oIni.SaveData("General", "ToleranceBefore", mnToleranceBefore)
      oIni.SaveData("General", "ToleranceAfter", mnToleranceAfter)
      oIni.SaveData("General", "ConfirmMethod", mnConfirmMethod)
      oIni.SaveData("General", "ConfirmPct", mfConfirmPct)
      oIni.SaveData("General", "SettingsDate", mdSettingsDate)

   End Sub

   Private Sub ApplySettings(ByVal oIni As CIni)
      ' Defaults when a key is missing: both tolerances 1, method Any, percentage 0.6, and the
      ' 1970 date that LoadSettings treats as "no date yet".
      mnToleranceBefore = oIni.LoadData("General", "ToleranceBefore", 1)
      mnToleranceAfter = oIni.LoadData("General", "ToleranceAfter", 1)
      mnConfirmMethod = oIni.LoadData("General", "ConfirmMethod", enuConfirmationMethod.enuAny)
      mfConfirmPct = oIni.LoadData("General", "ConfirmPct", 0.6F)

      mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
   End Sub

   Private Sub DoAssistant()

   End Sub

   Private Sub DoVoteProbe()

   End Sub

   Friend Sub SetupVoteProbe(ByRef oConfirmationProbe As ctlBlockConfirmationProbe, ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByRef nLookBack As Integer, ByRef nLookAhead As Integer)
      Dim oPeriod As CPeriod = New CPeriod(oDP.Periodicity, oDP.Compression)

      ' The caller's look-back and look-ahead are set to the configured tolerances; the period
      ' comes from the data provider's own periodicity and compression.
      nLookBack = mnToleranceBefore
      nLookAhead = mnToleranceAfter

      oConfirmationProbe.SetupVoteProbe(oDP, oSignals, dBTEndDate, nRec, oPeriod, mnToleranceBefore, mnToleranceAfter, mnConfirmMethod, mfConfirmPct)
   End Sub
#End Region

End Class
