' Implements a voting-engine strategy block that ranks a parent signal set's child systems and
' tracks, then marks each one as passed or not. Ranking is by one performance measure: hit rate,
' APR, net profit or average per trade. Filtering uses bit-flag minimums, and an optional cap
' limits how many systems stay active. Settings persist through CIni in three ways: strategy files
' via LoadSettings and SaveSettings, binary serialization, and SetParameters. Analyze hands the
' signals to AnalyzePC, which builds a SortedList ordered by the TypeSortSignals comparer and
' writes pass states back in rank order. Edit dialogs exchange values with ctlBlockSystemRanking
' through InitUI and GetValuesFromUI.
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports CallaRo
Imports PelviLix

<Serializable()> _
Public Class CBlockSystemRanking
	Inherits CStrategyBlockBase
	Implements ISerializable

	'****
	'Rank signals
	Friend Enum enuSystemRate
		''' <summary>
		''' Members after enuHitRate take the next integers, so APR is 2, NetProfit 3, AvgPerTrade 4
		''' and None 5; these integers are what SaveINISettings writes and ApplySettings reads back.
		''' </summary>
		enuHitRate = 1
        enuAPR
        enuNetProfit
        enuAvgPerTrade
        enuNone
    End Enum
	''' <summary>
	''' Bit flags combined with Or, so several minimum filters can be active at once; for example,
	''' the constructor default of HitRate Or APR is stored as 3.
	''' </summary>
	Friend Enum enuSystemFilter
		enuNone = 0
		enuHitRate = 1
		enuAPR = 2
		enuAvgPerTrade = 4
        enuNumSignals = 8
    End Enum

    ''' <summary>
    ''' Ranking measure in force; it is passed to the comparer that orders entries in AnalyzePC.
    ''' </summary>
    Private mnRateBy As enuSystemRate
    ''' <summary>
    ''' Fallback used by ApplySettings when no stored RateSystemsBy value exists.
    ''' </summary>
    Private mnDefaultRateBy As enuSystemRate
    ''' <summary>
    ''' Active filter flags, tested bit by bit in CheckFilter, Description and DoVoteProbe.
    ''' </summary>
    Private mnFilterBy As enuSystemFilter
    Private mnDefaultFilterBy As enuSystemFilter
    ''' <summary>
    ''' Minimum thresholds checked by CheckFilter; a value below a threshold fails the entry only
    ''' when the matching flag is set in mnFilterBy.
    ''' </summary>
    Private mfMinHitRate As Single
    Private mfMinAPR As Single
    Private mfMinAvgPerTrade As Single
    Private mnMinSignals As Integer


    ''' <summary>
    ''' When True, AnalyzePC lets only the first mnMaxActive ranked entries keep their filter
    ''' result.
    ''' </summary>
    Private mbLimitSystems As Boolean
    Private mbDefaultLimitSystems As Boolean
    Private mnMaxActive As Integer

    Public Sub New()
        MyBase.New()

        ' The full type name is the unique ID, and it also names the settings section and the
        ' table that DeleteSettings drops.
        msUniqueID = Me.GetType.ToString
        mcolTimeframes = New SortedList(New CPeriod, 5)

        ' Only the defaults are set here; the live values are filled in later by ApplySettings or
        ' SetParameters.
        mnDefaultRateBy = enuSystemRate.enuAPR
        mnDefaultFilterBy = enuSystemFilter.enuHitRate Or enuSystemFilter.enuAPR
        mbDefaultLimitSystems = True

        ' A new block starts dirty, so the first SaveSettings stamps a fresh settings date.
        mbDirty = True
    End Sub

#Region " Binary Serialization "
    ''' <summary>
    ''' Deserialization first runs the default constructor so that defaults and the timeframe list
    ''' exist. It then restores the settings from the CIni stored under "oIni", marks the block
    ''' dirty and stamps the current time.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Me.New()

        ApplySettings(DirectCast(oData.GetValue("oIni", GetType(CIni)), CIni))
        Me.mbDirty = True
        Me.mdSettingsDate = Now

    End Sub

    ''' <summary>
    ''' Serializes all settings as a single CIni built by SaveINISettings, so the stored shape
    ''' matches what the deserializing constructor reads.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, _
        ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData

        Dim oIni As New CIni

        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub

#End Region


