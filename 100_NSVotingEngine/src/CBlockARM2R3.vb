' Filters a strategy's voted signals through neural networks chosen by symbol type, and writes a
' vote line that holds only the signals it keeps, each with a score. The first constructor builds
' shared state once: three lists of network names, three knowledge bases and a single network
' object, and every instance reuses them. The network object keeps whichever stock, fund or
' futures networks were loaded last. Analyze and SetupVoteProbe both run DoAnalyze, which collects
' track signals and statistics, picks a knowledge base and networks through GetKBAndNetwork, then
' calls AnalyzeDay once per voted signal; AnalyzeDay appends the accepted records for DoAnalyze to
' pass to SetVoteLine. The only setting kept is a settings date, stored through CIni for both INI
' files and serialization.
Option Strict On

Imports System.IO
Imports System.Runtime.Serialization
Imports CallaRo

Imports PelviLix

<Serializable()> Public Class CBlockARM2R3
    Inherits CStrategyBlockBase
    Implements IDisposable
    Implements ISerializable

    ''' <summary>
    ''' Lowest score, on the 0–100 scale built in AnalyzeDay, that keeps a signal when not
    ''' optimizing; for example a score of 59 is dropped unless bOptimize is set.
    ''' </summary>
    Private Const ADVISORCUTOFF As Short = 60
    ''' <summary>
    ''' Guards the one-time setup of the shared fields below. It is set only after all three network
    ''' folders have been scanned, so a constructor that throws before then leaves the setup to be
    ''' run again.
    ''' </summary>
    Private Shared mbInitialized As Boolean
    Private Shared mcolStocks As ArrayList
    Private Shared mcolFutures As ArrayList
    Private Shared mcolFunds As ArrayList
    Private Shared moStocksKB As CARM2KB
    Private Shared moFundsKB As CARM2KB
    Private Shared moFuturesKB As CARM2KB

    ''' <summary>
    ''' One network object shared by all instances; GetKBAndNetwork loads long networks into slot 0
    ''' and short networks into slot 1, and its NetWorkType tells which family is currently loaded.
    ''' </summary>
    Private Shared moLastNetwork As CARM2R3

    ''' <summary>
    ''' Tolerance handed to GetSignal when reading each system's signal at the analysed bar; it is
    ''' not written by SaveINISettings.
    ''' </summary>
    Private mnTolerance As Integer
    Public Sub New()
        MyBase.New()
        ' The full type name serves as this block's settings key in CIni and is also passed to the
        ' editing control.
        msUniqueID = Me.GetType.ToString
        mcolTimeframes = New System.Collections.SortedList(New CPeriod, 5)
        mbDirty = True

        ' Only the first instance builds the shared lists, knowledge bases and network; later
        ' instances reuse them as they are.
        If mbInitialized = False Then
            mcolStocks = New ArrayList
            mcolFutures = New ArrayList
            mcolFunds = New ArrayList
            moStocksKB = New CARM2KB(UserAppPath() & "\Stocks1.ini", "")
            moFundsKB = New CARM2KB(UserAppPath() & "\Funds1.ini", "")
            moFuturesKB = New CARM2KB(UserAppPath() & "\Futures2.ini", "")
            moLastNetwork = New CARM2R3

            ' Each list receives the network names found in one folder, and InitUI later hands
            ' these lists to the editing control.
            LoadNetWorks(mcolStocks, UserAppPath() & "\ARM2Networks\Stocks\", "Stocks")
            LoadNetWorks(mcolFutures, UserAppPath() & "\ARM2Networks\Futures\", "Futures")
            LoadNetWorks(mcolFunds, UserAppPath() & "\ARM2Networks\Funds\", "Funds")

            mbInitialized = True
        End If
    End Sub

    ''' <summary>
    ''' Deserialization runs the default constructor first so the shared state exists, then reads
    ''' the CIni stored under "oIni".
    ''' </summary>
    Protected Sub New(oData As SerializationInfo, oContext As StreamingContext)
        Me.New()
        Dim oSettings As CIni
        oSettings = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        ApplySettings(oSettings)
        mbDirty = True
        ' This replaces the date ApplySettings just read with the current time, and the block is
        ' marked dirty.
        mdSettingsDate = Now
    End Sub

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(oData As SerializationInfo, oContext As StreamingContext)
        Dim oSettings As New CIni

        SaveINISettings(oSettings)
        oData.AddValue("oIni", oSettings, GetType(CIni))
    End Sub

    Private Sub ISerializable_GetObjectData(oData As SerializationInfo, oContext As StreamingContext) Implements ISerializable.GetObjectData
        GetObjectData(oData, oContext)
    End Sub

    Friend Property Tolerance() As Integer
        Get
            Return mnTolerance
        End Get
        Set(value As Integer)
            mnTolerance = value
        End Set
    End Property
    ''' <summary>
    ''' The network is shared, so disposing any instance disposes the one network object that every
    ''' instance uses.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        moLastNetwork.Dispose()
    End Sub
    Public Overrides Function Name() As String
        Return "ARM2R3NN"
    End Function

    Public Overrides Function Description() As String
        Return "ARM2 Release3 Neural Network"
    End Function

    Public Overrides Function LongDescription() As String
        Return "Filter signals using the ARM2 neural networks."
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Nothing converts to 0 for an Integer result.
    ''' </summary>
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Return Nothing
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
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The block reports filters but no vote or tracks: it screens other systems' signals instead
    ''' of producing its own.
    ''' </summary>
    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String)
        ' Delegates to the full overload with no DAO database and no OleDb connection.
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String, oDB As DAO.Database, oADOConn As System.Data.OleDb.OleDbConnection)
        Dim oSettings As CIni
        oSettings = New CIni(sStrategyPath, msUniqueID, sStrategyPassWord, oDB)
        ApplySettings(oSettings)

        ' ApplySettings returns 1/1/1970 when no date is stored, so the first load stamps the
        ' current time and writes it back to the settings.
        If mdSettingsDate = #1/1/1970# Then
            mdSettingsDate = Now
            oSettings.SaveData("General", "SettingsDate", mdSettingsDate)
        End If

        oSettings.Dispose()
        mbDirty = False
    End Sub
    Public Overrides Sub SaveSettings(sPath As String, bReSave As Boolean)
        Dim oSettings As CIni
        oSettings = New CIni(sPath, msUniqueID)

        ' The date moves forward only when something changed, so saving unchanged settings keeps
        ' the earlier date.
        If mbDirty Then
            mdSettingsDate = Now
        End If

        SaveINISettings(oSettings)

        mbDirty = False
        oSettings.Dispose()
    End Sub

    Friend Sub SaveINISettings(oIni As CIni)
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub
    Private Sub ApplySettings(oIni As CIni)
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
    End Sub

    Public Overrides Function EditSettings(sProfileName As String, sStrategyPath As String, delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        ' Both delegates are dropped; the extended editor receives Nothing for each.
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    Public Overrides Function EditSettingsEx(sProfileName As String, sPath As String, delAddParam As DelegateAddStrategyFinderParameter, delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim oForm As frmBlockARM2R3
        Dim bOK As Boolean

        ' At least one of the three ARM2 authorizations is required. With none, a message is shown
        ' and False is returned without opening the form.
        If modMain.goSecurity.AuthorizedARM2Stocks = False And modMain.goSecurity.AuthorizedARM2Futures = False And modMain.goSecurity.AuthorizedARM2Funds = False Then
            MsgBox(modLocalize.TL("You're not authorized to use ARM2."), MsgBoxStyle.Exclamation, "Not Authorized")
            EditSettingsEx = False
            Exit Function
        End If

        oForm = New frmBlockARM2R3
        InitUI(oForm.ctlBlockARM2R31, sPath)

        ' Values are read back from the control only on OK, while Terminate and Dispose run in
        ' either case.
        bOK = (oForm.ShowDialog() = DialogResult.OK)
        If bOK Then GetValuesFromUI(oForm.ctlBlockARM2R31)

        oForm.ctlBlockARM2R31.Terminate()
        oForm.Dispose()

        EditSettingsEx = bOK
    End Function

    Public Overrides Sub DeleteSettings(sPath As String)
    End Sub

    Public Overrides Sub SetTimeFrames(nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim oPeriod As CPeriod
        Dim i As Integer

        ' Reads nNumPCs entries from each array, so both must hold at least that many.
        ' SortedList.Add throws if the CPeriod comparer finds two periods equal.
        mcolTimeframes = New System.Collections.SortedList(New CPeriod, nNumPCs)

        For i = 0 To nNumPCs - 1
            oPeriod = New CPeriod(CType(anPeriodicity.GetValue(i), enuPeriodicity), CType(anCompression.GetValue(i), Short))
            mcolTimeframes.Add(oPeriod, oPeriod)
        Next
    End Sub

    Public Overrides Sub GetParameterList(colList As System.Collections.SortedList)
    End Sub

    Public Overrides Sub SetParameters(colList As System.Collections.SortedList, bResetTraining As Boolean)
    End Sub

    Public Overrides Sub SetBlocks(sBaseStrategy As String, asBaseUniqueID() As String, asStrategy() As String, asUniqueID() As String, nIndex As Integer, bSaveSettings As Boolean)
    End Sub

    Public Overrides Sub Plot(sUniqueID As String, sName As String, oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, nStartRec As Integer, nNumRec As Integer, oSymbol As LandeBex, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, oPlot As CSystemPlotExBase, oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    End Sub

    Public Overrides Sub ClickVote(nButton As Short, nShift As Short, sStrategyID As String, sBlockID As String, oDP As CNSDPBase, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, oSymbol As LandeBex, nPeriodicity As enuPeriodicity, nCompression As Short, lRec As Integer, sStrategyPath As String)
        MsgBox("Click voteline: " & lRec.ToString)
    End Sub

    Public Overrides Sub ClickTrack(nButton As Short, nShift As Short, sUniqueID As String, oDP As CNSDPBase, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, nPeriodicity As enuPeriodicity, nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, sName As String, nType As enuTrackType)
        MsgBox("Click " & nType.ToString & ": " & sName)
    End Sub

    Public Overrides Sub Analyze(oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, lStartRec As Integer, lNumRec As Integer, bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, oSymbol As LandeBex, oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        DoAnalyze(CType(oDP, COTDPBase), New CPeriod(nPeriodicity, nCompression), lStartRec, lNumRec, bOptimize, oSymbol, oSignals, Nothing, -1, tSettings.dBTEndDate)
    End Sub

    ''' <summary>
    ''' Maps a symbol type to its knowledge base and loads the matching long and short networks into
    ''' the shared network object. Stock and fund networks are reloaded only when a different family
    ''' is loaded. Futures are reloaded on every call because each commodity can have its own pair.
    ''' </summary>
    Friend Function GetKBAndNetwork(nSymbolType As enuSymbolType, ByRef oARM2KB As CARM2KB, sCommodity As String) As Boolean
        Dim sNetWork As String

        sNetWork = UserAppPath() & "\ARM2Networks\"
        Select Case nSymbolType
            Case CallaRo.enuSymbolType.enuStock, CallaRo.enuSymbolType.enuEuroTraded, CallaRo.enuSymbolType.enuJapanTraded
                sNetWork = sNetWork & "Stocks\"
                If moLastNetwork.NetWorkType <> CARM2R3.enuNetworkType.enuNetworkTypeStocks Then
                    moLastNetwork.LoadNetwork(sNetWork & "stocks_L.net", CARM2R3.enuNetworkType.enuNetworkTypeStocks, 0)
                    moLastNetwork.LoadNetwork(sNetWork & "stocks_S.net", CARM2R3.enuNetworkType.enuNetworkTypeStocks, 1)
                End If
                oARM2KB = moStocksKB
            Case CallaRo.enuSymbolType.enuFund
                sNetWork = sNetWork & "Funds\"
                If moLastNetwork.NetWorkType <> CARM2R3.enuNetworkType.enuNetworkTypeFunds Then
                    moLastNetwork.LoadNetwork(sNetWork & "funds_L.net", CARM2R3.enuNetworkType.enuNetworkTypeFunds, 0)
                    moLastNetwork.LoadNetwork(sNetWork & "funds_S.net", CARM2R3.enuNetworkType.enuNetworkTypeFunds, 1)
                End If
                oARM2KB = moFundsKB
            Case CallaRo.enuSymbolType.enuFutures, CallaRo.enuSymbolType.enuEuroFutures, CallaRo.enuSymbolType.enuJapanFutures
                sNetWork = sNetWork & "Futures\"
                ' If either file of the commodity's pair is missing, the generic "Futures" pair is
                ' used; for example, a commodity "ABC" with only ABC_L.net present loads
                ' Futures_L.net and Futures_S.net.
                If FileExists(sNetWork & sCommodity & "_L.net") = False Or FileExists(sNetWork & sCommodity & "_S.net") = False Then sCommodity = "Futures"
                moLastNetwork.LoadNetwork(sNetWork & sCommodity & "_L.net", CARM2R3.enuNetworkType.enuNetworkTypeFutures, 0)
                moLastNetwork.LoadNetwork(sNetWork & sCommodity & "_S.net", CARM2R3.enuNetworkType.enuNetworkTypeFutures, 1)
                oARM2KB = moFuturesKB
            ' These types share the stock networks and the stock knowledge base.
            Case CallaRo.enuSymbolType.enuUnknown, CallaRo.enuSymbolType.enuIndex, CallaRo.enuSymbolType.enuUSTraded, CallaRo.enuSymbolType.enuOption
                sNetWork = sNetWork & "Stocks\"
                If moLastNetwork.NetWorkType <> CARM2R3.enuNetworkType.enuNetworkTypeStocks Then
                    moLastNetwork.LoadNetwork(sNetWork & "stocks_L.net", CARM2R3.enuNetworkType.enuNetworkTypeStocks, 0)
                    moLastNetwork.LoadNetwork(sNetWork & "stocks_S.net", CARM2R3.enuNetworkType.enuNetworkTypeStocks, 1)
                End If
                oARM2KB = moStocksKB

            Case Else
                ' Any other type returns False and leaves oARM2KB unassigned; DoAnalyze then
                ' stops.
                Return False
        End Select

        GetKBAndNetwork = True
    End Function

    Friend Sub InitUI(oCtl As ctlBlockARM2R3, sPath As String)
        oCtl.Initialize(sPath, msUniqueID, mcolStocks, mcolFutures, mcolFunds)
    End Sub

    Friend Sub GetValuesFromUI(oCtl As ctlBlockARM2R3)
        oCtl.GetValues()
    End Sub


    ''' <summary>
    ''' Fills colNetWorks with the network names found in sDirectory. The default name comes first
    ''' as given, and the others follow upper-cased and sorted. A missing folder leaves the list
    ''' unchanged.
    ''' </summary>
    Private Sub LoadNetWorks(colNetWorks As ArrayList, sDirectory As String, sDefaultNetWork As String)
        Dim sFile As String
        Dim sNetwork As String
        Dim oFileInfo As FileInfo
        Dim bHasDefaultNetWork As Boolean

        'Return empty list if no directory available
        If DirectoryExists(sDirectory) = False Then Exit Sub

        ' Dir returns the first match here and the next match on each call to Dir(); an empty
        ' string ends the loop.
        sFile = Dir(sDirectory & "\*_L.NET")

        Do While Len(sFile) > 0
            oFileInfo = New FileInfo(sDirectory & "\" & sFile)
            ' Strips the six characters "_L.NET", so "Gold_L.NET" gives "Gold".
            sNetwork = Left(oFileInfo.Name, Len(oFileInfo.Name) - 6)

            'Add networks found only if all four files reside in this directory
            If FileExists(sDirectory & sNetwork & "_L.NET") = True _
            And FileExists(sDirectory & sNetwork & "_S.NET") = True _
            And FileExists(sDirectory & sNetwork & "_L.CFG") = True _
            And FileExists(sDirectory & sNetwork & "_S.CFG") = True Then

                ' Comparison ignores case; the default network is held back so it can be placed
                ' first after sorting.
                If StrComp(sDefaultNetWork, sNetwork, CompareMethod.Text) = 0 Then
                    bHasDefaultNetWork = True
                Else
                    colNetWorks.Add(UCase(sNetwork))
                End If
            End If
            sFile = Dir()
        Loop

        colNetWorks.Sort()

        ' Inserting after the sort keeps the default at index 0 whatever its alphabetical
        ' position.
        If bHasDefaultNetWork Then colNetWorks.Insert(0, sDefaultNetWork)
    End Sub

    ''' <summary>
    ''' Analyzes the voted signals in lStartRec..lStartRec+lNumRec-1. With nProbeRec = -1 it writes
    ''' the vote line. Otherwise it only captures the network output for record nProbeRec into
    ''' tARM2Probe.
    ''' </summary>
    Private Sub DoAnalyze(oDP As COTDPBase, oPeriod As CPeriod, lStartRec As Integer, lNumRec As Integer, bOptimize As Boolean, oSymbol As LandeBex, ByRef oSignals As CVotingSignalsBase, ByRef tARM2Probe As CARM2KB.ARM2_KBOutput, nProbeRec As Integer, dBTEndDate As Date)
        Dim oARM2KB As CARM2KB
        Dim i As Integer
        Dim tTrack As CVotingSignals.TypeTrack
        Dim anNoTrack() As Integer
        Dim anShortPPivots() As Integer
        Dim anMediumPPivots() As Integer
        Dim anLongPPivots() As Integer
        Dim anShortVPivots() As Integer
        Dim anMediumVPivots() As Integer
        Dim anLongVPivots() As Integer
        Dim anARMScore() As Short
        Dim anARMRec() As Integer
        Dim anARMSig() As Integer
        Dim anTracks() As Integer
        Dim asTracks() As String
        Dim atTrack()() As Integer
        Dim atSysStats() As TypeSysStats

        Dim nNumSystems As Integer
        Dim nIndex As Integer
        Dim lLastRec As Integer
        Dim lRec As Integer
        Dim kboutput As CARM2KB.ARM2_KBOutput
        Dim afOpen() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim afVolume() As Single
        Dim nNumUsedTracks As Integer
        Dim sName As String
        Dim afEmpty() As Single = New Single() {1.0F}

        ' These three early exits return without writing any vote line: the user lacks
        ' authorization for the symbol type, the periodicity is not time-based, or no voted
        ' signals exist.
        If Not modMain.goSecurity.AuthorizedARM2(CType(oDP, CNSDPBase).SymbolType) Then Exit Sub
        If CPeriod.IsTimeBased(oPeriod.Periodicity) = False Then Exit Sub
        ' Holds the voted signals for this period as record numbers (anRec) and signals (anSig),
        ' with nNumSignals as the count.
        tTrack = New CVotingSignals.TypeTrack(oSignals, oPeriod, anNoTrack, anNoTrack)
        If tTrack.nNumSignals = 0 Then Exit Sub

        lLastRec = lStartRec + lNumRec - 1

        nNumSystems = oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression)
        ' Scores are indexed by record number, so the array covers records 0 through the last
        ' analysed record.
        ReDim anARMScore(lStartRec + lNumRec - 1)
        ReDim atTrack(nNumSystems - 1)
        ReDim asTracks(nNumSystems - 1)
        ReDim atSysStats(nNumSystems - 1)

        ' Tracks with signals in the range are packed at the front of atTrack, asTracks and
        ' atSysStats, counted by nNumUsedTracks; slots past that count stay empty.
        For nIndex = 0 To nNumSystems - 1
            If oSignals.TrackSignalsRange(oPeriod.Periodicity, oPeriod.Compression, CShort(nIndex), 0, lStartRec + lNumRec, sName, False, False, Nothing, 0, anTracks, Nothing) > 0 Then
                'Record track data
                atTrack(nNumUsedTracks) = anTracks
                ' Cuts the name at its last '-' and then, if the full name contains ':', cuts
                ' again at the last ':'; for example "Sys:A-3" becomes "Sys:A" and then "Sys".
                ' AnalyzeDay uses the result as the system key.
                i = sName.LastIndexOf("-"c)
                If i < 0 Then
                    asTracks(nNumUsedTracks) = sName
                Else
                    asTracks(nNumUsedTracks) = Mid(sName, 1, sName.LastIndexOf("-"c))
                End If

                i = sName.LastIndexOf(":"c)
                If i >= 0 Then
                    sName = asTracks(nNumUsedTracks)
                    asTracks(nNumUsedTracks) = Mid(sName, 1, sName.LastIndexOf(":"c))
                End If

                'Retrieve parameters associated with track
                oSignals.TrackStatistics(oPeriod.Periodicity, oPeriod.Compression, CShort(nIndex), dBTEndDate, atSysStats(nNumUsedTracks))
                nNumUsedTracks += 1
            End If
        Next

        ' In normal mode an unsupported symbol type clears the vote line and stops. Probe calls
        ' (nProbeRec not -1) stop without touching the vote line.
        If Not GetKBAndNetwork(CType(oDP, CNSDPBase).SymbolType, oARM2KB, oSymbol.Commodity) Then
            If nProbeRec = -1 Then oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, CType(oDP, CNSDPBase).NumRec, 0, CType(Nothing, Integer()), CType(Nothing, Integer()), CType(Nothing, TypePatternSystemInfo()), CType(Nothing, Short()), CType(Nothing, Short()))
            Exit Sub
        End If

        ' The shared network is reset before the records are scanned.
        moLastNetwork.Reset()

        afOpen = CType(oDP, CNSDPBase).ArrOpen()
        afClose = CType(oDP, CNSDPBase).ArrClose()
        afHigh = CType(oDP, CNSDPBase).ArrHigh()
        afLow = CType(oDP, CNSDPBase).ArrLow()
        afVolume = CType(oDP, CNSDPBase).ArrVolume()


        ' Element 0 of each pivot calculation fills the P arrays and element 1 fills the V arrays,
        ' for short, medium and long terms; afEmpty is the one-element parameter array given to
        ' every calculation.
        anShortPPivots = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuShortTerm, afEmpty).ArrayIntegerData(0)
        anMediumPPivots = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuMediumTerm, afEmpty).ArrayIntegerData(0)
        anLongPPivots = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuLongTerm, afEmpty).ArrayIntegerData(0)
        anShortVPivots = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuShortTerm, afEmpty).ArrayIntegerData(1)
        anMediumVPivots = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuMediumTerm, afEmpty).ArrayIntegerData(1)
        anLongVPivots = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuLongTerm, afEmpty).ArrayIntegerData(1)

        ' Only voted signals inside the requested range are analysed; each call may append one
        ' entry to anARMRec and anARMSig.
        For i = 0 To tTrack.nNumSignals - 1
            lRec = tTrack.anRec(i)
            If (lStartRec <= lRec) And (lRec <= lLastRec) Then
                ' Cleared before each call, so the probe receives Nothing when no network was
                ' consulted for that record; otherwise it gets the last network output, even if
                ' its score was rejected.
                kboutput = Nothing
                AnalyzeDay(CType(oDP, CNSDPBase).Date(lRec), afOpen, afClose, afHigh, afLow, afVolume, lRec, lLastRec, anShortPPivots, anMediumPPivots, anLongPPivots, anShortVPivots, anMediumVPivots, anLongVPivots, bOptimize, oSymbol, oSignals, oARM2KB, tTrack.anSig(i), atTrack, asTracks, atSysStats, nNumUsedTracks, anARMRec, anARMSig, anARMScore, kboutput)
                If nProbeRec = lRec Then tARM2Probe = kboutput
            End If
        Next

        ' Only a normal run writes the vote line; when no signal passed, an empty vote line with
        ' count 0 is written.
        If nProbeRec = -1 Then
            If anARMSig Is Nothing Then
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, CType(oDP, CNSDPBase).NumRec, 0, CType(Nothing, Integer()), CType(Nothing, Integer()), CType(Nothing, TypePatternSystemInfo()), CType(Nothing, Short()), CType(Nothing, Short()))
            Else
                ' The accepted record numbers are copied into a fresh array; the same score array
                ' is passed as both the long and the short scores.
                ReDim anTracks(anARMRec.Length - 1)
                For i = 0 To anARMRec.Length - 1
                    anTracks(i) = anARMRec(i)
                Next
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, CType(oDP, CNSDPBase).NumRec, anARMSig.GetLength(0), anARMSig, anTracks, Nothing, anARMScore, anARMScore)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scores one voted signal at bar nToday. Systems are checked in packed order, and only those
    ''' whose own signal sign matches the vote count. The first matching system whose network
    ''' returns a positive score sets the result and ends the loop, because any positive score beats
    ''' the starting 0.
    ''' </summary>
    Private Sub AnalyzeDay(dToday As Date, afOpen() As Single, afClose() As Single, afHigh() As Single, afLow() As Single, afVolume() As Single, nToday As Integer, nEnd As Integer, anShortPPivots() As Integer, anMediumPPivots() As Integer, anLongPPivots() As Integer, anShortVPivots() As Integer, anMediumVPivots() As Integer, anLongVPivots() As Integer, bOptimize As Boolean, oSymbol As LandeBex, ByRef oSignals As CVotingSignalsBase, oARM2KB As CARM2KB, nVotedSig As Integer, anSysSig()() As Integer, asSystem() As String, atSysStats() As TypeSysStats, nNumSystems As Integer, ByRef anARMRec() As Integer, ByRef anARMSig() As Integer, ByRef anARMScore() As Short, ByRef kboutput As CARM2KB.ARM2_KBOutput)
        Dim nIndex As Integer
        Dim nARMScore As Single = 0.0F
        Dim nThisScore As Single = 0.0F
        Dim sARM2_Letter As Char
        Dim sKey As String
        Dim fValue As Single
        Dim oARMKeyData As CARM2KB.ARM2_CalcKeyOutput = New CARM2KB.ARM2_CalcKeyOutput
        Dim poARM2KBPivotPoint As CARM2KB.ARM2_PivotPoint = Nothing
        Dim afTempParms() As Single
        Dim oSystem As CSystemBase
        Dim nVoteSign As PelviLix.enuSigSign = PelviLix.SigSign(nVotedSig)
        Dim nSysSign As PelviLix.enuSigSign

        For nIndex = 0 To nNumSystems - 1
            'Default value
            nSysSign = PelviLix.SigSign(PelviLix.GetSignal(nToday, anSysSig(nIndex), mnTolerance, False))

            If nSysSign = PelviLix.enuSigSign.enuSigSignPos Then
                sARM2_Letter = "L"c
            ElseIf nSysSign = PelviLix.enuSigSign.enuSigSignNeg Then
                sARM2_Letter = "S"c
            Else
                sARM2_Letter = " "c
            End If

            If nVoteSign = nSysSign Then
                ' Pivot points are built only once per day, on the first system that agrees with
                ' the vote, and all later systems reuse them.
                If poARM2KBPivotPoint Is Nothing Then
                    poARM2KBPivotPoint = New CARM2KB.ARM2_PivotPoint
                    poARM2KBPivotPoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anShortPPivots, anShortVPivots, enuTerm.enuShortTerm)
                    poARM2KBPivotPoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anMediumPPivots, anMediumVPivots, enuTerm.enuMediumTerm)
                    poARM2KBPivotPoint.GetPivotPionts(nToday, nEnd, afClose, afHigh, afLow, anLongPPivots, anLongVPivots, enuTerm.enuLongTerm)
                End If

                afTempParms = atSysStats(nIndex).resParm
                oSystem = CType(modSDK.gcolAllSystemObjects(asSystem(nIndex)), CSystemBase)
                fValue = 0.0!
                ' The system's first parameter feeds the key only when its name contains
                ' "Periods", ignoring case; otherwise 0 is used.
                If oSystem.NumParameters > 0 Then
                    If InStr(oSystem.ParameterName(0), "Periods", CompareMethod.Text) <> 0 Then
                        fValue = afTempParms(0)
                    End If
                End If

                oARMKeyData = oARM2KB.CalcKey(nToday, dToday, fValue, afOpen, afClose, afHigh, afLow, afVolume, poARM2KBPivotPoint)
                ' A missing key ends the whole day with nothing recorded, even if systems later in
                ' the list would agree.
                If oARMKeyData Is Nothing Then Exit Sub

                kboutput = moLastNetwork.MICROPREDITOR(asSystem(nIndex), sARM2_Letter, enuTerm.enuMediumTerm, oARMKeyData)
                If Not (kboutput Is Nothing) Then
                    ' No hits means no score for this system, so the loop moves on to the next
                    ' one.
                    If CType((kboutput.nGHits + kboutput.nLHits), Short) = 0 Then Continue For
                    ' The score is the percentage of G hits among all hits; for example 7 G and 3
                    ' L hits give 70, which passes the cutoff of 60.
                    nThisScore = CSng(kboutput.nGHits / CType((kboutput.nGHits + kboutput.nLHits), Short) * 100)
                    If nThisScore > nARMScore Then
                        nARMScore = nThisScore
                        sKey = kboutput.skbInfo
                        Exit For
                    End If
                End If
            End If
        Next

        If nARMScore > 0 Then
            ' In optimize mode any positive score is kept; otherwise the score must reach
            ' ADVISORCUTOFF.
            If bOptimize Or (nARMScore >= ADVISORCUTOFF) Then
                If anARMRec Is Nothing Then
                    ReDim anARMRec(0)
                    ReDim anARMSig(0)
                Else
                    ' Each array grows by one slot while keeping its contents, and the new last
                    ' slot takes this record; the score is rounded to a Short at index nToday.
                    ReDim Preserve anARMRec(anARMRec.GetLength(0))
                    ReDim Preserve anARMSig(anARMSig.GetLength(0))
                End If
                anARMRec(anARMRec.GetLength(0) - 1) = nToday
                anARMSig(anARMSig.GetLength(0) - 1) = nVotedSig
                anARMScore(nToday) = CType(nARMScore, Short)
            End If
        End If
    End Sub

    Private Sub DoAssistant()
    End Sub

    Private Sub DoVoteProbe()
    End Sub

    ' Sets vote probe data for the R3 neural network
    Friend Sub SetupVoteProbe(ByRef oARMR3Probe As ctlBlockARM2R3Probe, oSignals As CVotingSignalsBase, dBTEndDate As Date, oDP As CNSDPBase, nRec As Integer, oSymbol As LandeBex, nVotedSignal As modSignals.enuSigSign)
        Dim oPeriod As New CPeriod(oDP.Periodicity, oDP.Compression)
        Dim tARM2KBOutput As CARM2KB.ARM2_KBOutput

        DoAnalyze(CType(oDP, COTDPBase), oPeriod, 0, nRec + 1, False, oSymbol, oSignals, tARM2KBOutput, nRec, dBTEndDate)
        oARMR3Probe.SetupVoteProbe(oDP, oSignals, nRec, tARM2KBOutput, nVotedSignal)
    End Sub
End Class
