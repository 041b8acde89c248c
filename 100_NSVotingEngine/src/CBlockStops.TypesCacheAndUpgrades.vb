' Gives a stop-based strategy block its parameter dialogs, a per-bar exit cache, order fill checks
' and step-by-step upgrades of its stored settings tables. Exit results are memoized per entry bar
' and direction: GetCachedExits picks or builds a cache slot for the current data, and
' Cache_CalculateExit fills that slot's entries on first use and returns them afterwards. The
' Check*Order functions decide whether a single bar fills an order and at what price. CheckVersion
' reads the stored version from the ini and runs each conversion from that version onward, in a
' fixed order.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix
Imports EvmeRen
Imports NSEditor
Imports NorriVo
Imports Microsoft.Win32

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements IDisposable

#Region "Private Types"
    ''' <summary>
    ''' Settings for one stop as held in mcolStops: whether it is on, whether its parameters are
    ''' optimized, and the range, step, optimized and default values for each parameter. DoAssistant
    ''' shows afDefParam whenever the stop is not optimized or no optimized result loads.
    ''' </summary>
    Private Structure TypeStopInfo
        Public ReadOnly oStop As CStopBase
        Public bEnabled As Boolean
        Public bOptimize As Boolean
        Public abOptimize() As Boolean 'not used anymore, to remove
        Public afMinParam() As Single
        Public afMaxParam() As Single
        Public afIncParam() As Single
        Public afOptParam() As Single
        Public afDefParam() As Single ' default params to store in db when not optimized 
        Public Sub New(ByVal oStop As CStopBase)
            Me.oStop = oStop
        End Sub
    End Structure

    ''' <summary>
    ''' One exit-cache slot. The symbol, periodicity, compression, record count, end record and last
    ''' bar's OHLCV form the key GetCachedExits matches against. The per-bar arrays are indexed by
    ''' entry record and sized to NumRec. abCalculatedLong and abCalculatedShort mark which atLongs
    ''' and atShorts entries already hold a computed exit.
    ''' </summary>
    Private Structure tCachedExits
        Public sModel As String
        Public sSymbol As String
        Public nPeriodicity As enuPeriodicity
        Public nCompression As Integer
        Public lNumRec As Long
        Public nEndRec As Long
        Public fOpenPrice As Single
        Public fHighPrice As Single
        Public fLowPrice As Single
        Public fClosePrice As Single
        Public fVolume As Single
        Public dCreation As Date
        ''' <summary>
        ''' Per-bar filter results for this slot; whether they are valid is flagged by
        ''' bCachedFilter, which InitializeCache resets to False.
        ''' </summary>
        Public abLongFilterPass() As Boolean
        Public abShortFilterPass() As Boolean
        Public bCachedFilter As Boolean
        Public bPassAll As Boolean
        Public atLongs() As tPSTD
        Public atShorts() As tPSTD
        Public abCalculatedLong() As Boolean
        Public abCalculatedShort() As Boolean
        ''' <summary>
        ''' True while the slot is in use. GetCachedExits reuses any slot where this is False before
        ''' growing matExits.
        ''' </summary>
        Public bModelCached As Boolean

        ''' <summary>
        ''' Frees the per-bar arrays and zeroes lNumRec but leaves bModelCached unchanged. Callers
        ''' that free a slot for reuse must clear that flag themselves, as ResetCachedStops(nNumSec)
        ''' does.
        ''' </summary>
        Public Sub Dispose()
            Me.lNumRec = 0
            Me.abLongFilterPass = Nothing
            Me.abShortFilterPass = Nothing
            Me.atLongs = Nothing
            Me.atShorts = Nothing
            Me.abCalculatedLong = Nothing
            Me.abCalculatedShort = Nothing
        End Sub
    End Structure

    ''' <summary>
    ''' Entry rule settings: the execution mode, which side to trade and the rule's parameter
    ''' ranges. DoAssistant reads afDefParam as the fallback for "Bars" and "Time Limit" in the
    ''' range entry modes.
    ''' </summary>
    Friend Structure TypeEntryExecution
        Public msName As String
        Public mnExecution As enumEntryExecution
        Public mnEnterTrades As enumEnterTrades
        Public mnOptimizeBy As enuCalculationType
        Public bEnabled As Boolean
        Public bOptimize As Boolean
        Public mnNumParam As Integer
        Public abOptimize() As Boolean
        Public afMinParam() As Single
        Public afMaxParam() As Single
        Public afIncParam() As Single
        Public afOptParam() As Single
        Public afDefParam() As Single ' default params to store in db when not optimized 
    End Structure

    Friend Structure TypeExitExecution
        Public msName As String
        Public mnExecution As enumExitExecution
        Public mnOptimizeBy As enuCalculationType
    End Structure

    ''' <summary>
    ''' Re-entry settings. DoAssistant reads three parameters from it: Max Reentry, Max Loss and
    ''' Time Limit, in that order.
    ''' </summary>
    Friend Structure TypeReEntryExecution
        Public msName As String
        Public mnExecution As enumReEntryExecution
        Public mnOptimizeBy As enuCalculationType
        Public bEnabled As Boolean
        Public bOptimize As Boolean
        Public mnNumParam As Integer
        Public abOptimize() As Boolean
        Public afMinParam() As Single
        Public afMaxParam() As Single
        Public afIncParam() As Single
        Public afOptParam() As Single
        Public afDefParam() As Single ' default params to store in db when not optimized 
    End Structure

    ''' <summary>
    ''' Exit result for one entry record, as filled by CalculateExit and stored per bar in a cache
    ''' slot's atLongs or atShorts.
    ''' </summary>
    Friend Structure tPSTD
        Public nRec As Integer
        Public nBarSigEntry As Integer
        Public nBarSigExit As Integer
        Public nBarEntry As Integer
        Public nBarExit As Integer
        Public sigExit As Integer
        Public fPrcEntry As Single
        Public fLossLevel As Single
        Public sLossStop As String
        Public fProfitLevel As Single
        Public sProfitStop As String
        Public asStops() As String
        Public afStopLevels() As Single
        Public abStopActive() As Boolean
        Public nNumStops As Integer
    End Structure
#End Region

#Region "Private Enums"
    Private Enum enuSignalState
        None = 0
        InLong = 1
        PendingLong = 2
        PendingExitLong = 3
        ReEntryLong = 4
        InShort = 5
        PendingShort = 6
        PendingExitShort = 7
        ReEntryShort = 8
    End Enum

    Friend Enum enumEnterTrades
        enuLongs = 0
        enuShorts = 1
        enuBoth = 2
    End Enum

    Friend Enum enumEntryExecution
        enuStopMarketDisabled = 0
        enuMarketOnClose = 1
        enuMarketOnOpen = 2
        enuMarketRange = 3
        enuLimitRange = 4
        enuSWLevel = 5
    End Enum

    Public Enum enumExitExecution
        enuMarketOnClose = 0
        enuMarketOnOpen = 1
        enuStopMarket = 2
        enuMarketOnCloseThruStop = 3
        enuMarketReversal = 4
    End Enum

    Friend Enum enumReEntryExecution
        enuNone = 0
        enuReEnter = 1
        enuReverse = 2
    End Enum
#End Region

#Region "Private data"

    '------------------------------------
    ' New execution types for entry, exit and re-entry
    '------------------------------------

#End Region

    ''' <summary>
    ''' Builds a plain-text list of the parameter values in effect and shows it in a modal assistant
    ''' dialog. Entry parameters appear only for the market-range and limit-range entry modes. Every
    ''' stop in mcolStops is listed. Re-entry parameters appear unless re-entry is None. An
    ''' optimized value is taken from the stored result for the backtest end date when LoadResult
    ''' succeeds; otherwise the default parameters are shown.
    ''' </summary>
    Public Sub DoAssistant(ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal tSettings As TypeAnalyzeSettings)

        Dim frmAssistant As FrmSystemAssistant
        Dim tInfo As TypeStopInfo
        Dim nIndex As Integer
        Dim afParam() As Single
        Dim sTitle As String
        Dim sStatusLine As String
        Dim sStopDescription As String = ""
        ' Names are padded to nOffset + 10 = 30 characters so the values line up in one column.
        Dim nOffset As Integer = 20

        sTitle = "Assistant for " & msUniqueID
        sStatusLine = msUniqueID

        If mtEntryExecution.mnExecution = enumEntryExecution.enuMarketRange Or mtEntryExecution.mnExecution = enumEntryExecution.enuLimitRange Then
            If Not CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Entry", mtEntryExecution.msName, tSettings, afParam) Then
                afParam = mtEntryExecution.afDefParam
            End If

            sStopDescription = "Parameters (entry):" & vbCrLf & _
                    "Bars".PadRight(nOffset + 10, " ") & afParam.GetValue(0) & vbCrLf & _
                    "Time Limit".PadRight(nOffset + 10, " ") & afParam.GetValue(1) & vbCrLf

        End If

        ' Adds a blank line only when an entry section was written, separating it from the stop
        ' sections.
        If Len(sStopDescription) > 0 Then sStopDescription = sStopDescription & vbCrLf

        For Each tInfo In mcolStops.Values

            sStopDescription = sStopDescription & "Parameters (" & tInfo.oStop.Name & "):" & vbCrLf

            If tInfo.oStop.NumParameters > 0 Then

                ' Only optimized stops have a stored result to load. A non-optimized stop always
                ' shows its defaults.
                If tInfo.bOptimize Then
                    If Not CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Stops", tInfo.oStop.Name, tSettings, afParam) Then
                        afParam = tInfo.afDefParam
                    End If
                Else
                    afParam = tInfo.afDefParam
                End If

                For nIndex = 0 To tInfo.oStop.NumParameters - 1
                    sStopDescription = sStopDescription & tInfo.oStop.ParameterName(nIndex).PadRight(nOffset + 10, " ") & afParam.GetValue(nIndex) & vbCrLf
                Next

            Else
                sStopDescription = sStopDescription & TL("This stop does not have any parameters.") & vbCrLf
            End If

            sStopDescription = sStopDescription & vbCrLf

        Next

        If Len(sStopDescription) > 0 Then sStopDescription = sStopDescription & vbCrLf

        If mtReEntryExecution.mnExecution <> enumReEntryExecution.enuNone Then

            If Not CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "ReEntry", mtReEntryExecution.msName, tSettings, afParam) Then
                afParam = mtReEntryExecution.afDefParam
            End If

            sStopDescription = sStopDescription & "Parameters (re-entry):" & vbCrLf & _
                    "Max Reentry".PadRight(nOffset + 10, " ") & afParam.GetValue(0) & vbCrLf & _
                    "Max Loss".PadRight(nOffset + 10, " ") & afParam.GetValue(1) & vbCrLf & _
                    "Time Limit".PadRight(nOffset + 10, " ") & afParam.GetValue(2) & vbCrLf

        End If

        ' The dialog is shown modally and disposed as soon as it closes, so it holds no resources
        ' afterwards.
        frmAssistant = New FrmSystemAssistant(sTitle, Nothing, sStatusLine, "", "", sStopDescription, "", False, enuSystemClass.General)
        frmAssistant.ShowDialog()
        frmAssistant.Dispose()

    End Sub

    ''' <summary>
    ''' Opens the probe dialog for one bar, passing the current entry, exit and re-entry settings
    ''' and their parameter tables.
    ''' </summary>
    Public Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer)

        Dim frmBlockProbe As frmBlockStopsProbe
        Dim oPeriod As CPeriod

        ' Rejects bars outside the data. With NumRec = 100, only records 0 to 99 open the dialog.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then
            Exit Sub
        End If

        oPeriod = New CPeriod(oDP.Periodicity, oDP.Compression)

        frmBlockProbe = New frmBlockStopsProbe(oDP, oSignals, oPeriod, nRec, _
                                               mtEntryExecution, mdtEntryParameters, _
                                               mtExitExecution, mdtStops, _
                                               mtReEntryExecution, mdtReEntryParameters)

        frmBlockProbe.ShowDialog()
        frmBlockProbe.Dispose()

    End Sub

    ''' <summary>
    ''' Returns the index of the cache slot to use for this data and end record, or -1 when exit
    ''' caching is off. A slot matches only if the symbol, record count, end record, periodicity,
    ''' compression and every OHLCV value of the last bar are equal. A change to the last bar
    ''' therefore forces a new slot. When nothing matches, slots older than 15 seconds are released
    ''' and the first free slot is used. If no slot is free, matExits grows by one. The chosen slot
    ''' is always reinitialized before it is returned.
    ''' </summary>
    Private Function GetCachedExits(ByVal oDP As CNSDPBase, ByVal nEndRec As Integer) As Integer

        Dim nResult As Integer
        Dim nIndex As Integer

        ' Caching off means -1. Cache_CalculateExit then computes directly and never indexes
        ' matExits.
        If mbCacheExits = False Then Return -1

        For nIndex = 0 To mnNumCachedExits - 1

            With matExits(nIndex)

                If .bModelCached = True And .sSymbol = oDP.Symbol Then
                    If .lNumRec = oDP.NumRec And .nEndRec = nEndRec And _
                        .nPeriodicity = oDP.Periodicity And .nCompression = oDP.Compression Then

                        If .fOpenPrice = oDP.Open(oDP.NumRec - 1) And _
                            .fHighPrice = oDP.High(oDP.NumRec - 1) And _
                            .fLowPrice = oDP.Low(oDP.NumRec - 1) And _
                            .fClosePrice = oDP.Close(oDP.NumRec - 1) And _
                            .fVolume = oDP.Volume(oDP.NumRec - 1) Then

                            Return nIndex

                        End If

                    End If


                End If

            End With

        Next

        'not found, reset the entries cached more than 15 seconds ago...
        ResetCachedStops(15)

        'look for an empty place
        nResult = -1
        For nIndex = 0 To mnNumCachedExits - 1
            If matExits(nIndex).bModelCached = False Then
                nResult = nIndex
                Exit For
            End If
        Next

        ' No free slot: append one. ReDim Preserve keeps the existing slots and their indices
        ' unchanged.
        If nResult = -1 Then
            mnNumCachedExits = mnNumCachedExits + 1
            ReDim Preserve matExits(mnNumCachedExits - 1)
            nResult = mnNumCachedExits - 1
        End If

        InitializeCache(nResult, oDP, nEndRec)

        Return nResult

    End Function

    ''' <summary>
    ''' Prepares a slot for the current data. The per-bar arrays are sized to NumRec, and a fresh
    ''' ReDim leaves every calculated flag False. The key fields GetCachedExits compares later are
    ''' recorded, and dCreation starts the slot's age for the timed reset.
    ''' </summary>
    Private Sub InitializeCache(ByVal nCache As Integer, ByVal oDP As CNSDPBase, ByVal nEndRec As Integer)

        Dim lNumRec As Integer

        lNumRec = oDP.NumRec

        With matExits(nCache)

            ReDim .abLongFilterPass(lNumRec - 1)
            ReDim .abShortFilterPass(lNumRec - 1)
            ReDim .atLongs(lNumRec - 1)
            ReDim .atShorts(lNumRec - 1)
            ReDim .abCalculatedLong(lNumRec - 1)
            ReDim .abCalculatedShort(lNumRec - 1)
            .bCachedFilter = False
            .bModelCached = True

            .sSymbol = oDP.Symbol
            .nPeriodicity = oDP.Periodicity
            .nCompression = oDP.Compression
            .lNumRec = oDP.NumRec
            .nEndRec = nEndRec

            .fOpenPrice = oDP.Open(oDP.NumRec - 1)
            .fHighPrice = oDP.High(oDP.NumRec - 1)
            .fLowPrice = oDP.Low(oDP.NumRec - 1)
            .fClosePrice = oDP.Close(oDP.NumRec - 1)
            .fVolume = oDP.Volume(oDP.NumRec - 1)
            .dCreation = Now

        End With

    End Sub

    ''' <summary>
    ''' Frees every slot and empties matExits. ReDim to -1 leaves a zero-length array, so loops
    ''' bounded by mnNumCachedExits - 1 run zero times.
    ''' </summary>
    Private Sub ResetCachedStops()

        Dim nIndex As Integer

        For nIndex = 0 To mnNumCachedExits - 1
            matExits(nIndex).Dispose()
        Next

        mnNumCachedExits = 0
        ReDim matExits(-1)

    End Sub

    ''' <summary>
    ''' Releases slots created more than nNumSec seconds ago. Date ticks are 100 ns, so one second
    ''' is 10,000,000 ticks; with nNumSec = 15 the limit is 150,000,000 ticks. Released slots stay
    ''' in matExits and are marked free for reuse, so indices of live slots never shift.
    ''' </summary>
    Private Sub ResetCachedStops(ByVal nNumSec As Integer)

        Dim nIndex As Integer

        For nIndex = 0 To mnNumCachedExits - 1
            If Math.Abs(Now.Ticks - matExits(nIndex).dCreation.Ticks) > (nNumSec * 10000000&) Then
                matExits(nIndex).bModelCached = False
                matExits(nIndex).Dispose()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the exit for one entry record through tPSTD. With caching on, CalculateExit runs
    ''' only the first time a given entry record and direction is asked for in this slot. The result
    ''' is stored in atLongs or atShorts, and later calls copy the stored value. Longs and shorts
    ''' are tracked separately, so each entry bar can be computed at most twice per slot. With
    ''' caching off, every call computes afresh.
    ''' </summary>
    Private Sub Cache_CalculateExit(ByVal nCache As Integer, ByRef tPSTD As tPSTD, ByVal oDP As CNSDPBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal nEnd As Integer, ByVal fEntryValue As Single, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

        If mbCacheExits = True Then

            If bLong = True Then
                If matExits(nCache).abCalculatedLong(nEntryRec) = False Then
                    ' The cached element is passed ByRef so CalculateExit writes straight into the
                    ' slot before the flag is set.
                    CalculateExit(nCache, matExits(nCache).atLongs(nEntryRec), oDP, bLong, nEntryRec, nEnd, fEntryValue, anLongScore, anShortScore)
                    matExits(nCache).abCalculatedLong(nEntryRec) = True
                End If
                tPSTD = matExits(nCache).atLongs(nEntryRec)
            Else
                If matExits(nCache).abCalculatedShort(nEntryRec) = False Then
                    CalculateExit(nCache, matExits(nCache).atShorts(nEntryRec), oDP, bLong, nEntryRec, nEnd, fEntryValue, anLongScore, anShortScore)
                    matExits(nCache).abCalculatedShort(nEntryRec) = True
                End If
                tPSTD = matExits(nCache).atShorts(nEntryRec)
            End If

        Else
            CalculateExit(nCache, tPSTD, oDP, bLong, nEntryRec, nEnd, fEntryValue, anLongScore, anShortScore)
        End If

    End Sub

    ''' <summary>
    ''' A market order always fills, at the bar's open.
    ''' </summary>
    Private Function CheckMarketOrder(ByVal fOpen As Single, ByRef fExecutedPrice As Single) As Boolean
        fExecutedPrice = fOpen
        Return True
    End Function

    ''' <summary>
    ''' Tests whether a limit order fills on this bar. A zero open, high or low returns False, the
    ''' function's default value. A buy limit fills at the open when the bar opens at or below the
    ''' limit, for example limit 10 and open 9.8 fill at 9.8. Otherwise it fills at the limit if the
    ''' low reaches it, for example open 10.5 and low 9.9 fill at 10. Sells mirror this using the
    ''' high.
    ''' </summary>
    Private Function CheckLimitOrder(ByVal bBuy As Boolean, ByVal fLimit As Single, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByRef fPriceExecuted As Single) As Boolean

        If (fOpen = 0 Or fLow = 0 Or fHigh = 0) Then Exit Function

        If (bBuy = True And fOpen <= fLimit) Or (bBuy = False And fOpen >= fLimit) Then
            fPriceExecuted = fOpen
            Return True
        End If

        If (bBuy = True And fLow <= fLimit) Or (bBuy = False And fHigh >= fLimit) Then
            fPriceExecuted = fLimit
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Tests whether a stop-market order triggers on this bar. A buy stop at 10 fills at the open
    ''' if the bar opens at or above it, for example open 10.2 fills at 10.2. Otherwise it fills at
    ''' 10 if the high reaches 10. Sells mirror this with the low. When neither holds, or any price
    ''' is zero, the function returns its default value, False.
    ''' </summary>
    Private Function CheckStopMarketOrder(ByVal bBuy As Boolean, ByVal fStop As Single, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByRef fExecutedPrice As Single) As Boolean

        If (fOpen = 0 Or fLow = 0 Or fHigh = 0) Then Exit Function

        If (bBuy = True And fOpen >= fStop) Or (bBuy = False And fOpen <= fStop) Then
            fExecutedPrice = fOpen
            Return True
        End If

        If (bBuy = True And fHigh >= fStop) Or (bBuy = False And fLow <= fStop) Then
            fExecutedPrice = fStop
            Return True
        End If

    End Function

    ''' <summary>
    ''' A stop-limit becomes a limit order once the stop is hit. If the open is already past the
    ''' stop, the limit is tested against the real open. If the stop is hit only during the bar, the
    ''' stop price stands in for the open. Example: buy stop 10, limit 10.5, open 9.5, high 10.2
    ''' gives a limit check with open 10, which fills at 10.
    ''' </summary>
    Private Function CheckStopLimitOrder(ByVal bBuy As Boolean, ByVal fStop As Single, ByVal fLimit As Single, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByRef fExecutedPrice As Single) As Boolean

        If (fOpen = 0 Or fLow = 0 Or fHigh = 0) Then Exit Function

        If (bBuy = True And fOpen >= fStop) Or (bBuy = False And fOpen <= fStop) Then

            'check limit order
            Return CheckLimitOrder(bBuy, fLimit, fOpen, fHigh, fLow, fExecutedPrice)

        End If

        If (bBuy = True And fHigh >= fStop) Or (bBuy = False And fLow <= fStop) Then

            Return CheckLimitOrder(bBuy, fLimit, fStop, fHigh, fLow, fExecutedPrice)

        End If

    End Function

    ''' <summary>
    ''' Returns the first order whose entry record equals nEntryRec, or Nothing when the array is
    ''' Nothing or no order matches.
    ''' </summary>
    Private Function FindOrder(ByVal aoOrders() As COrderStrategy, ByVal nEntryRec As Integer) As COrderStrategy

        Dim oOrder As COrderStrategy

        If aoOrders Is Nothing Then Return Nothing

        For Each oOrder In aoOrders

            If oOrder.nEntryRec = nEntryRec Then
                Return oOrder
            End If

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Brings the stored tables up to the newest layout this code knows. Each block compares,
    ''' ignoring case, against the version the previous block may have just written, so the steps
    ''' cascade. For example, a stored "2004 R2" runs the 2005 R1, 2005 PR4C, 2006 PR2C and 2007
    ''' PR3I conversions in that order. The ini is saved after every step, so a run stopped partway
    ''' resumes at the next pending step. A version matching none of the names runs no conversion.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection, ByVal sResultsPath As String)

        Dim sVersion As String

        modSDK.UpdateVersion(oIni)

        sVersion = oIni.LoadData("General", "StrategyVersion", "")

        If String.Compare(sVersion, "2004 R1", True) = 0 Then
            ConvertFrom2004R1to2004R2(oConn)
            sVersion = "2004 R2"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2004 R2", True) = 0 Then
            ConvertFrom2004R2to2005R1(oConn, sResultsPath)
            sVersion = "2005 R1"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 R1", True) = 0 Then
            ConvertFrom2004R2to2005PR4C(oConn)
            sVersion = "2005 PR4C"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 PR4C", True) = 0 Then
            ConvertFrom2005PR4cTo2006PR2C(oConn)
            sVersion = "2006 PR2C"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2006 PR2C", True) = 0 Then
            ConvertFrom2006PR2Cto2007PR3I(oConn)
            sVersion = "2007 PR3I"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

    End Sub

    Private Sub ConvertFrom2004R1to2004R2(ByVal oConn As CADOConnection)

        Dim sStopTableName As String

        sStopTableName = msUniqueID & "_Stops"

        ' Returns early when the column already exists, so running this step again does not fail
        ' on a duplicate column.
        If oConn.FieldExists(sStopTableName, "ClosePrices") Then
            Log("ConvertFrom2004R1to2004R2: field ClosePrices already exists in " & sStopTableName)
            Exit Sub
        End If

        oConn.ExecuteNonQuery("ALTER TABLE [" & sStopTableName & "] ADD [ClosePrices] BIT")

    End Sub

    Private Sub ConvertFrom2004R2to2005R1(ByVal oConn As CADOConnection, ByVal sResultsPath As String)

        Dim sSQL As String

        ' Shifts every existing entry parameter index up by two to free indices 0 and 1 for the
        ' two TimeBoundary rows inserted next. Running this step twice would shift the indices
        ' again.
        sSQL = "UPDATE [" & msUniqueID & "_EntryParameters] SET Parameter = Parameter + 2"
        oConn.ExecuteNonQuery(sSQL)

        ' Both TimeBoundary parameters are added non-optimized, with a range of 0 to 90 in steps
        ' of 10 and a default of 0.
        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES " & _
            "('" & modDBUtils.SQLFixup("TimeBoundary") & "', " & _
            0 & ", " & _
            "'" & modDBUtils.SQLFixup("Minutes After Open") & "', " & _
            False & ", " & _
            modDBUtils.NumericToUS(0) & ", " & _
            modDBUtils.NumericToUS(90) & ", " & _
            modDBUtils.NumericToUS(10) & ", " & _
            modDBUtils.NumericToUS(0) & ")"
        oConn.ExecuteNonQuery(sSQL)

        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES " & _
            "('" & modDBUtils.SQLFixup("TimeBoundary") & "', " & _
            1 & ", " & _
            "'" & modDBUtils.SQLFixup("Minutes Before Close") & "', " & _
            False & ", " & _
            modDBUtils.NumericToUS(0) & ", " & _
            modDBUtils.NumericToUS(90) & ", " & _
            modDBUtils.NumericToUS(10) & ", " & _
            modDBUtils.NumericToUS(0) & ")"
        oConn.ExecuteNonQuery(sSQL)

    End Sub

    Private Sub ConvertFrom2004R2to2005PR4C(ByVal oConn As CADOConnection)
        ' Renames the Inactivity stop's "Time Limit" parameter to "ATR Periods". Rows already
        ' renamed no longer match, so repeating the update changes nothing.
        Dim sSQL = "UPDATE [" & msUniqueID & "_Parameters] SET [ParameterName] = 'ATR Periods' Where [Stop] = 'Inactivity' And [ParameterName] = 'Time Limit'"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Adds Cushion and ATR Periods parameters to several stops. The Darvas Box Classic and
    ''' Relative Minimum stops are changed only if they already have rows. The Eights, Moving
    ''' Average Crossover and Two Moving Average stops are passed to AddCushion and AddATR without
    ''' that check. Those helpers still skip a stop that already has a row at the target index or
    ''' with the target name.
    ''' </summary>
    Private Sub ConvertFrom2005PR4cTo2006PR2C(ByVal oConn As CADOConnection)

        Dim sSQL As String
        Dim sOrdersTable As String
        Dim oDr As DataTable

        sOrdersTable = modDBUtils.SafeTableName(msUniqueID & "_Parameters")
        sSQL = "SELECT * FROM [" & sOrdersTable & "] WHERE Stop='Darvas Box Classic Stop'"
        oDr = oConn.GetDataTable(sSQL, sOrdersTable)
        If oDr.Rows.Count > 0 Then
            AddCushion(oConn, sOrdersTable, "Darvas Box Classic Stop", 0, 3)
            AddATR(oConn, sOrdersTable, "Darvas Box Classic Stop", 1)
        End If

        sSQL = "SELECT * FROM [" & sOrdersTable & "] WHERE Stop='Relative Minimum Stop'"
        oDr = oConn.GetDataTable(sSQL, sOrdersTable)
        If oDr.Rows.Count > 0 Then
            AddCushion(oConn, sOrdersTable, "Relative Minimum Stop", 1, 2)
            AddATR(oConn, sOrdersTable, "Relative Minimum Stop", 2)
        End If

        AddCushion(oConn, sOrdersTable, "Eights Stop", 3, 1)

        AddCushion(oConn, sOrdersTable, "Moving Average Crossover Stop", 2, 3)
        AddATR(oConn, sOrdersTable, "Moving Average Crossover Stop", 3)

        AddCushion(oConn, sOrdersTable, "Two Moving Average Stop", 3, 3)
        AddATR(oConn, sOrdersTable, "Two Moving Average Stop", 4)

    End Sub

    ''' <summary>
    ''' Inserts an optimized Cushion parameter at index nIndex, ranging from 0 to nMaxValue in steps
    ''' of 0.5 with default 0. With nMaxValue = 3 that is seven values, 0 to 3. Nothing is inserted
    ''' when the stop already has any row at that index or any row named Cushion.
    ''' </summary>
    Private Sub AddCushion(ByVal oConn As CADOConnection, ByVal sOrdersTable As String, _
        ByVal sStopName As String, ByVal nIndex As Integer, ByVal nMaxValue As Integer)

        Dim sSQL As String
        Dim oDr As DataTable

        sSQL = "SELECT * FROM [" & sOrdersTable & "] WHERE [Stop]= '" & modDBUtils.SQLFixup(sStopName) & "' AND ([Parameter] = " & nIndex & " Or [ParameterName] = 'Cushion')"
        oDr = oConn.GetDataTable(sSQL, sOrdersTable)
        If oDr.Rows.Count = 0 Then
            sSQL = "INSERT INTO [" & sOrdersTable & "] ([Stop], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES " & _
                "('" & modDBUtils.SQLFixup(sStopName) & "', " & _
                nIndex & ", " & _
                "'Cushion', " & _
                True & ", " & _
                modDBUtils.NumericToUS(0) & ", " & _
                modDBUtils.NumericToUS(nMaxValue) & ", " & _
                modDBUtils.NumericToUS(0.5) & ", " & _
                modDBUtils.NumericToUS(0) & ")"
            oConn.ExecuteNonQuery(sSQL)
        End If

    End Sub

    ''' <summary>
    ''' Inserts an optimized ATR Periods parameter at index nIndex, ranging from 6 to 22 in steps of
    ''' 4 (6, 10, 14, 18, 22) with default 14. Nothing is inserted when the stop already has a row
    ''' at that index or a row with that name.
    ''' </summary>
    Private Sub AddATR(ByVal oConn As CADOConnection, ByVal sOrdersTable As String, _
        ByVal sStopName As String, ByVal nIndex As Integer)

        Dim sSQL As String
        Dim oDr As DataTable

        sSQL = "SELECT * FROM [" & sOrdersTable & "] WHERE [Stop]= '" & modDBUtils.SQLFixup(sStopName) & "' AND ([Parameter] = " & nIndex & " Or [ParameterName] = 'ATR Periods')"
        oDr = oConn.GetDataTable(sSQL, sOrdersTable)
        If oDr.Rows.Count = 0 Then
            sSQL = "INSERT INTO [" & sOrdersTable & "] ([Stop], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES " & _
                "('" & modDBUtils.SQLFixup(sStopName) & "', " & _
                nIndex & ", " & _
                "'ATR Periods', " & _
                True & ", " & _
                modDBUtils.NumericToUS(6) & ", " & _
                modDBUtils.NumericToUS(22) & ", " & _
                modDBUtils.NumericToUS(4) & ", " & _
                modDBUtils.NumericToUS(14) & ")"
            oConn.ExecuteNonQuery(sSQL)
        End If

    End Sub

    ''' <summary>
    ''' Adds EntryCalcOption to the stops table and sets it to 2 on every existing row. It is
    ''' skipped when the column already exists.
    ''' </summary>
    Private Sub ConvertFrom2006PR2Cto2007PR3I(ByVal oConn As CADOConnection)

        Dim sStopTableName As String

        sStopTableName = msUniqueID & "_Stops"

        If oConn.FieldExists(sStopTableName, "EntryCalcOption") Then
            Log("ConvertFrom2004R1to2004R2: field EntryCalcOption already exists in " & sStopTableName)
            Exit Sub
        End If

        oConn.ExecuteNonQuery("ALTER TABLE [" & sStopTableName & "] ADD [EntryCalcOption] INT NOT NULL")
        oConn.ExecuteNonQuery("Update [" & sStopTableName & "] Set [EntryCalcOption] = " & 2)

    End Sub

    '------------------------------------
    ' Name: Dispose
    ' Inputs: none
    ' Returns: none
    ' Description: Implementation of IDisposable
    '------------------------------------
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Releases only the stop objects held in mcolStops; the exit cache arrays are not cleared
        ' here.
        CleanVBAObjs()
    End Sub

    Private Sub CleanVBAObjs()

        Dim tInfo As TypeStopInfo

        ' With mcolStops unset there is nothing to dispose, so the loop is skipped.
        If mcolStops Is Nothing = False Then
            For Each tInfo In mcolStops.Values
                tInfo.oStop.Dispose()
            Next
        End If

    End Sub

End Class