#Region " Internal Properties "
    Friend Property DefaultRateBy() As enuSystemRate
        Get
            Return (mnDefaultRateBy)
        End Get
        Set(ByVal Value As enuSystemRate)
            mnDefaultRateBy = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only from outside; RateBy and FilterBy change only through ApplySettings, SetParameters
    ''' or GetValuesFromUI.
    ''' </summary>
    Friend ReadOnly Property RateBy() As enuSystemRate
        Get
            Return (mnRateBy)
        End Get
    End Property
    Friend ReadOnly Property FilterBy() As enuSystemFilter
        Get
            Return (mnFilterBy)
        End Get
    End Property

    Friend Property DefaultFilterBy() As enuSystemFilter
        Get
            Return (mnDefaultFilterBy)
        End Get
        Set(ByVal Value As enuSystemFilter)
            mnDefaultFilterBy = Value
        End Set
    End Property

    Friend Property DefaultLimitSystems() As Boolean
        Get
            Return mbDefaultLimitSystems
        End Get
        Set(ByVal Value As Boolean)
            mbDefaultLimitSystems = Value
        End Set
    End Property


#End Region

#Region " Public Shared Properties "
	''' <summary>
	''' Fixed display name returned for every instance.
	''' </summary>
	Public Overrides Function Name() As String
        Return ("Performance")
    End Function
    ''' <summary>
    ''' Builds a two-line summary: the ranking measure, then each active filter and the cap, joined
    ''' by commas. For example, APR ranking with HitRate and APR filters at 70 and 20 and a cap of 6
    ''' yields "Rank by APR", a line break, then "HR &gt; 70, APR &gt; 20, Sys = 6".
    ''' </summary>
    Public Overrides Function Description() As String

        Dim bUseComma As Boolean

        Description = TL("Rank by ")
        Select Case mnRateBy
            Case enuSystemRate.enuNone
                Description = Description & TL("None")
            Case enuSystemRate.enuAPR
                Description = Description & TL("APR")
            Case enuSystemRate.enuHitRate
                Description = Description & TL("HR")
            Case enuSystemRate.enuNetProfit
                Description = Description & TL("Net Profit")
            Case enuSystemRate.enuAvgPerTrade
                Description = Description & TL("Avg Per Trade")
        End Select

        Description = Description & vbCrLf

        ' The flag test converts the masked value to Boolean, so any nonzero bit counts as set.
        If (mnFilterBy And enuSystemFilter.enuHitRate) Then
            Description = Description & TL("HR > %1", mfMinHitRate.ToString)
            ' bUseComma records whether an earlier item was written, so separators appear only
            ' between items.
            bUseComma = True
        End If

        If (mnFilterBy And enuSystemFilter.enuAPR) Then
            If bUseComma = True Then
                Description = Description & ", "
            End If

            Description = Description & TL("APR > %1", mfMinAPR.ToString)
            bUseComma = True
        End If

        If (mnFilterBy And enuSystemFilter.enuAvgPerTrade) Then
            If bUseComma = True Then
                Description = Description & ", "
            End If

            Description = Description & TL("Avg Per Trade > %1", mfMinAvgPerTrade.ToString)
            bUseComma = True
        End If

        If (mnFilterBy And enuSystemFilter.enuNumSignals) Then
            If bUseComma = True Then
                Description = Description & ", "
            End If

            Description = Description & TL("Sig > %1", mnMinSignals.ToString)
            bUseComma = True

        End If

        ' The cap is shown only when limiting is on, whatever value mnMaxActive holds.
        If mbLimitSystems Then
            If bUseComma = True Then
                Description = Description & ", "
            End If

            Description = Description & TL("Sys = %1", mnMaxActive.ToString)
        End If

    End Function

    Public Overrides Function LongDescription() As String
        Return ("Ranks the systems by hit rate, APR or net profit, and filter the systems based on minimum hit rate, APR or number of signals")
	End Function

    ''' <summary>
    ''' The block is bound to no symbol or timeframe and exposes no tracks, vote or filters of its
    ''' own.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return ("")
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Return (0)
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return (False)
        End Get
    End Property
    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return (False)
        End Get
    End Property
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Return (False)
        End Get
    End Property
    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Return (False)
        End Get
    End Property

#End Region


#Region " Public Shared Functions "
    ''' <summary>
    ''' Loads from the strategy file alone by passing no database or connection.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
		LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
	End Sub

	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
		'****
		Dim sItem As String
		Dim oIni As CIni

		' An open database takes precedence over the path, both for the progress text and as the
		' CIni source.
		If oDB Is Nothing Then
			sItem = sStrategyPath
		Else
			sItem = oDB.Name
		End If
		goProcess.ProcessMajor = TL("Loading: %1: %2", IO.Path.GetFileNameWithoutExtension(sItem), msUniqueID)

        oIni = New CIni(sItem, msUniqueID, sStrategyPassWord, oDB)

        ApplySettings(oIni)
		' The 1/1/1970 date is the default ApplySettings returns when no date is stored; in that
		' case the current time is stamped and written back, so later optimization checks have a
		' real date.
		If mdSettingsDate = #1/1/1970# Then
            mdSettingsDate = Now
			oIni.SaveData("General", "SettingsDate", mdSettingsDate)
		End If
        oIni.Dispose()

        ' Freshly loaded settings match storage, so the dirty flag is cleared.
        mbDirty = False

    End Sub

    ''' <summary>
    ''' The settings date is refreshed only when something changed, so re-saving unchanged settings
    ''' keeps the old date; bReSave is not used here.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
		Dim oIni As New CIni(sPath, msUniqueID)

		goProcess.ProcessMajor = TL("Saving: %1: %2", IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)
		If mbDirty Then
            mdSettingsDate = Now
        End If

        SaveINISettings(oIni)
        mbDirty = False

        oIni.Dispose()
    End Sub
	''' <summary>
	''' Removes this block's stored settings by dropping the table named after the unique ID, if
	''' that table exists.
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
    ''' Delegates to EditSettingsEx with no parameter or block callbacks, so dialog values are
    ''' copied back on OK.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Return (EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing))
    End Function

    ''' <summary>
    ''' Shows the edit dialog. With a parameter callback, the control feeds strategy-finder
    ''' parameters through AddStrategyFinderParameters and the block's own values are not updated.
    ''' Without one, OK copies the control values back and may set the dirty flag.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim oFrm As New frmBlockSystemRanking

        ' The callback is held only while the dialog is open and is cleared afterwards.
        mdelAddParam = delAddParam

        oFrm.BlockReadOnly = Me.BlockReadOnly
        If delAddParam Is Nothing Then
            InitUI(oFrm.ctlBlockSystemRanking1, False, Nothing)
        Else
            InitUI(oFrm.ctlBlockSystemRanking1, False, AddressOf AddStrategyFinderParameters)
        End If
        EditSettingsEx = (oFrm.ShowDialog() = DialogResult.OK)
        If EditSettingsEx = True Then
            If delAddParam Is Nothing Then
                GetValuesFromUI(oFrm.ctlBlockSystemRanking1)
            End If
        End If
        mdelAddParam = Nothing

        oFrm.Dispose()
    End Function


    ''' <summary>
    ''' Rebuilds the timeframe list from parallel arrays; entry i pairs anPeriodicity(i) with
    ''' anCompression(i), so both arrays need at least nNumPCs elements.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

        Dim oPeriod As CPeriod
        Dim nPeriodicity As Integer

        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

        For nPeriodicity = 0 To nNumPCs - 1
            oPeriod = New CPeriod(CType(anPeriodicity.GetValue(nPeriodicity), enuPeriodicity), CType(anCompression.GetValue(nPeriodicity), Short))
            mcolTimeframes.Add(oPeriod, oPeriod)
        Next

    End Sub


