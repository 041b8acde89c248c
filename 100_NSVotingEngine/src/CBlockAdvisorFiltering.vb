' Filters the signals that a voting strategy has already produced, using a per-bar advisor rating.
' Analyze hands each period to AnalyzePC, which gathers every contributing signal source (a voting
' child strategy or a closed track) with its trade counts and APR, and turns them into a
' reliability weight per source. It then combines the sources that agree or disagree with each
' bar's signal into a score from 1 to 99. Signals scoring under a fixed minimum, or under a cutoff
' found by optimization and cached in the result store, are cleared. Settings travel through CIni:
' loading, saving, serialization and change detection all pass through ApplySettings and
' SaveINISettings. mbDirty and mdSettingsDate track edits so NeedToOptimize can tell when a cached
' cutoff is stale.
Imports NSVotingEngine
Imports System.IO
Imports System.Runtime.Serialization
Imports Microsoft.VisualBasic.DateAndTime
Imports CallaRo
Imports CallaRo.modMain
Imports CallaRo.modLocalize
Imports PelviLix
Imports PelviLix.CIni
Imports PelviLix.modAppUtils
Imports PelviLix.modUtility
Imports PelviLix.CADOConnection
Imports PelviLix.CStrategyBlockUtils
Imports PelviLix.modSignals
Imports PelviLix.modProfit
Imports PelviLix.modPelviLix
Imports CallaRo.modOTError
Imports PelviLix.modSettings
Imports MelleNex.modVotingEngineUtils

Namespace Global.NSVotingEngine
  ''' <summary>
  ''' Serializable through ISerializable. The whole state is stored as one CIni under the key "oIni"
  ''' and rebuilt from it, so the binary form always matches the INI form.
  ''' </summary>
  <Serializable()> Public Class CBlockAdvisorFiltering
    Inherits CStrategyBlockBase
    Implements ISerializable

#Region " Constructors "
    ''' <summary>
    ''' The unique ID is the full type name; it names the CIni section and the database table that
    ''' DeleteSettings drops. Starting dirty makes the first SaveSettings stamp a fresh settings
    ''' date.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      msUniqueID = Me.GetType().ToString
      mbDirty = True
    End Sub

    ''' <summary>
    ''' Rebuilds the block from the CIni written by GetObjectData. The settings date is then reset
    ''' to Now, replacing the stored one, so a deserialized block counts as freshly changed for
    ''' NeedToOptimize.
    ''' </summary>
    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As StreamingContext)
      Dim oIniFile As CIni = oData.GetValue("oIni", GetType(CIni))
      msUniqueID = Me.GetType().ToString
      ApplySettings(oIniFile)
      mbDirty = True
      mdSettingsDate = Now
    End Sub

#End Region

#Region " GetObjectData "

    ''' <summary>
    ''' Writes the current settings into an in-memory CIni, which the deserialization constructor
    ''' reads back under the same key.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
      Dim oIniFile As New CIni
      SaveINISettings(oIniFile)
      oData.AddValue("oIni", oIniFile, GetType(CIni))
    End Sub
#End Region

