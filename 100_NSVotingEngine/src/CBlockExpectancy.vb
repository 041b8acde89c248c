' Filters an already voted set of trades by their recent track record. A trade is kept only when
' the trades before it pass up to four enabled tests: a minimum net profit on each trade, a
' minimum fraction of winners, a minimum annualised return per bar held, and a minimum average net
' profit. Settings move between the fields and a CIni store through ApplySettings and
' SaveINISettings. That pair backs loading, saving, serialization, the edit dialog and block
' copying, while mbDirty and mdSettingsDate record whether and when settings changed. Analyze
' hands the signals to AnalyzePC, which reads the orders and vote-line arrays, clears the votes
' and scores of rejected trades, and writes both back.
Imports CallaRo
Imports PelviLix
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports System.IO
Imports System.Runtime.Serialization.Formatters
Imports System.Security.Permissions

''' <summary>
''' Serialization goes through ISerializable so that all state travels as one CIni stored under the
''' key "oIni" rather than field by field.
''' </summary>
<Serializable()> _
Public Class CBlockExpectancy
    Inherits CStrategyBlockBase
    Implements Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Each of the four rules has an enable flag, a threshold, a trade window and a bar limit;
    ''' AnalyzePC skips a rule whose flag is off or whose threshold is NaN.
    ''' </summary>
    Private mbMinHitRateEnabled As Boolean
    ''' <summary>
    ''' SetParameters stores this as a fraction (60 becomes 0.6), the scale of the
    ''' winners-per-window ratio it is compared with in AnalyzePC.
    ''' </summary>
    Private mfMinHitRate As Single              ' Required percentage of winning trades 
    Private mnNumTradesHitRate As Integer       ' Minimum number of trades to compute hit rate
    ''' <summary>
    ''' AnalyzePC measures this span from the entry bar of each trade in the window to the entry bar
    ''' of the trade being judged, counting both ends; zero or less turns the check off.
    ''' </summary>
    Private mnMaxBarsHitRate As Integer         ' Any trade lasting more than these many bars will be considered not satisfying the min hit rate condition

    Private mbMinAvgAPREnabled As Boolean
    Private mfMinAvgAPR As Single               ' Required minimum average APR
    Private mnNumTradesAvgAPR As Integer       ' Minimum number of trades to compute APR
    Private mnMaxBarsAvgAPR As Integer         ' Any trade lasting more than these many bars will be considered not satisfying the min average APR condition

    Private mbMinAvgPPTEnabled As Boolean
    Private mfMinAvgPPT As Single               ' Required minimum average Profitpercent per trade
    Private mnNumTradesAvgPPT As Integer       ' Minimum number of trades to compute average PPT
    Private mnMaxBarsAvgPPT As Integer         ' Any trade lasting more than these many bars will be considered not satisfying the min average PPT condition

    Private mbMinPPTEnabled As Boolean
    Private mfMinPPT As Single                  ' Required minimum profit percent per trade
    Private mnNumTradesPPT As Integer          ' Limits applying it to the most recent trades only
    Private mnMaxBarsPPT As Integer            ' Any trade lasting more than these many bars will be considered not satisfying the min PPT condition

    ''' <summary>
    ''' The type name serves as the unique ID, which also names the settings section and the
    ''' database table; starting dirty makes the first save stamp a fresh settings date.
    ''' </summary>
    Public Sub New()
        msUniqueID = Me.GetType.ToString
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Rebuilds the fields from the CIni written by GetObjectData; the copy is marked dirty and
    ''' dated now, so a later save records it as changed.
    ''' </summary>
    Protected Sub New(ByVal oData As Runtime.Serialization.SerializationInfo, ByVal oContext As Runtime.Serialization.StreamingContext)
        Dim oIni As CIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        msUniqueID = Me.GetType.ToString
        Call ApplySettings(oIni)

        mbDirty = True
        mdSettingsDate = Now

    End Sub

    ''' <summary>
    ''' Writes the settings through SaveINISettings, the same layout ApplySettings reads back in the
    ''' deserializing constructor.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As Runtime.Serialization.SerializationInfo, ByVal oContext As Runtime.Serialization.StreamingContext) Implements Runtime.Serialization.ISerializable.GetObjectData


        Dim oIni As New CIni
        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))

    End Sub

    Public Overrides Function Name() As String
        Name = "Expectancy"
    End Function

    Public Overrides Function Description() As String
        Description = "Expectancy"
    End Function

    Public Overrides Function LongDescription() As String
        LongDescription = "Performs trade filtering according with expectancy settings"
    End Function

    ''' <summary>
    ''' The block is bound to no symbol or time frame; it casts votes but has neither tracks nor
    ''' filters, may end a strategy and may take several connections.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Symbol = String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Timeframe = 0
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            AcceptsMultipleConnections = True
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            HasTracks = False
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            HasVote = True
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            HasFilters = False
        End Get
    End Property

    Public Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            AllowedAsLastBlock = True
        End Get
    End Property

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        ' Passing no database objects makes the full overload read settings from the strategy file
        ' path.
        Call LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)

        Dim sName As String
        Dim oIni As CIni

        ' With a DAO database the settings come from that database's name; otherwise they come
        ' from the strategy path, which also feeds the progress label.
        If oDB Is Nothing Then
            sName = sStrategyPath
        Else
            sName = oDB.Name
        End If

        goProcess.ProcessMajor = TL("Loading: %1: %2", Path.GetFileNameWithoutExtension(sName), msUniqueID)

        oIni = New CIni(sName, msUniqueID, sStrategyPassWord, oDB)
        Call ApplySettings(oIni)

        ' Have we really loaded settings?
        If mdSettingsDate = #1/1/1970# Then
            ' ApplySettings leaves the 1970 default when no SettingsDate was stored, so a missing
            ' date is stamped now and written back at once.
            mdSettingsDate = Now
            oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End If

        oIni.Dispose()

        ' Freshly loaded values match storage, so nothing is pending.
        mbDirty = False

    End Sub

    ''' <summary>
    ''' Writes every field plus SettingsDate to this block's section at sPath; the date moves
    ''' forward only when something changed, so an unchanged re-save keeps the old date.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)

        Dim oIni As New CIni(sPath, msUniqueID)

        goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), msUniqueID)

        ' Update the Settings Date if we have changed settings
        If mbDirty Then mdSettingsDate = Now

        SaveINISettings(oIni)
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)

        mbDirty = False

        oIni.Dispose()

    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

        ' Forwards with no parameter delegate, so EditSettingsEx passes Nothing to the form.
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

    End Function

    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

        Dim delParam As DelegateAddStrategyFinderParameter = Nothing
        Dim oFrm As New frmBlockExpectancy()

        mdelAddParam = delAddParam
        ' The form gets the AddStrategyFinderParameters callback only when the caller supplied a
        ' delegate, which is kept in mdelAddParam for that callback.
        If mdelAddParam IsNot Nothing Then delParam = AddressOf AddStrategyFinderParameters

        oFrm.Initialize(mbMinHitRateEnabled, mfMinHitRate, mnNumTradesHitRate, mnMaxBarsHitRate,
                         mbMinAvgAPREnabled, mfMinAvgAPR, mnNumTradesAvgAPR, mnMaxBarsAvgAPR,
                         mbMinAvgPPTEnabled, mfMinAvgPPT, mnNumTradesAvgPPT, mnMaxBarsAvgPPT,
                         mbMinPPTEnabled, mfMinPPT, mnNumTradesPPT, mnMaxBarsPPT, delParam)

        ' Only OK copies the form values back; Cancel leaves every field and the dirty flag
        ' untouched.
        EditSettingsEx = (oFrm.ShowDialog = DialogResult.OK)
        If EditSettingsEx Then
            Call GetValuesFromUI(oFrm)
        End If

        oFrm.Dispose()

    End Function

    ''' <summary>
    ''' Snapshots the settings before and after reading the form and compares the two CIni objects;
    ''' OR-ing into mbDirty keeps an earlier pending change from being cleared by an unchanged
    ''' dialog.
    ''' </summary>
    Friend Sub GetValuesFromUI(ByVal oFrm As frmBlockExpectancy)

        Dim oIniBefore As New CIni
        Dim oIniAfter As New CIni

        SaveINISettings(oIniBefore)

        oFrm.GetValues(mbMinHitRateEnabled, mfMinHitRate, mnNumTradesHitRate, mnMaxBarsHitRate,
                        mbMinAvgAPREnabled, mfMinAvgAPR, mnNumTradesAvgAPR, mnMaxBarsAvgAPR,
                        mbMinAvgPPTEnabled, mfMinAvgPPT, mnNumTradesAvgPPT, mnMaxBarsAvgPPT,
                        mbMinPPTEnabled, mfMinPPT, mnNumTradesPPT, mnMaxBarsPPT)

        SaveINISettings(oIniAfter)

        ' Check if settings have been modified
        mbDirty = mbDirty Or (oIniAfter.CompareTo(oIniBefore) <> 0)

    End Sub

    ''' <summary>
    ''' Opens a Jet OLE DB connection on the file and drops the table named after msUniqueID; when
    ''' that table does not exist nothing is changed.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)

        Dim oADOConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

        oADOConn.Open()

        If oADOConn.TableExists(msUniqueID) Then oADOConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")

        oADOConn.Close()
        oADOConn.Dispose()

    End Sub

    ''' <summary>
    ''' Rebuilds the time-frame list from the first nNumPCs entries of both arrays, with CPeriod
    ''' acting as both key and comparer; a repeated period makes SortedList.Add throw.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

        Dim oPeriod As CPeriod
        Dim i As Integer

        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

        For i = 0 To nNumPCs - 1
            oPeriod = New CPeriod(CType(anPeriodicity.GetValue(i), enuPeriodicity), CShort(anCompression.GetValue(i)))
            mcolTimeframes.Add(oPeriod, oPeriod)
        Next i

    End Sub


    ''' <summary>
    ''' These names and types must stay in step with the keys SetParameters reads.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)

        colList.Add("MinHitRateEnabled", enuFieldType.ftBool)
        colList.Add("MinHitRate", enuFieldType.ftSingle)
        colList.Add("NumTradesHitRate", enuFieldType.ftInteger)
        colList.Add("MaxBarsHitRate", enuFieldType.ftInteger)

        colList.Add("MinAvgAPREnabled", enuFieldType.ftBool)
        colList.Add("MinAvgAPR", enuFieldType.ftSingle)
        colList.Add("NumTradesAvgAPR", enuFieldType.ftInteger)
        colList.Add("MaxBarsAvgAPR", enuFieldType.ftInteger)

        colList.Add("MinAvgPPTEnabled", enuFieldType.ftBool)
        colList.Add("MinAvgPPT", enuFieldType.ftSingle)
        colList.Add("NumTradesAvgPPT", enuFieldType.ftInteger)
        colList.Add("MaxBarsAvgPPT", enuFieldType.ftInteger)

        colList.Add("MinPPTEnabled", enuFieldType.ftBool)
        colList.Add("MinPPT", enuFieldType.ftSingle)
        colList.Add("NumTradesPPT", enuFieldType.ftInteger)
        colList.Add("MaxBarsPPT", enuFieldType.ftInteger)

    End Sub

    ''' <summary>
    ''' Only keys present in colList override a field, so a partial list changes just those
    ''' settings; the settings date is stamped now regardless.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)

        If colList.Contains("MinHitRateEnabled") Then mbMinHitRateEnabled = CBool(colList.Item("MinHitRateEnabled"))
        ' The hit-rate percentage is scaled here, while every other threshold is taken as given.
        If colList.Contains("MinHitRate") Then mfMinHitRate = CSng(colList.Item("MinHitRate")) / 100.0F
        If colList.Contains("NumTradesHitRate") Then mnNumTradesHitRate = CInt(colList.Item("NumTradesHitRate"))
        If colList.Contains("MaxBarsHitRate") Then mnMaxBarsHitRate = CInt(colList.Item("MaxBarsHitRate"))

        If colList.Contains("MinAvgAPREnabled") Then mbMinAvgAPREnabled = CBool(colList.Item("MinAvgAPREnabled"))
        If colList.Contains("MinAvgAPR") Then mfMinAvgAPR = CSng(colList.Item("MinAvgAPR"))
        If colList.Contains("NumTradesAvgAPR") Then mnNumTradesAvgAPR = CInt(colList.Item("NumTradesAvgAPR"))
        If colList.Contains("MaxBarsAvgAPR") Then mnMaxBarsAvgAPR = CInt(colList.Item("MaxBarsAvgAPR"))

        If colList.Contains("MinAvgPPTEnabled") Then mbMinAvgPPTEnabled = CBool(colList.Item("MinAvgPPTEnabled"))
        If colList.Contains("MinAvgPPT") Then mfMinAvgPPT = CSng(colList.Item("MinAvgPPT"))
        If colList.Contains("NumTradesAvgPPT") Then mnNumTradesAvgPPT = CInt(colList.Item("NumTradesAvgPPT"))
        If colList.Contains("MaxBarsAvgPPT") Then mnMaxBarsAvgPPT = CInt(colList.Item("MaxBarsAvgPPT"))

        If colList.Contains("MinPPTEnabled") Then mbMinPPTEnabled = CBool(colList.Item("MinPPTEnabled"))
        If colList.Contains("MinPPT") Then mfMinPPT = CSng(colList.Item("MinPPT"))
        If colList.Contains("NumTradesPPT") Then mnNumTradesPPT = CInt(colList.Item("NumTradesPPT"))
        If colList.Contains("MaxBarsPPT") Then mnMaxBarsPPT = CInt(colList.Item("MaxBarsPPT"))

        mdSettingsDate = Now

    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)

        Dim sStrategy As String
        Dim sUniqueID As String
        Dim sPath As String

        Dim oIni As CIni

        ' Setting a strategy
        If asStrategy Is Nothing Then
            sStrategy = sBaseStrategy
            sUniqueID = asBaseUniqueID(nIndex)
        Else
            ' Setting a subblock
            sStrategy = asStrategy(nIndex)
            sUniqueID = asUniqueID(nIndex)
        End If

        ' Strategy files live under the user application folder as .ots files, and each block's
        ' section is keyed by its unique ID.
        sPath = UserAppPath() & "\Strategies\" & sStrategy & ".ots"

        oIni = New CIni(sPath, sUniqueID, "", Nothing)
        Call ApplySettings(oIni)
        oIni.Dispose()

        ' The delete comes first, so this block's table in the base strategy file is replaced by
        ' exactly the values just applied.
        If bSaveSettings Then
            sPath = UserAppPath() & "\Strategies\" & sBaseStrategy & ".ots"
            Call DeleteSettings(sPath)
            Call SaveSettings(sPath, True)
        End If

    End Sub

    ''' <summary>
    ''' Builds the period from periodicity and compression and does nothing when there are no
    ''' signals to filter.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)

        Dim oPeriod As CPeriod = New CPeriod(nPeriodicity, nCompression)
        If oSignals Is Nothing Then Exit Sub

        Call AnalyzePC(oPeriod, oDP, lStartRec, lNumRec, oSignals, tSettings)

    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)

        ' No IS/OS representation of various indicators

    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)

        ' A left click with no shift key goes to DoAssistant, and with shift code 1 it goes to
        ' DoVoteProbe; other combinations are ignored.
        If nButton = 1 And nShift = 0 Then
            DoAssistant()
        ElseIf nButton = 1 And nShift = 1 Then
            DoVoteProbe()
        End If

    End Sub

    ''' <summary>
    ''' Walks the trades in order, purging the first ones that have too little history and then
    ''' judging each later trade on the trades just before it. The rules run in sequence, and the
    ''' first rejection skips the rest. Rejected trades lose their votes and scores, and only kept
    ''' trades are passed back through SetOrders.
    ''' </summary>
    Private Sub AnalyzePC(ByVal oPeriod As CPeriod, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings)

        Dim anLSARange() As COrderStrategy
        Dim nSARangeSize As Integer

        Dim nNumBarsPerYear As Integer
        Dim anStratVotedSignals() As Integer
        Dim anStratScoreLong() As Short
        Dim anStratScoreShort() As Short

        Dim bHitRateRejected As Boolean
        Dim sngHitRate As Single
        Dim sngAvgAPR As Single
        Dim sngAvgPPT As Single
        Dim lAPRNumBars As Integer

        Dim avTrades() As COrderStrategy        ' Trades that satisfy the expectancy rules
        Dim lNumTrades As Integer
        Dim lNumFilteredTrades As Integer
        Dim nMinNumTrades As Integer

        Dim i As Integer
        Dim j As Integer

        ' The bars-per-year count comes from the data provider's trade period and annualises the
        ' APR; oDP must be a COTDPBase for this cast.
        nNumBarsPerYear = CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear

        ' With every rule disabled the method leaves before reading anything, so the orders and
        ' votes stay as they were.
        If Not mbMinPPTEnabled AndAlso Not mbMinHitRateEnabled AndAlso Not mbMinAvgAPREnabled AndAlso Not mbMinAvgPPTEnabled Then Exit Sub

        ' Get the trades
        lNumTrades = CType(oSignals, CVoteLineBase).GetOrders(oPeriod.Periodicity, oPeriod.Compression, anLSARange)

        ' The vote and score arrays are indexed by bar record from 0, and nSARangeSize is the
        ' length written back at the end.
        nSARangeSize = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, nNumRec, anStratVotedSignals, Nothing, anStratScoreLong, anStratScoreShort)

        ' Room for every trade, trimmed at the end; with no trades ReDim to -1 yields an empty
        ' array.
        ReDim avTrades(lNumTrades - 1)
        lNumFilteredTrades = 0

        ' The largest window among all four rules, disabled ones included, becomes the warm-up
        ' count. It guarantees that each window i - n to i - 1 starts at index 0 or later. For
        ' windows 5, 10, 0 and 3, trades 0 to 9 are purged and trade 10 is the first judged.
        nMinNumTrades = Math.Max(mnNumTradesHitRate, Math.Max(mnNumTradesAvgAPR, Math.Max(mnNumTradesAvgPPT, mnNumTradesPPT)))

        ' Invalidate the first trades, which lack enough history to evaluate the expectancy
        For i = 0 To Math.Min(nMinNumTrades, lNumTrades) - 1
            ' Purge vote
            anStratVotedSignals(anLSARange(i).nEntryRec) = (anStratVotedSignals(anLSARange(i).nEntryRec) And 786928)
            ' Entry and signal-entry records are ANDed with one fixed mask and exit records with
            ' another, so only the bits in each mask survive.
            anStratVotedSignals(anLSARange(i).nSigEntryRec) = (anStratVotedSignals(anLSARange(i).nSigEntryRec) And 786928)

            anStratVotedSignals(anLSARange(i).nExitRec) = (anStratVotedSignals(anLSARange(i).nExitRec) And 198151)
            anStratVotedSignals(anLSARange(i).nSigExitRec) = (anStratVotedSignals(anLSARange(i).nSigExitRec) And 198151)
            ' Every bar strictly after the signal entry and before the exit loses its vote
            ' entirely.
            For j = anLSARange(i).nSigEntryRec + 1 To anLSARange(i).nExitRec - 1
                anStratVotedSignals(j) = 0
            Next j

            ' Purge strength
            anStratScoreLong(anLSARange(i).nSigEntryRec) = 0
            ' Long and short scores are zeroed at both entry records, so the purged trade carries
            ' no strength.
            anStratScoreLong(anLSARange(i).nEntryRec) = 0

            anStratScoreShort(anLSARange(i).nSigEntryRec) = 0
            anStratScoreShort(anLSARange(i).nEntryRec) = 0
        Next i

        ' Keep only the trades that satisfy the expectancy rules
        For i = nMinNumTrades To lNumTrades - 1
            ' PPT Expectancy
            bHitRateRejected = False
            ' The PPT rule rejects when any trade in its window made less net profit percent than
            ' the minimum.
            If (mbMinPPTEnabled) AndAlso Not Single.IsNaN(mfMinPPT) Then
                ' The window is the previous mnNumTradesPPT trades and never includes trade i
                ' itself. For the bar limit, entries at bars 100 and 150 give 150 - 100 + 1 = 51,
                ' which a limit of 50 rejects.
                For j = i - mnNumTradesPPT To i - 1
                    If anLSARange(j).fProfitPctNet < mfMinPPT Then
                        bHitRateRejected = True
                        Exit For
                    ElseIf mnMaxBarsPPT > 0 AndAlso anLSARange(i).nEntryRec - anLSARange(j).nEntryRec + 1 > mnMaxBarsPPT Then
                        ' too long an open position
                        bHitRateRejected = True
                        Exit For
                    End If
                Next j
            End If

            ' Hit-Rate Expectancy
            If Not bHitRateRejected AndAlso (mbMinHitRateEnabled) AndAlso Not Single.IsNaN(mfMinHitRate) Then
                ' Winners are trades with net profit above zero, so a break-even trade counts as a
                ' loss.
                sngHitRate = 0
                For j = i - mnNumTradesHitRate To i - 1
                    If anLSARange(j).fProfitPctNet > 0 Then sngHitRate += 1
                    If mnMaxBarsHitRate > 0 AndAlso anLSARange(i).nEntryRec - anLSARange(j).nEntryRec + 1 > mnMaxBarsHitRate Then
                        ' too long an open position
                        bHitRateRejected = True
                        Exit For
                    End If
                Next j
                If Not bHitRateRejected Then
                    ' For example, 3 winners out of 5 gives 0.6, which passes a 0.6 threshold
                    ' because only a strictly lower rate rejects. A window of 0 gives 0/0 = NaN,
                    ' whose comparison is false, so the rule passes.
                    sngHitRate /= mnNumTradesHitRate
                    ' Now we check whether the hit rate is above a certain threshold
                    If sngHitRate < mfMinHitRate Then bHitRateRejected = True
                End If
            End If

            ' Avg APR Expectancy
            sngAvgAPR = 0
            ' Both accumulators restart for every judged trade.
            lAPRNumBars = 0
            If Not bHitRateRejected AndAlso (mbMinAvgAPREnabled) AndAlso Not Single.IsNaN(mfMinAvgAPR) Then
                For j = i - mnNumTradesAvgAPR To i - 1
                    If mnMaxBarsAvgAPR > 0 AndAlso anLSARange(i).nEntryRec - anLSARange(j).nEntryRec + 1 > mnMaxBarsAvgAPR Then
                        ' too long an open position
                        bHitRateRejected = True
                        Exit For
                    End If
                    ' Bars held count both the entry and the exit bar.
                    lAPRNumBars += anLSARange(j).nExitRec - anLSARange(j).nEntryRec + 1
                    sngAvgAPR += anLSARange(j).fProfitPctNet
                Next j
                If Not bHitRateRejected Then
                    ' Total net profit is divided by total bars held and scaled to a year. Trades
                    ' making 2.0 and 1.0 over 10 and 20 bars at 252 bars per year give 3 / 30 *
                    ' 252 = 25.2.
                    sngAvgAPR = sngAvgAPR / lAPRNumBars * nNumBarsPerYear
                    ' Now we check whether the average APR is above a certain threshold
                    If sngAvgAPR < mfMinAvgAPR Then bHitRateRejected = True
                End If
            End If

            ' Average PPT Expectancy
            sngAvgPPT = 0
            ' The average PPT rule applies to the same previous trades; for example, -1, 2 and 5
            ' over a window of 3 average 2.0.
            If Not bHitRateRejected AndAlso (mbMinAvgPPTEnabled) AndAlso Not Single.IsNaN(mfMinAvgPPT) Then
                For j = i - mnNumTradesAvgPPT To i - 1
                    If mnMaxBarsAvgPPT > 0 AndAlso anLSARange(i).nEntryRec - anLSARange(j).nEntryRec + 1 > mnMaxBarsAvgPPT Then
                        ' too long an open position
                        bHitRateRejected = True
                        Exit For
                    End If
                    sngAvgPPT += anLSARange(j).fProfitPctNet
                Next j
                If Not bHitRateRejected Then
                    ' The divisor is the configured window size, and the loop has filled that many
                    ' trades whenever it was not cut short by the bar limit.
                    sngAvgPPT = sngAvgPPT / mnNumTradesAvgPPT
                    ' Now we check whether the average PPT is above a certain threshold
                    If sngAvgPPT < mfMinAvgPPT Then bHitRateRejected = True
                End If
            End If

            ' Hit Rate, Avg PPT and Avg APR expectancies all need to be quite high at the same time. Can't have one too low to compensate the others.
            If bHitRateRejected Then
                ' A rejected trade is purged exactly like a warm-up trade and is left out of
                ' avTrades.
                anStratVotedSignals(anLSARange(i).nEntryRec) = (anStratVotedSignals(anLSARange(i).nEntryRec) And 786928)
                anStratVotedSignals(anLSARange(i).nSigEntryRec) = (anStratVotedSignals(anLSARange(i).nSigEntryRec) And 786928)

                anStratVotedSignals(anLSARange(i).nExitRec) = (anStratVotedSignals(anLSARange(i).nExitRec) And 198151)
                anStratVotedSignals(anLSARange(i).nSigExitRec) = (anStratVotedSignals(anLSARange(i).nSigExitRec) And 198151)
                For j = anLSARange(i).nSigEntryRec + 1 To anLSARange(i).nExitRec - 1
                    anStratVotedSignals(j) = 0
                Next j

                ' Purge strength
                anStratScoreLong(anLSARange(i).nSigEntryRec) = 0
                anStratScoreLong(anLSARange(i).nEntryRec) = 0

                anStratScoreShort(anLSARange(i).nSigEntryRec) = 0
                anStratScoreShort(anLSARange(i).nEntryRec) = 0
            Else
                ' Kept trades are packed in their original order.
                avTrades(lNumFilteredTrades) = anLSARange(i)
                lNumFilteredTrades += 1
            End If
        Next i

        ' Trimming to the kept count; when nothing is kept ReDim to -1 leaves an empty array.
        If avTrades.Length <> lNumFilteredTrades Then ReDim Preserve avTrades(lNumFilteredTrades - 1)
        ' The orders and the vote line are written back over the same range that was read, so
        ' later blocks see only the surviving trades.
        oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, lNumFilteredTrades, avTrades)
        oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, 0, nSARangeSize, anStratVotedSignals, Nothing, anStratScoreLong, anStratScoreShort)

    End Sub

    ''' <summary>
    ''' All keys go to the General section and must match the names ApplySettings reads.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)

        oIni.SaveData("General", "MinHitRateEnabled", mbMinHitRateEnabled)
        oIni.SaveData("General", "MinHitRate", mfMinHitRate)
        oIni.SaveData("General", "NumTradesHitRate", mnNumTradesHitRate)
        oIni.SaveData("General", "MaxBarsHitRate", mnMaxBarsHitRate)

        oIni.SaveData("General", "MinAvgAPREnabled", mbMinAvgAPREnabled)
        oIni.SaveData("General", "MinAvgAPR", mfMinAvgAPR)
        oIni.SaveData("General", "NumTradesAvgAPR", mnNumTradesAvgAPR)
        oIni.SaveData("General", "MaxBarsAvgAPR", mnMaxBarsAvgAPR)

        oIni.SaveData("General", "MinAvgPPTEnabled", mbMinAvgPPTEnabled)
        oIni.SaveData("General", "MinAvgPPT", mfMinAvgPPT)
        oIni.SaveData("General", "NumTradesAvgPPT", mnNumTradesAvgPPT)
        oIni.SaveData("General", "MaxBarsAvgPPT", mnMaxBarsAvgPPT)

        oIni.SaveData("General", "MinPPTEnabled", mbMinPPTEnabled)
        oIni.SaveData("General", "MinPPT", mfMinPPT)
        oIni.SaveData("General", "NumTradesPPT", mnNumTradesPPT)
        oIni.SaveData("General", "MaxBarsPPT", mnMaxBarsPPT)

    End Sub

    ''' <summary>
    ''' Missing keys fall back to a disabled rule with zero values; the 1970 SettingsDate default is
    ''' the marker LoadSettings tests for.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni)

        mbMinHitRateEnabled = oIni.LoadData("General", "MinHitRateEnabled", False)
        mfMinHitRate = oIni.LoadData("General", "MinHitRate", 0.0F)
        mnNumTradesHitRate = oIni.LoadData("General", "NumTradesHitRate", 0)
        mnMaxBarsHitRate = oIni.LoadData("General", "MaxBarsHitRate", 0)

        mbMinAvgAPREnabled = oIni.LoadData("General", "MinAvgAPREnabled", False)
        mfMinAvgAPR = oIni.LoadData("General", "MinAvgAPR", 0.0F)
        mnNumTradesAvgAPR = oIni.LoadData("General", "NumTradesAvgAPR", 0)
        mnMaxBarsAvgAPR = oIni.LoadData("General", "MaxBarsAvgAPR", 0)

        mbMinAvgPPTEnabled = oIni.LoadData("General", "MinAvgPPTEnabled", False)
        mfMinAvgPPT = oIni.LoadData("General", "MinAvgPPT", 0.0F)
        mnNumTradesAvgPPT = oIni.LoadData("General", "NumTradesAvgPPT", 0)
        mnMaxBarsAvgPPT = oIni.LoadData("General", "MaxBarsAvgPPT", 0)

        mbMinPPTEnabled = oIni.LoadData("General", "MinPPTEnabled", False)
        mfMinPPT = oIni.LoadData("General", "MinPPT", 0.0F)
        mnNumTradesPPT = oIni.LoadData("General", "NumTradesPPT", 0)
        mnMaxBarsPPT = oIni.LoadData("General", "MaxBarsPPT", 0)

        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)

    End Sub

    Private Sub DoAssistant()

    End Sub

    Private Sub DoVoteProbe()

    End Sub

End Class