#End Region

#Region " Internal Methods "
    ''' <summary>
    ''' Advertises the names and UI field kinds that SetParameters accepts; there is no key for the
    ''' average-per-trade minimum.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)

        colList.Add("RateSystemsBy", enuFieldType.enuOptionList)
        colList.Add("MinHitRate", enuFieldType.enuTextBox)
        colList.Add("MinAPR", enuFieldType.enuTextBox)
        colList.Add("MinSignals", enuFieldType.enuTextBox)
        colList.Add("MaxActiveSystem", enuFieldType.enuTextBox)

        colList.Add("EnableMinHitRate", enuFieldType.enuCheckBox)
        colList.Add("EnableMinAPR", enuFieldType.enuCheckBox)
        colList.Add("EnableMinSignals", enuFieldType.enuCheckBox)
        colList.Add("EnableMaxActiveSystem", enuFieldType.enuCheckBox)
    End Sub
    ''' <summary>
    ''' Applies only the keys present in colList and leaves the other settings unchanged. Filter
    ''' flags start from their current bits and are overridden by any Enable* keys.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        Dim bFilterByHitRate As Boolean
        Dim bFilterByAPR As Boolean
        Dim bFilterBySignals As Boolean

        If colList.Contains("RateSystemsBy") = True Then
            mnRateBy = CType(colList("RateSystemsBy"), enuSystemRate)
        End If
        If colList.Contains("MinHitRate") = True Then
            mfMinHitRate = CType(colList("MinHitRate"), Single)
        End If
        If colList.Contains("MinAPR") = True Then
            mfMinAPR = CType(colList("MinAPR"), Single)
        End If
        If colList.Contains("MinSignals") = True Then
            mnMinSignals = CType(colList("MinSignals"), Integer)
        End If
        If colList.Contains("MaxActiveSystem") = True Then
            mnMaxActive = CType(colList("MaxActiveSystem"), Integer)
        End If

        If colList.Contains("EnableMaxActiveSystem") = True Then
            mbLimitSystems = CType(colList("EnableMaxActiveSystem"), Boolean)
        End If

        'Filters
        bFilterByHitRate = mnFilterBy And enuSystemFilter.enuHitRate
        bFilterByAPR = mnFilterBy And enuSystemFilter.enuAPR
        bFilterBySignals = mnFilterBy And enuSystemFilter.enuNumSignals

        ' Any Enable* key that is absent keeps the current state of its flag.
        If colList.Contains("EnableMinHitRate") = True Then
            bFilterByHitRate = CType(colList("EnableMinHitRate"), Boolean)
        End If
        If colList.Contains("EnableMinAPR") = True Then
            bFilterByAPR = CType(colList("EnableMinAPR"), Boolean)
        End If

        If colList.Contains("EnableMinSignals") = True Then
            bFilterBySignals = CType(colList("EnableMinSignals"), Boolean)
        End If

        ' Only three flags are rebuilt, so an AvgPerTrade bit set earlier is cleared by every
        ' call.
        mnFilterBy = CType(CInt(IIf(bFilterByHitRate, enuSystemFilter.enuHitRate, 0)) Or _
            CInt(IIf(bFilterByAPR, enuSystemFilter.enuAPR, 0)) Or _
            CInt(IIf(bFilterBySignals, enuSystemFilter.enuNumSignals, 0)), enuSystemFilter)

        ' Setting the date marks the new parameters as newer than any earlier optimization.
        mdSettingsDate = Now
    End Sub
    ''' <summary>
    ''' Copies settings from another strategy file into this block. When asStrategy is Nothing, the
    ''' base strategy is used with asBaseUniqueID(nIndex); otherwise the indexed strategy and ID are
    ''' used.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)

        Dim oIni As CIni
        Dim sPath As String
        Dim sStrategy As String
        Dim sUniqueID As String

        'LoadSettings
        If asStrategy Is Nothing Then
            sStrategy = sBaseStrategy
            sUniqueID = asBaseUniqueID(nIndex)
        Else
            sStrategy = asStrategy(nIndex)
            sUniqueID = asUniqueID(nIndex)
        End If

        ' Strategy files live under the user application path in Strategies, with the .ots
        ' extension.
        sPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"
        oIni = New CIni(sPath, sUniqueID, "", Nothing)
        ApplySettings(oIni)
        oIni.Dispose()

        'SaveSettings
        If bSaveSettings Then
            ' When saving, the old table in the base strategy is dropped before the loaded
            ' settings are written back there.
            sPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
            DeleteSettings(sPath)
            SaveSettings(sPath, True)
        End If

    End Sub

    ''' <summary>
    ''' Empty: this block draws nothing.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    End Sub
    ''' <summary>
    ''' A left click with no modifier runs DoAssistant; a left click with shift value 1 opens the
    ''' vote probe for the clicked record.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        If nButton = 1 And nShift = 0 Then
            DoAssistant()
        ElseIf nButton = 1 And nShift = 1 Then
            DoVoteProbe(CType(oSignals, CVotingSignalsBase), tSettings.dBTEndDate, oDP, lRec)
        End If

    End Sub
    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
		MsgBox("Click " & nType.ToString & ": " & sName)
	End Sub
	''' <summary>
	''' Ranking needs the parent signal set; without it the call returns and nothing is changed.
	''' </summary>
	Public Overrides Sub Analyze(ByVal oDP As CallaRo.CNSDPBase, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As CallaRo.TypeAnalyzeSettings, ByVal oSymbol As CallaRo.LandeBex, ByVal oResult As CallaRo.CVotingResultBase, ByRef oSignals As CallaRo.CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)

		'****
		'Rank signals
		'****

		If oSignals Is Nothing Then
            Exit Sub
        End If

        AnalyzePC(oSignals, nPeriodicity, nCompression, tSettings)
    End Sub

    ''' <summary>
    ''' True only when both ranking and filtering are off, meaning this block gives an optimizer
    ''' nothing to vary.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
        Return (mnRateBy = enuSystemRate.enuNone And mnFilterBy = enuSystemFilter.enuNone)
    End Function

    ''' <summary>
    ''' Pushes the current settings into the control; the control returns them in the same order
    ''' through GetValues.
    ''' </summary>
    Friend Sub InitUI(ByVal oCtl As ctlBlockSystemRanking, ByVal bStrategyVoting As Boolean, ByVal delAddParam As DelegateAddStrategyFinderParameter)
        oCtl.Initialize(bStrategyVoting, mnRateBy, mnFilterBy, mfMinHitRate, mfMinAPR, mnMinSignals, mbLimitSystems, mnMaxActive, delAddParam)
    End Sub
    ''' <summary>
    ''' Snapshots the settings before and after reading the control, then compares the two
    ''' snapshots. The dirty flag can be set here but never cleared.
    ''' </summary>
    Friend Sub GetValuesFromUI(ByVal oCtl As ctlBlockSystemRanking)
        Dim oCurrent As New CIni
        Dim oNew As New CIni

        SaveINISettings(oNew)

		oCtl.GetValues(mnRateBy, mnFilterBy, mfMinHitRate, mfMinAPR, mnMinSignals, mbLimitSystems, mnMaxActive)

        SaveINISettings(oCurrent)
        mbDirty = mbDirty Or (oCurrent.CompareTo(oNew) <> 0)

    End Sub
#End Region

#Region " Private Functions "
    ''' <summary>
    ''' Ranks one periodicity and compression pair. Each child becomes one or more sort entries, the
    ''' sorted list orders them, and pass states are written back in rank order.
    ''' </summary>
    Private Sub AnalyzePC(ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings)

        '****
        'Rank signals

        '****
        If oSignals.NumChildSignals = 0 Then
            Exit Sub
        End If

        ' Only flags the settings as optimized when NeedToOptimize says the stored date requires
        ' it; the ranking below runs either way.
        If CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization) Then
            tSettings.bOptimized = True
        End If

        Dim nNumChildSignals As Integer
        Dim nNumVotes As Integer

        ' The comparer instance carries mnRateBy. The entries added later are built without it, so
        ' only this instance decides the ordering.
        Dim colSignals As New SortedList(New TypeSortSignals(mnRateBy), 64)
        Dim tSortSignal As TypeSortSignals
        Dim oSysSignals As CVotingSignalsBase
        Dim nNumTracks As Integer
        Dim tStats As TypeSysStats
        Dim tVoteStats As TSTATS
        Dim lSystem As Integer
        Dim lTrack As Integer
        Dim lMaxSystems As Integer
        Dim bRecalcVote As Boolean

        'Copy the Track Signals
        nNumChildSignals = oSignals.NumChildSignals - 1
        ' Voting children give one entry each, track children give one entry per track, and any
        ' other child gives a placeholder that never passes.
        For lSystem = 0 To nNumChildSignals
            oSysSignals = oSignals.ChildSignals(lSystem)
            If oSysSignals.HasVote = True Then
                tSortSignal = New TypeSortSignals
                tSortSignal.sName = oSysSignals.UniqueID
                tSortSignal.oSignals = oSysSignals
                tSortSignal.bSysTrack = False

                ' A voting child with no voted signals passes only when no filter is active, since
                ' it has no statistics to test.
                tSortSignal.nNumSignals = tSortSignal.oSignals.NumVotedSignals(nPeriodicity, nCompression)
                If tSortSignal.nNumSignals > 0 Then
                    tSortSignal.oSignals.VotedStatistics(nPeriodicity, nCompression, tVoteStats)
                    tSortSignal.fAPR = tVoteStats.btapr
                    tSortSignal.fNet = tVoteStats.btnp
                    tSortSignal.fAvgPerTrade = tVoteStats.fBTAvgPerTrade
                    tSortSignal.nHitRate = tVoteStats.bthr
                    tSortSignal.fSigRate = tVoteStats.btsr
                    ' The signal count is replaced by long plus short counts from the statistics,
                    ' and that total is what the MinSignals filter checks.
                    tSortSignal.nNumSignals = tVoteStats.btnl + tVoteStats.btns
                    tSortSignal.bPassed = CheckFilter(tSortSignal)
                Else
                    tSortSignal.bPassed = (mnFilterBy = enuSystemFilter.enuNone)
                End If
                colSignals.Add(tSortSignal, tSortSignal)
            ElseIf oSysSignals.HasTracks Then
                nNumTracks = oSysSignals.NumTracks(nPeriodicity, nCompression)
                For lTrack = 0 To nNumTracks - 1
                    tSortSignal = New TypeSortSignals
                    tSortSignal.bSysTrack = True

                    ' TrackSignals fills the track name, passed and forced flags by reference and
                    ' returns the signal count.
                    tSortSignal.nNumSignals = oSysSignals.TrackSignals(nPeriodicity, nCompression, lTrack, tSortSignal.sName, tSortSignal.bPassed, tSortSignal.bForced, _
                        0, 0, Nothing, Nothing, Nothing, 0)
                    If tSortSignal.nNumSignals > 0 Then
                        oSysSignals.TrackStatistics(nPeriodicity, nCompression, lTrack, tSettings.dBTEndDate, tStats)
                        tSortSignal.fAPR = tStats.fAPR
                        tSortSignal.fNet = tStats.fNet
                        tSortSignal.fAvgPerTrade = tStats.fAvgPerTrade
                        tSortSignal.nHitRate = tStats.nHitRate
                        tSortSignal.fSigRate = tStats.nSigRate
                        tSortSignal.nNumSignals = tStats.nl + tStats.ns
                        tSortSignal.bPassed = CheckFilter(tSortSignal)
                    Else
                        ' Tracks with no signals always fail, unlike voting children, which pass
                        ' when filtering is off.
                        tSortSignal.bPassed = False
                    End If
                    colSignals.Add(tSortSignal, tSortSignal)
                Next
            Else
                tSortSignal = New TypeSortSignals
                tSortSignal.oSignals = oSysSignals
                tSortSignal.bSysTrack = False
                tSortSignal.nNumSignals = 0
                tSortSignal.bPassed = False

                colSignals.Add(tSortSignal, tSortSignal)
            End If
        Next

        If colSignals.Count = 0 Then
            Exit Sub
        End If

        If mbLimitSystems = False Then
            lMaxSystems = colSignals.Count
        Else
            ' For example, a cap of 6 with 10 entries keeps ranks 0 to 5 eligible; with 4 entries
            ' all 4 are eligible.
            lMaxSystems = Math.Min(mnMaxActive, colSignals.Count)
        End If

        'Set the systems as winning or losing

        For lSystem = 0 To lMaxSystems - 1
            ' Within the cap, a track passes if it passed the filter or is forced. A voting child
            ' is written back into slot lSystem in ranked order, carrying its filter result.
            tSortSignal = CType(colSignals.GetByIndex(lSystem), TypeSortSignals)
            If tSortSignal.bSysTrack = True Then
                oSignals.UpdateTrackIndex(nPeriodicity, nCompression, tSortSignal.sName, lSystem, tSortSignal.bPassed Or tSortSignal.bForced, tSortSignal.bForced)
            Else
                oSignals.ChildSignals(lSystem) = tSortSignal.oSignals
                oSignals.ChildSignals(lSystem).VotedPassed = tSortSignal.bPassed
            End If
        Next

        'now set the rest as forced
        For lSystem = lSystem To colSignals.Count - 1
            ' lSystem continues from where the first loop stopped, which is lMaxSystems. Beyond
            ' the cap, tracks stay active only when forced, and children are marked not passed.
            tSortSignal = CType(colSignals.GetByIndex(lSystem), TypeSortSignals)
            If tSortSignal.bSysTrack = True Then
                oSignals.UpdateTrackIndex(nPeriodicity, nCompression, tSortSignal.sName, lSystem, tSortSignal.bForced, tSortSignal.bForced)
            Else
                oSignals.ChildSignals(lSystem) = tSortSignal.oSignals
                oSignals.ChildSignals(lSystem).VotedPassed = False
            End If
        Next

        ' The tick count advances only when a ranking was actually written.
        oSignals.TickCount(nPeriodicity, nCompression) += 1
    End Sub
    ''' <summary>
    ''' Returns False at the first active filter whose minimum is not met. For example, with the APR
    ''' filter set at 20, an APR of 15 fails whatever the other values are.
    ''' </summary>
    Private Function CheckFilter(ByVal tSignals As TypeSortSignals) As Boolean
        If mnFilterBy And enuSystemFilter.enuAPR Then
            If tSignals.fAPR < mfMinAPR Then
                Return (False)
            End If
        End If
        If mnFilterBy And enuSystemFilter.enuHitRate Then
            ' Hit rate is stored as an integer and compared against a Single minimum, so 69 fails
            ' a 70 minimum while 70 passes.
            If tSignals.nHitRate < mfMinHitRate Then
                Return (False)
            End If
        End If
        If mnFilterBy And enuSystemFilter.enuAvgPerTrade Then
            If tSignals.fAvgPerTrade < mfMinAvgPerTrade Then
                Return (False)
            End If
        End If
        If mnFilterBy And enuSystemFilter.enuNumSignals Then
            If tSignals.nNumSignals < mnMinSignals Then
                Return (False)
            End If
        End If

        Return (True)
    End Function
    ''' <summary>
    ''' Writes every setting, including the settings date, to the General section; ApplySettings
    ''' reads the same keys.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)

        oIni.SaveData("General", "RateSystemsBy", CInt(mnRateBy))
        oIni.SaveData("General", "FilterSystemsBy", CInt(mnFilterBy))
        oIni.SaveData("General", "MinHitRate", mfMinHitRate)
        oIni.SaveData("General", "MinAPR", mfMinAPR)
        oIni.SaveData("General", "MinAvgPerTrade", mfMinAvgPerTrade)
        oIni.SaveData("General", "MinSignals", mnMinSignals)
        oIni.SaveData("General", "LimitSystems", mbLimitSystems)
        oIni.SaveData("General", "MaxActive", mnMaxActive)
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    ''' <summary>
    ''' Each value falls back to its default when missing: the default rate and filter fields, 70,
    ''' 20, 5, 2 signals, the default limit flag, 6 systems, and the 1/1/1970 date that LoadSettings
    ''' checks for.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni)
        mnRateBy = CType(oIni.LoadData("General", "RateSystemsBy", CInt(mnDefaultRateBy)), enuSystemRate)
        mnFilterBy = CType(oIni.LoadData("General", "FilterSystemsBy", CInt(mnDefaultFilterBy)), enuSystemFilter)
        mfMinHitRate = oIni.LoadData("General", "MinHitRate", CSng(70))
        mfMinAPR = oIni.LoadData("General", "MinAPR", CSng(20))
        mfMinAvgPerTrade = oIni.LoadData("General", "MinAvgPerTrade", CSng(5))
        mnMinSignals = oIni.LoadData("General", "MinSignals", CShort(2))
        mbLimitSystems = oIni.LoadData("General", "LimitSystems", mbDefaultLimitSystems)
        mnMaxActive = oIni.LoadData("General", "MaxActive", CShort(6))
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
    End Sub

    Private Sub DoAssistant()
    End Sub

    ''' <summary>
    ''' Opens the probe form for one record and passes the active thresholds as text. Inactive
    ''' filters and an off cap are passed as empty strings, and the average-per-trade minimum is not
    ''' passed.
    ''' </summary>
    Private Sub DoVoteProbe(ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As DateTime, ByVal oDP As CNSDPBase, ByVal nRec As Integer)
        Dim oProbeFrm As frmBlockSystemRankingProbe
        Dim sHitRate As String
        Dim sAPR As String
        Dim sNumSignals As String
        Dim sMaxSystems As String

        sHitRate = ""
        sAPR = ""
        sNumSignals = ""
        sMaxSystems = ""
        'If rec > numrec, do nothing
        If nRec > (oDP.NumRec - 1) Or nRec < 0 Then
            Exit Sub
        End If

        'Collect the active filter values
        If mnFilterBy And enuSystemFilter.enuHitRate Then
            sHitRate = mfMinHitRate.ToString
        End If
        If mnFilterBy And enuSystemFilter.enuAPR Then
            sAPR = mfMinAPR.ToString
        End If
        If mnFilterBy And enuSystemFilter.enuNumSignals Then
            sNumSignals = mnMinSignals.ToString
        End If
        If mbLimitSystems = True Then
            sMaxSystems = mnMaxActive.ToString
        End If

        oProbeFrm = New frmBlockSystemRankingProbe(oSignals, dBTEndDate, oDP, nRec, sHitRate, sAPR, sNumSignals, sMaxSystems)
        Call oProbeFrm.ShowDialog()
        oProbeFrm.Dispose()
    End Sub

    '****
    'Rank signals
    '****
    Private Structure TypeSortSignals
        Implements IComparer

        ''' <summary>
        ''' Only the instance used as the comparer needs this set; it chooses the measure used for
        ''' ordering.
        ''' </summary>
        Public mnRateBy As enuSystemRate
        Dim sName As String
        Dim bSysTrack As Boolean
        Dim oSignals As CVotingSignalsBase
        Dim bPassed As Boolean
        Dim bForced As Boolean
        Dim nNumSignals As Integer
        Dim fAPR As Single
        Dim fNet As Single
        Dim fAvgPerTrade As Single
        Dim nHitRate As Integer
        Dim fSigRate As Single

        Public Sub New(ByVal nRateBy As enuSystemRate)
            mnRateBy = nRateBy

        End Sub
        ''' <summary>
        ''' Passed entries sort before failed ones. Within the same pass state, entries sort by the
        ''' chosen measure from highest to lowest, and ties go to the higher signal rate first. For
        ''' example, a passed entry with APR 15 sorts before a failed one with APR 40, and between
        ''' two passed entries APR 30 sorts before APR 25.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
            Implements IComparer.Compare

            Dim tX As TypeSortSignals
            Dim tY As TypeSortSignals

            If TypeOf x Is TypeSortSignals = False Or TypeOf y Is TypeSortSignals = False Then
                Throw (New ArgumentException("Invalid object type (!=TypeSortSignals).", x.ToString & "; " & y.ToString))
            End If

            tX = CType(x, TypeSortSignals)
            tY = CType(y, TypeSortSignals)

            If tX.bPassed And Not tY.bPassed Then
                Compare = -1
            ElseIf tY.bPassed And Not tX.bPassed Then
                Compare = 1
            Else
                Select Case mnRateBy
                    Case enuSystemRate.enuNone
                        ' With no ranking measure, the order falls back to the names, compared
                        ' case-insensitively.
                        Compare = String.Compare(tX.sName, tY.sName, True)
                    Case enuSystemRate.enuAPR
                        If tX.fAPR > tY.fAPR Then
                            Compare = -1
                        ElseIf tX.fAPR < tY.fAPR Then
                            Compare = 1
                        ElseIf tX.fSigRate > tY.fSigRate Then
                            Compare = -1
                        Else
                            Compare = 1
                        End If
                    Case enuSystemRate.enuNetProfit
                        If tX.fNet > tY.fNet Then
                            Compare = -1
                        ElseIf tX.fNet < tY.fNet Then
                            Compare = 1
                        ElseIf tX.fSigRate > tY.fSigRate Then
                            Compare = -1
                        Else
                            Compare = 1
                        End If
                    Case enuSystemRate.enuHitRate
                        If tX.nHitRate > tY.nHitRate Then
                            Compare = -1
                        ElseIf tX.nHitRate < tY.nHitRate Then
                            Compare = 1
                        ElseIf tX.fSigRate > tY.fSigRate Then
                            Compare = -1
                        Else
                            Compare = 1
                        End If
                    Case enuSystemRate.enuAvgPerTrade
                        If tX.fAvgPerTrade > tY.fAvgPerTrade Then
                            Compare = -1
                        ElseIf tX.fAvgPerTrade < tY.fAvgPerTrade Then
                            Compare = 1
                        ElseIf tX.fSigRate > tY.fSigRate Then
                            Compare = -1
                        Else
                            Compare = 1
                        End If
                    Case Else
                        Throw (New Exception("Invalid signals's rating method: " & mnRateBy.ToString))
                End Select
            End If
        End Function
    End Structure

#End Region

End Class