#Region " Types "
    ''' <summary>
    ''' One entry per signal source. It holds that source's signal array, trade counts and APR, the
    ''' rating that FindBestRatings derives from them, and a flag marking sources that reported no
    ''' trades and need their statistics recalculated.
    ''' </summary>
    Private Structure TypeCalcData
      Dim anSig() As Integer
      Dim nNumLongs As Integer
      Dim nNumShorts As Integer
      Dim fAPR As Single
      Dim fRating As Single
      Dim bCalcStats As Boolean
    End Structure
#End Region

#Region " Parameters : "


    ''' <summary>
    ''' With enuBestScore no ratings are computed; the scores already on the vote lines are used as
    ''' they stand.
    ''' </summary>
    Private mnVoteMethod As CBlockVoting.enuVoteMethod

    ''' <summary>
    ''' Fixed cutoff. It is also what AnalyzePC records as nAdvCutoff when the cutoff is not
    ''' optimized, and what AdvisorCutOff returns.
    ''' </summary>
    Private mnMinAdvisor As Integer
    ''' <summary>
    ''' Optimized cutoff, loaded from or saved to the result store under an "OptAdvisor" key. It is
    ''' set to 100 when there is no optimization interval.
    ''' </summary>
    Private mfMinOptAdvisor As Single
    Friend Enum enuCutoffType
      enuOptimized
      enuFixed
      enuAIScore
    End Enum
    ''' <summary>
    ''' Passed to GetSignal as the bar tolerance when checking whether a source signals at a bar.
    ''' CalcAdvisorRating also uses it to lower high scores.
    ''' </summary>
    Private mnTolerance As Integer
    Private mnCutoffType As enuCutoffType
    Private mnOptimizeBy As enuCalculationType
    ''' <summary>
    ''' moStopNBar and moStopNPP are the two stop candidates. The "Performance" parameter in
    ''' SetParameters decides which one is placed in moStops.
    ''' </summary>
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase
    Private mbReversingSignals As Boolean
    ''' <summary>
    ''' Stops applied both when recalculating source statistics and when the cutoff optimizer
    ''' evaluates candidates.
    ''' </summary>
    Private moStops As CBlockStops

#End Region

#Region " Public Interface "

    Friend Property Tolerance() As Integer
      Set(ByVal value As Integer)
        mnTolerance = value
      End Set
      Get
        Tolerance = mnTolerance
      End Get
    End Property

    Friend Property VoteMethod() As CBlockVoting.enuVoteMethod
      Set(ByVal Value As CBlockVoting.enuVoteMethod)
        mnVoteMethod = Value
      End Set
      Get
        VoteMethod = mnVoteMethod
      End Get
    End Property

    Public Overrides Function Name() As String
      Name = "Advisor Filtering"
    End Function

    Public Overrides Function Description() As String
      Description = "Filter the signals using advisor ratings"
    End Function

    Public Overrides Function LongDescription() As String
      LongDescription = "Filter the signals using the advisor ratings and specific cutoff values"
    End Function

    ''' <summary>
    ''' The block is not tied to a symbol or timeframe, so these report empty and zero.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
      Get
        Return ""
      End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
      Get
        Return 0
      End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Same as the full overload, with no open database or connection.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
      LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' The settings source is the open database's name when one is given, otherwise the strategy
    ''' path. An OptimizeBy value outside the four supported metrics is overwritten with net profit
    ''' before ApplySettings runs. After loading, the block matches storage, so it is marked clean.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, _
                                      ByVal oDb As DAO.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
      Dim oIniFile As CIni
      Dim nVal As enuCalculationType
      Dim sDBName As String


      If oDb Is Nothing Then
        sDBName = sStrategyPath
      Else
        sDBName = oDb.Name
      End If

      goProcess.ProcessMajor = TL("Loading: %1: %2", Path.GetFileNameWithoutExtension(sDBName), msUniqueID)
      oIniFile = New CIni(sDBName, msUniqueID, sStrategyPassWord, oDb)

      nVal = oIniFile.LoadData("General", "OptimizeBy", CInt(enuCalculationType.enuOptNetProfit))
      If nVal <> enuCalculationType.enuOptimizeMaxAPR And _
         nVal <> enuCalculationType.enuOptNetProfit And _
         nVal <> enuCalculationType.enuOptProfitPerTrade And _
         nVal <> enuCalculationType.enuOptNumTrades Then
        oIniFile.SaveData("General", "OptimizeBy", CInt(enuCalculationType.enuOptNetProfit))
      End If

      ApplySettings(oIniFile)
      ' 1/1/1970 is the default ApplySettings uses when no date is stored. A real date is stamped
      ' and saved so later NeedToOptimize checks have a reference point.
      If mdSettingsDate = #1/1/1970# Then
        mdSettingsDate = Now
        oIniFile.SaveData("General", "SettingsDate", mdSettingsDate)
      End If
      oIniFile.Dispose()
      mbDirty = False
    End Sub

    ''' <summary>
    ''' The settings date moves only when something changed. This keeps unchanged blocks from
    ''' invalidating their cached optimized cutoffs.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
      Dim oIniFile As CIni

      oIniFile = New CIni(sPath, msUniqueID)
      goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)

      If mbDirty Then mdSettingsDate = Now
      SaveINISettings(oIniFile)

      mbDirty = False
      oIniFile.Dispose()
    End Sub

    ''' <summary>
    ''' Forwards to EditSettingsEx without parameter or block delegates.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
      Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Modal dialog. The control's values are copied back only on OK, so Cancel leaves every field
    ''' untouched.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
      Dim oUI As frmBlockAdvisorFiltering
      Dim bOK As Boolean

      oUI = New frmBlockAdvisorFiltering
      InitUI(oUI.ctlAdvisorFiltering1, delAddParam)
      bOK = (oUI.ShowDialog() = System.Windows.Forms.DialogResult.OK)
      If bOK Then GetValuesFromUI(oUI.ctlAdvisorFiltering1)
      oUI.Dispose()
      Return bOK
    End Function

    ''' <summary>
    ''' Removes the block's stored settings by dropping the table named after msUniqueID from the
    ''' Jet database at sPath. It does nothing when the table is absent.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
      Dim oConn As CADOConnection

      oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
      oConn.Open()
      If oConn.TableExists(msUniqueID) Then
        oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
      End If
      oConn.Close()
      oConn.Dispose()
    End Sub

    ''' <summary>
    ''' Each CPeriod serves as both key and value, and a CPeriod instance is the comparer. Because
    ''' SortedList.Add rejects duplicate keys, repeating a periodicity and compression pair throws.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
      Dim nPCIndex As Integer
      Dim oPeriod As CPeriod

      mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
      For nPCIndex = 0 To nNumPCs - 1
        oPeriod = New CPeriod(CType(anPeriodicity.GetValue(nPCIndex), enuPeriodicity), CType(anCompression.GetValue(nPCIndex), Short))
        mcolTimeframes.Add(oPeriod, oPeriod)
      Next nPCIndex
    End Sub

    ''' <summary>
    ''' Names the optimizer may set through SetParameters. Term and NumBars feed the two stops, and
    ''' Performance picks between them.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
      colList.Add("MinAdvisor", enuFieldType.enuInteger)
      colList.Add("CutoffType", enuFieldType.enuInteger)
      colList.Add("Performance", enuFieldType.enuInteger)
      colList.Add("OptimizeBy", enuFieldType.enuInteger)
      colList.Add("Term", enuFieldType.enuInteger)
      colList.Add("NumBars", enuFieldType.enuInteger)
      colList.Add("ReversingSignal", enuFieldType.enuBoolean)
    End Sub

    ''' <summary>
    ''' Only keys present in colList change state. Term and NumBars are applied first, so the stop
    ''' chosen by Performance already carries its new length. Performance 0 installs a new
    ''' CBlockStops holding the NPP stop; any other value installs the N-bar stop. If the chosen
    ''' stop is Nothing, moStops is left as it was.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)
      If colList.Contains("MinAdvisor") Then mnMinAdvisor = colList.Item("MinAdvisor")
      If colList.Contains("CutoffType") Then mnCutoffType = colList.Item("CutoffType")
      If colList.Contains("OptimizeBy") Then mnOptimizeBy = colList.Item("OptimizeBy")
      If colList.Contains("Term") AndAlso moStopNPP IsNot Nothing Then moStopNPP.Term = colList.Item("Term")
      If colList.Contains("NumBars") AndAlso moStopNBar IsNot Nothing Then moStopNBar.Term = colList.Item("NumBars")
      If colList.Contains("Performance") Then
        If CInt(colList.Item("Performance")) = 0 Then
          If moStopNPP IsNot Nothing Then
            moStops = New CBlockStops
            moStops.AddStop(moStopNPP)
          End If
        Else
          If moStopNBar IsNot Nothing Then
            moStops = New CBlockStops
            moStops.AddStop(moStopNBar)
          End If
        End If
      End If
      If colList.Contains("ReversingSignal") Then mbReversingSignals = colList.Item("ReversingSignal")
    End Sub

    ''' <summary>
    ''' Copies settings from another strategy's .ots file under UserAppPath\Strategies. It uses the
    ''' per-index strategy and ID when asStrategy is given, otherwise the base strategy with the
    ''' base ID at nIndex. When saving, the table is dropped first so the base strategy ends up with
    ''' exactly these settings.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
      Dim oIni As CIni
      Dim sPath As String
      Dim sStrat As String, sID As String

      If asStrategy Is Nothing Then
        sStrat = sBaseStrategy
        sID = asBaseUniqueID(nIndex)
      Else
        sStrat = asStrategy(nIndex)
        sID = asUniqueID(nIndex)
      End If

      sPath = UserAppPath & "\Strategies\" & sStrat & ".ots"
      oIni = New CIni(sPath, sID, "", Nothing)
      ApplySettings(oIni)
      oIni.Dispose()

      If bSaveSettings Then
        sPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
        DeleteSettings(sPath)
        SaveSettings(sPath, True)
      End If
    End Sub

#Region " Analyze/UI : "

    ''' <summary>
    ''' Wraps the periodicity and compression in a CPeriod and does all the work in AnalyzePC. The
    ''' score arrays are not touched.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
      Dim oPeriod As CPeriod

      oPeriod = New CPeriod(nPeriodicity, nCompression)
      AnalyzePC(oSignals, oPeriod, oDP, oSymbol, oResult, bOptimize, lStartRec, lNumRec, tSettings)
    End Sub

    ''' <summary>
    ''' This block draws nothing and reacts to no track or vote clicks, so these handlers are empty.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)

    End Sub


    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)

    End Sub


#End Region

#End Region

#Region " Friend Interface "
    ''' <summary>
    ''' True when no cutoff search is needed: AI-score mode, or a fixed cutoff of 0, which removes
    ''' no signal with a non-negative score.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
      Return mnCutoffType = enuCutoffType.enuAIScore OrElse (mnCutoffType = enuCutoffType.enuFixed And mnMinAdvisor = 0)
    End Function

    Friend Sub InitUI(ByVal oCtl As ctlAdvisorFiltering, ByVal delAddparam As DelegateAddStrategyFinderParameter)
      oCtl.Initialize(mnMinAdvisor, mnCutoffType, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy, delAddparam)
    End Sub

    ''' <summary>
    ''' Settings are captured into in-memory CIni objects before and after reading the control. The
    ''' block becomes dirty only if the two differ, or if it was already dirty. moStops must already
    ''' exist, because the reversing flag is pushed into it here.
    ''' </summary>
    Friend Sub GetValuesFromUI(ByVal oCtl As ctlAdvisorFiltering)
      Dim oIniBefore As CIni, oIniAfter As CIni
      oIniBefore = New CIni
      oIniAfter = New CIni
      SaveINISettings(oIniBefore)
      oCtl.GetValues(mnMinAdvisor, mnCutoffType, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy)
      moStops.ReversingSignals = mbReversingSignals
      SaveINISettings(oIniAfter)
      mbDirty = mbDirty Or oIniAfter.CompareTo(oIniBefore) <> 0
    End Sub

    ''' <summary>
    ''' The counterpart of ApplySettings, used for file saves, serialization and change detection.
    ''' Stop and optimize-by values are written by ctlOptimizationMetrics, so the format matches its
    ''' LoadSettings.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)
      oIni.SaveData("General", "MinAdvisor", mnMinAdvisor)
      oIni.SaveData("General", "CutoffType", CInt(mnCutoffType))
      ctlOptimizationMetrics.SaveSettings(oIni, moStopNBar, moStopNPP, mbReversingSignals, mnOptimizeBy)
      oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    Private Sub ApplySettings(ByVal oIni As CIni)
      Dim bOptimizeAdvisor As Boolean
      ' With no stored value the minimum is 0, which with a fixed cutoff keeps every signal.
      mnMinAdvisor = oIni.LoadData("General", "MinAdvisor", 0)

      'Optimize advisor was added recently as a check box. It has been replaced by the choosing 'Fixed' or Optimized for the CutoffType.
      'If CutOff type is Fixed and optimizeAdvisor is true, set CutoffType to Optimized
      bOptimizeAdvisor = oIni.LoadData("General", "OptimizeAdvisor", False)
      mnCutoffType = oIni.LoadData("General", "CutoffType", CInt(IIf(bOptimizeAdvisor, enuCutoffType.enuOptimized, enuCutoffType.enuFixed)))
      ' Loads the stops, the reversing flag and the optimize-by metric, defaulting the metric to
      ' net profit.
      ctlOptimizationMetrics.LoadSettings(oIni, moStops, moStopNBar, moStopNPP, False, mbReversingSignals, True, mnOptimizeBy, enuCalculationType.enuOptNetProfit)
      ' The 1/1/1970 default is the sentinel that LoadSettings replaces with the current time.
      mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

    End Sub

    ''' <summary>
    ''' Core filter for one period. It collects sources, rates them, scores each signalled bar,
    ''' applies a fixed or optimized cutoff, and writes the vote lines back only when something
    ''' changed. nLabel records the last step reached. On any runtime error the handler logs it with
    ''' the working state, and the error is not raised again.
    ''' </summary>
    Private Sub AnalyzePC(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, ByVal oDP As CNSDPBase, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal bOptimize As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings)
      On Error GoTo L_ErrorHandler
      Dim oOTDP As COTDPBase
      Dim atData() As TypeCalcData
      Dim nNumData As Integer
      Dim nNumSig As Integer
      Dim nIndex As Integer
      Dim oTStats As TSTATS
      Dim nOptStartRec As Integer
      Dim nOptNumRec As Integer

      Dim anSig() As Integer
      Dim atPatternInfo() As TypePatternSystemInfo
      Dim abAdvRatings() As Boolean
      Dim anScore() As Short
      Dim nTmpScore As Short
      Dim bDirty As Boolean
      Dim bAdvisorChanged As Boolean
      Dim oSigSign As enuSigSign
      Dim anLongVoteLine() As Short
      Dim anShortVoteLine() As Short
      Dim bForceOptimization As Boolean
      Dim bCalcStats As Boolean
      Dim fClose() As Single
      Dim nTBO() As Integer
      Dim nNumBarsPerYear As Integer
      Dim nLabel As Integer = 1

      ' -----------------------------------------------------------------------------
      ' First, figure how many signals we're going to have to evaluate
      ' -----------------------------------------------------------------------------

      nNumSig = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anSig, atPatternInfo, anLongVoteLine, anShortVoteLine)
      ' Signal arrays and both vote lines are read for the whole data range, so they are indexed
      ' by absolute record number. With no voted signals there is nothing to filter.
      If nNumSig = 0 Then Return
      nLabel = 2
      ' Starts with room for 33 sources. AddSignalsToCalc grows the array as needed, and nNumData
      ' is the count actually filled.
      ReDim atData(32)

      ' -----------------------------------------------------------------------------
      ' For each analyzer that voted a signal, get some related data
      ' -----------------------------------------------------------------------------

      If oSignals.NumChildSignals = 0 Then
        ' First, when there is just one signal
        AddSignalsToCalc(oSignals, oPeriod, tSettings.dBTEndDate, nStartRec, nNumRec, atData, nNumData, bCalcStats)
        nLabel = 3
      Else
        ' Second, when there are more signals
        For nIndex = 0 To oSignals.NumChildSignals - 1
          ' Every child adds at most one entry when it votes, or one per closed track when it does
          ' not, so nNumData counts sources across all children.
          AddSignalsToCalc(oSignals.ChildSignals(nIndex), oPeriod, tSettings.dBTEndDate, nStartRec, nNumRec, atData, nNumData, bCalcStats)
          nLabel = 4
        Next nIndex
      End If

      ' -----------------------------------------------------------------------------
      ' If there are no data to base our probabilities, skip to the next PC
      ' -----------------------------------------------------------------------------

      If nNumData = 0 Then Return

      ' -----------------------------------------------------------------------------
      ' Optimize then calculate ajusted score for each advisor
      ' -----------------------------------------------------------------------------

      If Not (mnVoteMethod = CBlockVoting.enuVoteMethod.enuBestScore) Then
        ' Statistics are recomputed only if at least one source reported no trades. The
        ' optimization interval found here is reused later, so the cutoff search does not ask for
        ' it again.
        If bCalcStats Then
          nLabel = 5
          oOTDP = CType(oDP, COTDPBase)
          fClose = CType(oOTDP, CNSDPBase).ArrClose
          nTBO = oOTDP.ArrTBO
          nNumBarsPerYear = oOTDP.TradePeriodPC.NumBarsPerYear
          GetOptimizationIntervals(oDP, tSettings, nOptStartRec, nOptNumRec, 0, 0)

          For nIndex = 0 To nNumData - 1
            If atData(nIndex).bCalcStats Then
              ' Optimize
              CalcStatistics(oDP, fClose, nTBO, nNumBarsPerYear, nOptStartRec, nOptNumRec, atData(nIndex))
              nLabel = 6
            End If
          Next
        End If

        ' Turns each source's trade count and APR into its rating weight. This must run before any
        ' CalcAdvisorRating call.
        FindBestRatings(oDP.SymbolType, atData, nNumData)
        nLabel = 7
      End If

      ' -----------------------------------------------------------------------------
      ' Final advisor rating calculations.
      ' -----------------------------------------------------------------------------

      ReDim abAdvRatings(100)
      ' abAdvRatings marks which scores from 0 to 100 occur, so Optimizator can skip candidate
      ' cutoffs that no bar has. anScore keeps each bar's score for the optimizer.
      ReDim anScore(nNumSig - 1)

      nLabel = 8
      For nIndex = nStartRec + nNumRec - 1 To nStartRec Step -1
        oSigSign = SigSign(anSig.GetValue(nIndex))
        nLabel = 9
        If oSigSign Then
          nLabel = 10
          If Not (mnVoteMethod = CBlockVoting.enuVoteMethod.enuBestScore) Then
            nLabel = 11
            If Not (mnCutoffType = enuCutoffType.enuAIScore) Then
              nTmpScore = CalcAdvisorRating(oSigSign, nIndex, atData, nNumData, mnTolerance)
              If nTmpScore <> CShort(IIf(oSigSign = enuSigSign.Long, anLongVoteLine.GetValue(nIndex), anShortVoteLine.GetValue(nIndex))) Then
                nLabel = 12
                If oSigSign = enuSigSign.Long Then
                  anLongVoteLine.SetValue(nTmpScore, nIndex)
                Else
                  anShortVoteLine.SetValue(nTmpScore, nIndex)
                End If
                bDirty = True
              End If
            End If
          Else
            nLabel = 13
            nTmpScore = CShort(IIf(oSigSign = enuSigSign.Long, anLongVoteLine.GetValue(nIndex), anShortVoteLine.GetValue(nIndex)))
          End If
          ' Fixed cutoff: with mnMinAdvisor 50, a bar scoring 47 loses its signal here.
          If mnCutoffType = enuCutoffType.enuFixed And nTmpScore < mnMinAdvisor Then
            nLabel = 14
            anSig.SetValue(0S, nIndex)
            bDirty = True
          End If
          ' Scores from CalcAdvisorRating lie between 1 and 99, inside abAdvRatings' bounds.
          abAdvRatings(nTmpScore) = True
          anScore(nIndex) = nTmpScore
          nLabel = 15
        End If
      Next

      ' -----------------------------------------------------------------------------
      ' determine if we can advisor optimal cuttoff can be re-used, or if
      ' we need to re-optimize it
      ' -----------------------------------------------------------------------------

      bForceOptimization = NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)

      ' -----------------------------------------------------------------------------
      If mnCutoffType = enuCutoffType.enuOptimized Then
        nLabel = 16
        ' The cutoff is re-optimized when the caller asks, when NeedToOptimize reports stale
        ' settings, or when no cutoff is cached for this periodicity, compression and backtest end
        ' date. The cache key gets the dynamic confirm ID appended when that ID is non-zero.
        ' Otherwise LoadFloat supplies mfMinOptAdvisor.
        If bOptimize Or bForceOptimization Or Not oResult.LoadFloat(oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "OptAdvisor" & TIIf(tSettings.nDynamicConfirmId <> 0, tSettings.nDynamicConfirmId.ToString, ""), mfMinOptAdvisor) Then
          ' -----------------------------------------------------------------------------
          ' Optimize by searching for the score that maximizes the return
          ' -----------------------------------------------------------------------------

          If nOptNumRec = 0 Then
            GetOptimizationIntervals(oDP, tSettings, nOptStartRec, nOptNumRec, 0, 0)
          End If
          ' Without an interval the cutoff becomes 100 and is not cached. Any bar whose vote-line
          ' score is below 100 then loses its signal in the pass below.
          If nOptNumRec > 0 Then
            bAdvisorChanged = OptimizeAdvisor(oDP, oSymbol, anSig, anScore, abAdvRatings, nOptStartRec, nOptNumRec, mfMinOptAdvisor)
            oResult.SaveFloat(oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "OptAdvisor" & TIIf(tSettings.nDynamicConfirmId <> 0, tSettings.nDynamicConfirmId.ToString, ""), mfMinOptAdvisor)
          Else
            mfMinOptAdvisor = 100
          End If
        End If
        nLabel = 17
        ' The cutoff is stored in the voted statistics as nAdvCutoff for later readers. A forward
        ' pass then clears signals whose vote-line score, which may have been rewritten above, is
        ' below it.
        oSignals.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, oTStats)
        oTStats.nAdvCutoff = mfMinOptAdvisor
        oSignals.SetVotedStatistics(oPeriod.Periodicity, oPeriod.Compression, oTStats)
        For nIndex = nStartRec To nStartRec + nNumRec - 1
          oSigSign = SigSign(anSig.GetValue(nIndex))
          If oSigSign Then
            If CShort(IIf(oSigSign = enuSigSign.Long, anLongVoteLine.GetValue(nIndex), anShortVoteLine.GetValue(nIndex))) < oTStats.nAdvCutoff Then
              nLabel = 18
              anSig.SetValue(0S, nIndex)
              bDirty = True
            End If
          End If
        Next
      Else
        ' Fixed or AI-score mode only records the minimum as the cutoff; fixed filtering was
        ' already done in the scoring loop.
        oSignals.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, oTStats)
        oTStats.nAdvCutoff = mnMinAdvisor
        oSignals.SetVotedStatistics(oPeriod.Periodicity, oPeriod.Compression, oTStats)
      End If

      nLabel = 19
      ' Vote lines and signals are written back only when a score or signal actually changed.
      If bDirty Then
        oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, anSig, atPatternInfo, anLongVoteLine, anShortVoteLine)
      End If
      tSettings.bOptimized = bForceOptimization
      nLabel = 20

      Exit Sub

L_ErrorHandler:
      ' Logs each value on its own line so the failing step and its inputs can be matched
      ' afterwards.
      Log("CBlockAdvisorFiltering nLabel " & nLabel)
      Log("CBlockAdvisorFiltering nStartRec" & nStartRec)
      Log("CBlockAdvisorFiltering nNumRec" & nNumRec)
      Log("CBlockAdvisorFiltering oDP Symbol" & oDP.Symbol)
      Log("CBlockAdvisorFiltering oDP Periodicity" & oDP.Periodicity)
      Log("CBlockAdvisorFiltering oDP Compression" & oDP.Compression)
      Log("CBlockAdvisorFiltering nNumSig" & nNumSig)
      Log("CBlockAdvisorFiltering nSigSign " & oSigSign)
      Log("CBlockAdvisorFiltering mnVoteMethod" & mnVoteMethod)
      Log("CBlockAdvisorFiltering nScore" & nTmpScore)
      Log("CBlockAdvisorFiltering abAdvRatings(nScore)" & abAdvRatings(nTmpScore))
      Log("CBlockAdvisorFiltering bForceOptimize" & bForceOptimization)
      Log("CBlockAdvisorFiltering tStats.nAdvCutoff" & oTStats.nAdvCutoff)
      Log("CBlockAdvisorFiltering bDirty" & bDirty)
      Log("CBlockAdvisorFiltering tSettings" & tSettings.bOptimized)
      Log("CBlockAdvisorFiltering atData" & atData.Length)

    End Sub

    ''' <summary>
    ''' Adds data for one signal source. A voting source counts only if it passed and has signals in
    ''' the range; its counts and APR come from its voted statistics, and zero trades flags it for
    ''' recalculation. A non-voting source adds one entry per closed track with signals, taking
    ''' statistics up to the backtest end date; these are never recalculated. bCalcStats accumulates
    ''' over calls.
    ''' </summary>
    Private Sub AddSignalsToCalc(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, ByVal dBTEndDate As Date, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef atData() As TypeCalcData, ByRef nNumData As Integer, ByRef bCalcStats As Boolean)
      Dim bTemp As Boolean
      Dim nNumSig As Integer
      Dim nNumTrack As Integer
      Dim nTrack As Integer
      Dim ePeriodicity As enuPeriodicity
      Dim nCompression As Short
      Dim anSig() As Integer
      Dim oTStats As TypeSysStats
      Dim oTrackStats As TSTATS

      If oSignals.HasVote Then
        ' Get some data form the existing strategy

        If oSignals.VotedPassed Then
          nNumSig = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, anSig, Nothing, Nothing, Nothing)
          If nNumSig > 0 Then
            ' Grows only when full. Example: with entries 0 to 32 in use and nNumData 33, the
            ' upper bound becomes 49.
            If nNumData > atData.Length - 1 Then ReDim Preserve atData(nNumData + 16)
            oSignals.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, oTrackStats)
            atData(nNumData).nNumLongs = oTrackStats.btnl
            atData(nNumData).nNumShorts = oTrackStats.btns
            atData(nNumData).fAPR = oTrackStats.btapr
            ' Stores a reference to the source's signal array; CalcStatistics copies it before
            ' applying stops.
            atData(nNumData).anSig = anSig
            atData(nNumData).bCalcStats = oTrackStats.btnl + oTrackStats.btns = 0
            bCalcStats = bCalcStats Or atData(nNumData).bCalcStats
            nNumData = nNumData + 1
          End If
        End If
      Else

        nNumTrack = oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression)

        For nTrack = 0 To nNumTrack - 1
          nNumSig = oSignals.TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, nTrack, nStartRec, nNumRec, Nothing, bTemp, False, ePeriodicity, nCompression, anSig, 0)
          ' The track reports its own timeframe, and tracks of a different periodicity or
          ' compression are ignored.
          If ePeriodicity = oPeriod.Periodicity And nCompression = oPeriod.Compression Then
            If bTemp And nNumSig > 0 Then
              ' If this track has been closed, include it
              If nNumData > atData.Length - 1 Then ReDim Preserve atData(nNumData + 16)
              oSignals.TrackStatistics(oPeriod.Periodicity, oPeriod.Compression, nTrack, dBTEndDate, oTStats)
              atData(nNumData).nNumLongs = oTStats.nl
              atData(nNumData).nNumShorts = oTStats.ns
              atData(nNumData).fAPR = oTStats.fAPR
              atData(nNumData).anSig = anSig

              atData(nNumData).bCalcStats = False
              nNumData = nNumData + 1
            End If
          End If
        Next
      End If

    End Sub

    ''' <summary>
    ''' Stops are applied from nStartRec to the end of the copied signals, and profit statistics are
    ''' then taken over the optimization interval. If ApplyStops returns False, the source keeps the
    ''' zero-trade figures it came with.
    ''' </summary>
    Private Sub CalcStatistics(ByVal oDP As CNSDPBase, ByVal afClose() As Single, ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef tData As TypeCalcData)
      Dim anSig() As Integer
      Dim oStats As TypeProfitStats

      ' Duplicate signals
      ReDim anSig(tData.anSig.Length - 1)
      tData.anSig.CopyTo(anSig, 0)

      ' Apply stops
      If moStops.ApplyStops(oDP, anSig, Nothing, Nothing, anSig.Length, nStartRec, anSig.Length - 1, False, False) Then
        ' Calculate APR
        oStats.Calculate(anSig, afClose, alTBO, nNumBarsPerYear, oDP.ProfitData, nStartRec, nNumRec)
        tData.fAPR = oStats.fAPR
        tData.nNumLongs = oStats.nNumLongs
        tData.nNumShorts = oStats.nNumShorts
      End If

    End Sub

    ''' <summary>
    ''' Runs COptimizator over candidate cutoffs on a copy of the data provider, made with nStartRec
    ''' + nNumRec as the record count. The scores and rating flags reach the Optimizator callback
    ''' through oListArgs. fOptAdvisor starts at 100. Failures are logged with the data ranges and
    ''' raised again.
    ''' </summary>
    Private Function OptimizeAdvisor(ByVal oDP As CNSDPBase, ByVal oSymbol As LandeBex, ByVal anSig() As Integer, ByVal anScore() As Short, ByVal abAdvRatings() As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef fOptAdvisor As Single) As Boolean
      Dim oOTDP As COTDPBase
      Dim oListArgs As New SortedList
      Dim nNumSig As Integer
      Dim nDPNumRec As Integer

      fOptAdvisor = 100

      Try
        nNumSig = nStartRec + nNumRec
        nDPNumRec = oDP.NumRec
        oOTDP = CType(CType(oDP, CDP).Copy(nNumSig), COTDPBase)
        oListArgs.Add("AdvRatings", abAdvRatings)
        oListArgs.Add("AdvValues", anScore)
        OptimizeAdvisor = COptimizator.OptimizeRangeParam(moStops, oOTDP, oSymbol, anSig, anScore, anScore, nNumSig, True, nStartRec, nNumRec, mnOptimizeBy, 0, 100, 1, 0, fOptAdvisor, AddressOf Optimizator, oListArgs)
      Catch e As Exception
        Log(String.Format("{0};{1} {2}/{3}: OptimizeAdvisor failed. DPNumRec={4}, StartRec={5}, NumRec={6}, NumSig={7}, anSig.Length={8}", _
                          oDP.Exchange, oDP.Symbol, oDP.Periodicity, oDP.Compression, nDPNumRec, nStartRec, nNumRec, nNumSig, anSig.Length))
        Throw e
      End Try
    End Function

    ''' <summary>
    ''' Callback for one candidate cutoff. If no bar has exactly that score, the signals are left
    ''' alone and False is returned. Otherwise every signal scoring below the candidate is cleared.
    ''' Example: candidate 60 clears a bar scored 55 and returns True.
    ''' </summary>
    Private Function Optimizator(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oListArgs As SortedList, ByVal nParamIndex As Integer, ByVal fParamValue As Single) As Boolean
      Dim nSig As Integer
      Dim abAdvRatings() As Boolean
      Dim anScore() As Short
      Dim nScore As Short
      Dim bDirty As Boolean

      abAdvRatings = CType(oListArgs.Item("AdvRatings"), Boolean())
      anScore = CType(oListArgs.Item("AdvValues"), Short())
      nScore = fParamValue
      If abAdvRatings(nScore) Then
        For nSig = 0 To nNumSig - 1
          If anScore(nSig) < nScore Then
            bDirty = True
            anSig(nSig) = 0
          End If
        Next nSig
      End If
      Return bDirty
    End Function

    ''' <summary>
    ''' Rating = sample factor × APR penalty. Example: 12 trades gives 1 − e^(0.02−2) ≈ 0.862, so
    ''' the sample factor is about 0.931, and an APR of 20 becomes about 18.62. For forex that gives
    ''' 5 × (7 + √30.79) / 100 ≈ 0.627, so the rating is about 0.584. The penalty rises from 0.40
    ''' just above zero APR to 1 at 105 (or 210 for the second group), where √169 = 13.
    ''' </summary>
    Private Sub FindBestRatings(ByVal nSymbolType As enuSymbolType, ByVal atData() As TypeCalcData, ByVal nNumData As Integer)
      Dim nNumSig As Integer
      Dim fPredAPR As Single
      Dim nNumTrades As Double
      Dim dLinealFactor As Double
      Dim dProbabilityPenalty As Double
      Dim dSampleLimit As Double

      For nNumSig = 0 To nNumData - 1
        nNumTrades = atData(nNumSig).nNumLongs + atData(nNumSig).nNumShorts
        dLinealFactor = 1 - Math.Exp(0.02 - nNumTrades / 6)
        dSampleLimit = 0.5 + 0.5 * dLinealFactor

        ' Calculate the mean total APR using probability
        fPredAPR = atData(nNumSig).fAPR * dSampleLimit

        ' Calculate the penalty to the score if the number of trades is low
        Select Case nSymbolType
          Case enuSymbolType.enuForex, enuSymbolType.enuIndex, enuSymbolType.enuStock, enuSymbolType.enuCommodity,
               enuSymbolType.enuFuture, enuSymbolType.enuETF, enuSymbolType.enuFund
            If fPredAPR <= 0 Then
              dProbabilityPenalty = 0.40         'set the penalty to max
            ElseIf fPredAPR >= (7 * 15) Then
              dProbabilityPenalty = 1            'set the penalty to zero
            Else
              dProbabilityPenalty = 5 * (7 + Math.Sqrt(8 * fPredAPR / 5 + 1))
              dProbabilityPenalty /= 100
            End If
          Case enuSymbolType.enuFocus, enuSymbolType.enuDJIndex, enuSymbolType.enuTrueIndex, enuSymbolType.enuSector
            If fPredAPR <= 0 Then
              dProbabilityPenalty = 0.40         'set the penalty to max
            ElseIf fPredAPR >= (7 * 30) Then
              dProbabilityPenalty = 1            'set the penalty to zero
            Else
              dProbabilityPenalty = 5 * (7 + Math.Sqrt(4 * fPredAPR / 5 + 1))
              dProbabilityPenalty /= 100
            End If
        End Select
        ' Calculate the rating when the advisor votes the signal
        atData(nNumSig).fRating = dSampleLimit * dProbabilityPenalty
        If atData(nNumSig).fRating < 0 Then atData(nNumSig).fRating = 0.001
      Next nNumSig
    End Sub

    ''' <summary>
    ''' Combines source ratings as competing odds: an agreeing source multiplies success by its
    ''' rating and failure by the rest, and a disagreeing source does the reverse. Sources with no
    ''' signal at the bar change nothing. Example: agreeing ratings 0.6 and 0.7 give 0.42 / (0.42 +
    ''' 0.12) ≈ 0.778. With tolerance 0 this becomes 77.8 − 4.5 = 73.3, rounded to 73.
    ''' </summary>
    Private Function CalcAdvisorRating(ByVal nSigSign As enuSigSign, ByVal nRec As Integer, ByVal atData() As TypeCalcData, ByVal nNumData As Integer, ByVal nTolerance As Integer) As Short
      Dim nNumSig As Integer
      Dim fProbability As Double
      Dim nNumSuccess As Integer

      Dim dSuccess As Double
      Dim dFailure As Double
      Dim dTotalFactor As Double
      Dim dMaxScore As Double
      Dim dLongTermBase As Double
      Dim dIntegerPart As Double
      Dim dDecimalPart As Double
      Dim tempSigSign As enuSigSign

      dSuccess = 1
      dFailure = 1
      For nNumSig = 0 To nNumData - 1
        tempSigSign = SigSign(GetSignal(nRec, atData(nNumSig).anSig, nTolerance, False))
        If tempSigSign Then
          If tempSigSign = nSigSign Then
            dSuccess *= atData(nNumSig).fRating
            dFailure *= 1 - atData(nNumSig).fRating
            nNumSuccess += 1
          Else
            dFailure *= atData(nNumSig).fRating
            dSuccess *= 1 - atData(nNumSig).fRating
          End If
        End If
      Next nNumSig
      ' The sum can be zero only when opposing sources hold ratings of exactly 1.
      If dSuccess + dFailure > 0 Then
        fProbability = dSuccess / (dSuccess + dFailure)
      Else
        fProbability = 0
      End If

      ' Let's be a little bit more conservative on the optimism
      If fProbability >= 0.99 Then
        If fProbability >= 0.99999 Then
          fProbability = 99
        Else
          ' Near-certain results are capped. Example: 0.995 with tolerance 0 gives 90 + 5.30 ×
          ' 0.972 ≈ 95.15, so the score is 95 rather than 99.5.
          dTotalFactor = Math.Log(1 - fProbability)
          dLongTermBase = Math.Exp((nTolerance + 1) / -35)
          dMaxScore = 90 - dTotalFactor * dLongTermBase
          fProbability *= 100
          fProbability = Math.Min(dMaxScore, fProbability)
        End If
      Else
        If fProbability < 0.3 Then
          fProbability *= 100
        Else
          fProbability = (fProbability - 0.045) * 100 - Math.Log(nTolerance + 1) / 1.1
        End If
      End If

      ' Integerize the result
      dIntegerPart = Math.Floor(fProbability)
      dDecimalPart = fProbability - dIntegerPart
      ' A fraction of exactly .5 rounds down. Example: with no agreeing source the probability is
      ' 0.5, which becomes 45.5 and then 45.
      fProbability = dIntegerPart + CDbl(IIf(dDecimalPart > 0.5, 1, 0))

      ' Check for limits
      If fProbability < 1 Then
        fProbability = 1
      ElseIf fProbability > 99 Then
        fProbability = 99
      End If
      CalcAdvisorRating = fProbability
    End Function

    ''' <summary>
    ''' Reads the cached optimized cutoff with the same key AnalyzePC uses. The value stays 0 when
    ''' not in optimized mode or when LoadFloat supplies nothing.
    ''' </summary>
    Friend Sub SetupVoteProbe(ByRef oFilteringProbe As ctlBlockAdvisorFilteringProbe, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal tSettings As TypeAnalyzeSettings)
      Dim fMinOptAdvisor As Single
      fMinOptAdvisor = 0.0F
      If mnCutoffType = enuCutoffType.enuOptimized Then
        oResult.LoadFloat(oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "OptAdvisor" & TIIf(tSettings.nDynamicConfirmId <> 0, tSettings.nDynamicConfirmId.ToString, ""), fMinOptAdvisor)
      End If
      oFilteringProbe.SetupVoteProbe(oDP, oSignals, nRec, mnOptimizeBy, mnMinAdvisor, fMinOptAdvisor, mnCutoffType)
    End Sub

    ''' <summary>
    ''' The optimized value is whatever AnalyzePC last set on this instance.
    ''' </summary>
    Friend Function AdvisorCutOff() As Single
      If mnCutoffType = enuCutoffType.enuOptimized Then
        Return mfMinOptAdvisor
      Else
        Return mnMinAdvisor
      End If
    End Function
#End Region
  End Class
End Namespace
