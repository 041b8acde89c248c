Imports CallaRo

''' <summary>
''' Shared helpers for deciding on re-optimization, mapping record ranges between data providers of
''' different periods, and storing optimization results. The private constructor prevents instances.
''' </summary>
Public Class CStrategyBlockUtils
    Private Sub New()
    End Sub

    ''' <summary>
    ''' One second as a fraction of a day (1/86400, about 0.0000116). DATE_EPSILON is a tenth of
    ''' that.
    ''' </summary>
    Private Const DATE_SECOND As Double = 1 / (24 * 60 * 60)
    Private Const DATE_EPSILON As Double = DATE_SECOND / 10
    Private Const DATE_EARLIEST As Date = #1/1/1970#

    ''' <summary>
    ''' Returns True when optimization should run. bForceAllOptimize stays True only when full
    ''' optimization is forced or dSettingsDate is newer than dLastOptimized; every later path
    ''' clears it. Otherwise it runs when bOptimized is set, or when dLastOptimized is before the
    ''' symbol backtest end (optimize as needed) or before the general backtest end.
    ''' </summary>
    Public Shared Function NeedToOptimize(ByVal tSettings As CallaRo.TypeAnalyzeSettings, ByVal dSettingsDate As System.DateTime, ByRef bForceAllOptimize As Boolean) As Boolean
        ' Default: continue optimize
        bForceAllOptimize = True

        ' Full optimize
        If tSettings.bForceFullOptimization Then
            Return True
        End If

        ' Never optimized
        If dSettingsDate > tSettings.dLastOptimized Then
            Return True
        End If

        ' No full optimize
        bForceAllOptimize = False

        ' Continue if next strategy and all others was not optimized
        If tSettings.bOptimized Then
            Return True
        End If

        ' Optimize as needed
        If tSettings.bOptimizeAsNeeded Then
            ' Not optimized after symbol backtest end date
            Return tSettings.dLastOptimized < tSettings.dSymBTEndDate

        Else
            ' Not optimized after backtest end date - check needed
            Return tSettings.dLastOptimized < tSettings.dBTEndDate
        End If
    End Function

    ''' <summary>
    ''' Works out backtest and forward-test record ranges on oDP. All outputs start at 0. False is
    ''' returned only when oDP has no records; every other path returns True, even when a length
    ''' comes out as 0.
    ''' </summary>
    Public Shared Function GetOptimizationIntervals(ByVal oDP As CNSDPBase, _
                                               ByVal tSettings As CallaRo.TypeAnalyzeSettings, _
                                               ByRef nBegBT As Integer, ByRef nLenBT As Integer, _
                                               Optional ByRef nBegFT As Integer = 0, Optional ByRef nLenFT As Integer = 0) As Boolean
        Dim nEndBT As Integer
        Dim nEndFT As Integer
        Dim bCalcNeeded As Boolean
        Dim nSymbolDataEndRec As Integer

        nBegBT = 0
        nLenBT = 0
        nBegFT = 0
        nLenFT = 0

        ' Cannot optimize if no data
        If oDP.NumRec = 0 Then Return False

        ' Last record - default for forward test range
        nSymbolDataEndRec = oDP.NumRec - 1

        ' Check if symbol optimizes as needed
        If tSettings.bOptimizeAsNeeded Then
            ' When these resolve they are kept as found, so in floating mode the symbol range is
            ' not cut to nLenBT.
            nEndBT = oDP.FindRecordByDate(tSettings.dSymBTEndDate)
            nBegBT = oDP.FindRecordByDate(tSettings.dSymBTStartDate)
            ' Symbol dates are used only when both resolve and start is strictly before end. A
            ' missing date, or an empty or reversed range, falls back to the settings below.
            bCalcNeeded = (nEndBT < 0) Or (nBegBT < 0) Or (nBegBT >= nEndBT)
        Else
            bCalcNeeded = True
        End If

        If tSettings.bFloatingBacktest Then
            ' Calculate BT range if needed
            If bCalcNeeded Then
                ' * Assume that symbol is traded until BT end date or last available,
                '   so don't care of bBTFloatingBegin
                ' * Backtest range keeps fixed number of days
                nEndBT = oDP.FindRecordByDate(tSettings.dBTEndDate)
                ' The backtest ends at dBTEndDate and reaches back nLenBT records inclusive, e.g.
                ' nEndBT 499 with nLenBT 250 gives nBegBT 250, records 250 to 499.
                nBegBT = nEndBT - (tSettings.nLenBT - 1)
            End If

            ' Floating range - from the next after BT to the end of symbol data 
            nBegFT = nEndBT + 1
            nEndFT = nSymbolDataEndRec
        Else
            ' Fixed backtest range
            If bCalcNeeded Then
                nEndBT = oDP.FindRecordByDate(tSettings.dBTFixedEndDate)
                nBegBT = oDP.FindRecordByDate(tSettings.dBTFixedStartDate)
            End If

            ' Default for forward test range
            nBegFT = nEndBT + 1
            nEndFT = nSymbolDataEndRec

            ' Fixed Step Forward test range
            If Not tSettings.bFloatingForwadTest Then
                ' Fixed forward-test dates replace the default range, which starts right after the
                ' backtest and runs to the last record.
                nBegFT = oDP.FindRecordByDate(tSettings.dFTFixedStartDate)
                nEndFT = oDP.FindRecordByDate(tSettings.dFTFixedEndDate)
            End If
        End If

        ' Check data boundary
        IntRangeCheck(nEndFT, -1, nSymbolDataEndRec)

        ' Check backtest boundary
        IntRangeCheck(nBegFT, 0, nEndFT + 1)
        ' These bounds come from nBegFT, which is itself bounded by nEndFT just above, so the
        ' checks must stay in this order.
        IntRangeCheck(nEndBT, -1, nBegFT)

        ' Check backtest boundary
        IntRangeCheck(nBegBT, 0, nBegFT)

        ' Backtest final range
        nLenBT = nEndBT - nBegBT + 1

        ' Forward test final range
        nLenFT = nEndFT - nBegFT + 1
        Return True
    End Function

    ''' <summary>
    ''' Switches the run DP to sSymbol, or to oPeriod on the main symbol when no other symbol is
    ''' given, then maps nStartRec and nNumRec from oDPMain into oDPRun. With the same symbol (or an
    ''' empty sSymbol) and the same period nothing changes, oDPRun included, and True is returned.
    ''' </summary>
    Public Shared Function AdjustSymbol(ByVal sUniqueId As String, _
                                         ByVal oDPMain As CNSDPBase, _
                                         ByVal sSymbol As String, _
                                         ByVal oPeriod As CPeriod, _
                                         ByRef oDPRun As CallaRo.CNSDPBase, _
                                         ByRef bDPChanged As Boolean, _
                                         ByRef oSymbol As CallaRo.LandeBex, _
                                         ByRef bSymbolChanged As Boolean, _
                                         ByRef oSignals As CallaRo.CVotingSignalsBase, _
                                         ByRef oResult As CallaRo.CVotingResultBase, _
                                         ByRef nStartRec As Integer, ByRef nNumRec As Integer) As Boolean
        Dim tFindSymbol As CallaRo.tSymbol
        Dim oDPTmp As CNSDPBase

        ' Set to default values
        bSymbolChanged = False
        bDPChanged = False

        ' sSymbol must not be Nothing, since its Length is read first.
        If sSymbol.Length > 0 And (oDPMain.Symbol <> sSymbol) Then
            ' Try to swap to symbol DP
            oDPRun = oDPMain.GetDPExEx(sSymbol, "", "", -1, oPeriod.Periodicity, oPeriod.Compression, True)
            If Not oDPRun Is Nothing Then
                bDPChanged = True

                oDPTmp = oDPRun
                ' Tie new DP, symbol and result
                oSignals.SetSymbol(oDPTmp.Symbol)
                oSignals.SetCountry(oDPTmp.Country)
                oSignals.SetExchange(oDPTmp.Exchange)
                oSignals.SetSymbolType(oDPTmp.SymbolType)

                oResult = oResult.GetResult(sUniqueId, oDPTmp.Symbol, oDPTmp.Country, oDPTmp.Exchange, oDPTmp.SymbolType)
                If oResult Is Nothing Then Return False

                tFindSymbol.sSymbol = oDPMain.Symbol
                tFindSymbol.sCountry = oDPMain.Country
                tFindSymbol.sExchange = oDPMain.Exchange
                tFindSymbol.nSymbolType = oDPMain.SymbolType
                oSymbol = oSymbol.GetConfirmSymbol(oDPTmp.Symbol, oDPTmp.Country, oDPTmp.Exchange, oDPTmp.SymbolType, tFindSymbol, True, "AdjustSymbol")
                If oSymbol Is Nothing Then Return False
                bSymbolChanged = True

                oDPTmp = Nothing
            End If

        ElseIf (oDPMain.Periodicity <> oPeriod.Periodicity) Or (oDPMain.Compression <> oPeriod.Compression) Then
            oDPRun = oDPMain.GetDP(CallaRo.enuDPConfirmation.DP_CONFIRM_DEFAULT, oPeriod.Periodicity, oPeriod.Compression)
            ' bDPChanged is set even when GetDP returns Nothing; the check below then returns
            ' False.
            bDPChanged = True
        Else
            Return True
        End If

        If oDPRun Is Nothing Then Return False

        ' An empty run DP is accepted without remapping, leaving nStartRec and nNumRec as they
        ' were.
        If oDPRun.NumRec = 0 Then Return True

        ' Swap from Main->Run
        Return AdjustInterval(oDPMain, oDPRun, nStartRec, nNumRec)

    End Function

    ''' <summary>
    ''' Steps nTimeframe places through the sorted time frames from oPeriod and replaces oPeriod and
    ''' oDPRun, e.g. oPeriod at index 2 with nTimeframe -1 picks index 1. A step of 0 keeps oPeriod
    ''' and allows a Nothing collection. True means oDPRun is usable, not that the frame changed.
    ''' </summary>
    Public Shared Function AdjustTimeFrame(ByVal oDP As CallaRo.CNSDPBase, _
                                            ByVal oColTimeFrames As System.Collections.SortedList, _
                                            ByVal nTimeframe As Integer, _
                                            ByRef oPeriod As CPeriod, _
                                            ByRef oDPRun As CallaRo.CNSDPBase) As Boolean
        Dim nIndex As Integer

        If nTimeframe <> 0 Then
            If oColTimeFrames Is Nothing Then Return False

            ' IndexOfKey gives -1 when oPeriod is not a key, so a step of +1 then picks the first
            ' entry instead of failing.
            nIndex = oColTimeFrames.IndexOfKey(oPeriod) + nTimeframe
            If (nIndex < 0) Or (nIndex >= oColTimeFrames.Count) Then Return False

            oPeriod = oColTimeFrames.GetByIndex(nIndex)
        End If

        ' Run on given time frame
        If (oDP.Periodicity = oPeriod.Periodicity) And (oDP.Compression = oPeriod.Compression) Then
            ' Already on given dp
            oDPRun = oDP
        Else
            ' Run on another time frame - get time frame dp
            oDPRun = oDP.GetDP(CallaRo.enuDPConfirmation.DP_CONFIRM_DEFAULT, oPeriod.Periodicity, oPeriod.Compression)
            If oDPRun Is Nothing Then Return False
        End If

        ' Time frame is changed
        Return True

    End Function

    ''' <summary>
    ''' Maps an inclusive record range from oDPFrom onto oDPTo. It returns False without touching
    ''' the ByRef values when either DP is empty or the end record has no counterpart. Example:
    ''' start 100 with 50 records ends at 149, and if these map to 20 and 29 the result is start 20,
    ''' count 10.
    ''' </summary>
    Public Shared Function AdjustInterval(ByVal oDPFrom As CNSDPBase, _
                                           ByVal oDPTo As CNSDPBase, _
                                           ByRef nStartRec As Integer, ByRef nNumRec As Integer) As Boolean
        ' Give use opportunity retrieve one more record before
        Dim nStartRecTo As Integer
        Dim nEndRec As Integer
        Dim nEndRecTo As Integer

        If (oDPFrom.NumRec = 0) OrElse (oDPTo.NumRec = 0) Then Return False

        ' Swap from Main->Run
        nStartRecTo = ConvertRecord(DirectCast(oDPFrom, COTDPBase), DirectCast(oDPTo, COTDPBase), nStartRec, False, False)
        ' A start with no counterpart is pulled to the first record rather than failing.
        If nStartRecTo < 0 Then nStartRecTo = 0

        If nNumRec = 0 Then
            nStartRec = nStartRecTo
            Return True
        End If

        nEndRec = nStartRec + nNumRec - 1

        ' Swap from Main->Run
        nEndRecTo = ConvertRecord(DirectCast(oDPFrom, COTDPBase), DirectCast(oDPTo, COTDPBase), nEndRec, False, False)
        If nEndRecTo < 0 Then Return False

        nStartRec = nStartRecTo
        nNumRec = nEndRecTo - nStartRecTo + 1

        Return True
    End Function

    ''' <summary>
    ''' Finds the oDPTo record for oDPFrom record nRecFrom, or -1. A larger Periodicity value, or
    ''' the same periodicity with a larger Compression, counts as the longer bar. bUpperInterval
    ''' selects the last To bar inside a longer From bar. bExactMatch turns a non-aligned fallback
    ''' into -1.
    ''' </summary>
    Public Shared Function ConvertRecord(ByVal oDPFrom As CNSDPBase, _
                                      ByVal oDPTo As CNSDPBase, _
                                      ByVal nRecFrom As Integer, _
                                      ByVal bExactMatch As Boolean, _
                                      ByVal bUpperInterval As Boolean) As Integer
        Dim dDateFrom As System.DateTime
        Dim nRecTo As Integer
        Dim dDateEndTo As System.DateTime

        ' Check boundary
        If (nRecFrom < 0) Or (nRecFrom >= oDPFrom.NumRec) Then
            Return -1
        End If

        dDateFrom = oDPFrom.Date(nRecFrom)

        ' Daily - adjust to date only
        If (dDateFrom.TimeOfDay.Ticks = 0) AndAlso (Not CPeriod.IsIntradayPeriodicity(oDPFrom.Periodicity)) Then
            ' Only daily-type dates at midnight go through AdjustDailyDate, so they compare with
            ' To dates in the same form. A failure gives -1.
            If Not oDPFrom.TradePeriodPC.AdjustDailyDate(dDateFrom, True, dDateFrom) Then
                Return -1
            End If
        End If

        ' Fast conversion - same period
        If (oDPFrom.Periodicity = oDPTo.Periodicity) AndAlso (oDPFrom.Compression = oDPTo.Compression) Then
            ' The index shortcut needs equal periodicity and compression and matching dates, since
            ' equal periods need not start at the same record.
            If nRecFrom < oDPTo.NumRec Then
                If oDPTo.Date(nRecFrom) = dDateFrom Then
                    Return nRecFrom
                End If
            End If
        End If

        ' Find record by date
        nRecTo = oDPTo.FindRecordByDate(dDateFrom)
        If nRecTo < 0 Then
            ' No exact record
            Return -1
        End If

        ' Has exact record
        dDateEndTo = oDPTo.Date(nRecTo)

        ' Daily - adjust to date only
        If (dDateEndTo.TimeOfDay.Ticks = 0) AndAlso (Not CPeriod.IsIntradayPeriodicity(oDPTo.Periodicity)) Then
            If Not oDPTo.TradePeriodPC.AdjustDailyDate(dDateEndTo, True, dDateEndTo) Then
                Return -1
            End If
        End If

        ' Check if date range is smaller than interval range
        If ((oDPFrom.Periodicity > oDPTo.Periodicity) Or _
             ((oDPFrom.Periodicity = oDPTo.Periodicity) And (oDPFrom.Compression > oDPTo.Compression))) Then
            ' Bigger range
            If bUpperInterval Then
                ' Data interval belongs from Exchange Close of previous trade date to next day, -
                ' mark it as next day
                Dim dDateFromNext As System.DateTime

                ' Get first trade date of next interval
                dDateFromNext = oDPFrom.TradePeriodPC.NextTradeDate(dDateFrom)

                ' Get date of last record of To interval (this interval doesn't include given date)
                dDateEndTo = oDPTo.TradePeriodPC.PrevTradeDate(dDateFromNext)

                ' Return exact From record
                nRecTo = oDPTo.FindRecordByDate(dDateEndTo)
                If nRecTo < 0 Then
                    Return -1
                End If

                ' The End date or next should return next record
                If oDPTo.Date(nRecTo) < dDateEndTo Then
                    ' A record earlier than the target means the lookup stopped before it, so the
                    ' next record is taken. Past the last record the result is -1.
                    If nRecTo + 1 < oDPTo.NumRec Then
                        Return nRecTo + 1
                    End If
                    Return -1
                End If
            Else
                ' Return real record by end date
                dDateFrom = oDPFrom.TradePeriodPC.MakeTradeDate(dDateEndTo)

                ' Is interval larger then
                If dDateFrom = oDPFrom.Date(nRecFrom) Then
                    ' The To record is returned only if mapping its date back to a From bar lands
                    ' on this From record.
                    Return nRecTo
                End If
            End If
        ElseIf ((oDPTo.Periodicity > oDPFrom.Periodicity) Or _
                ((oDPTo.Periodicity = oDPFrom.Periodicity) And _
                 (oDPTo.Compression > oDPFrom.Compression))) Then
            ' Smaller range
            dDateEndTo = oDPTo.TradePeriodPC.MakeTradeDate(dDateFrom)

            ' Is interval smaller then
            If dDateEndTo = oDPTo.Date(nRecTo) Then
                Return nRecTo
            End If
        End If

        ' Check if date ranges are same - return last exact record
        If dDateEndTo = dDateFrom Then Return nRecTo

        If bExactMatch Then
            ' Return no exact record
            Return -1
        End If

        ' Return last exact record
        Return nRecTo
    End Function

    ''' <summary>
    ''' Same mapping as the overload above, but without daily adjustment or upper-interval handling,
    ''' and it also returns nValueRec (-1 unless the shorter-target branch sets it). The last
    ''' argument decides the overload: a Boolean picks the other one, an Integer variable picks this
    ''' one.
    ''' </summary>
    Public Shared Function ConvertRecord(ByVal oDPFrom As COTDPBase, _
                                      ByVal oDPTo As COTDPBase, _
                                      ByVal nRecFrom As Integer, _
                                      ByVal bExactMatch As Boolean, _
                                      ByRef nValueRec As Integer) As Integer
        Dim dDateFrom As System.DateTime
        Dim nToRec As Integer
        Dim dDateEndTo As System.DateTime

        ' No value record by default
        nValueRec = -1

        ' Check boundary
        If (nRecFrom < 0) Or (nRecFrom >= oDPFrom.NumRec) Then
            Return -1
        End If

        dDateFrom = oDPFrom.Date(nRecFrom)

        ' Fast check - same record index has same date
        If nRecFrom < oDPTo.NumRec Then
            ' Unlike the other overload, this index shortcut does not require equal periods;
            ' matching dates at the same index are enough.
            If oDPTo.Date(nRecFrom) = dDateFrom Then
                Return nRecFrom
            End If
        End If

        ' Find record by date
        nToRec = oDPTo.FindRecordByDate(dDateFrom)
        If nToRec < 0 Then
            ' No exact record
            Return -1
        End If

        ' Has exact record
        dDateEndTo = oDPTo.Date(nToRec)

        ' Check if date range is smaller than interval range
        If ((oDPFrom.Periodicity > oDPTo.Periodicity) Or _
             ((oDPFrom.Periodicity = oDPTo.Periodicity) And (oDPFrom.Compression > oDPTo.Compression))) Then
            ' Bigger range
            If dDateEndTo = dDateFrom Then
                ' Date ranges are same - return last exact record
                Return nToRec
            End If

            ' Get last record from same date
            dDateFrom = oDPFrom.TradePeriodPC.MakeTradeDate(dDateEndTo)
            ' Check if date ranges are same - return last exact record
            If dDateFrom = oDPFrom.Date(nRecFrom) Then
                ' Return last record on or before EndDate
                Return nToRec
            End If

        ElseIf ((oDPTo.Periodicity > oDPFrom.Periodicity) Or _
            ((oDPTo.Periodicity = oDPFrom.Periodicity) And _
             (oDPTo.Compression > oDPFrom.Compression))) Then
            ' Smaller range
            Dim dTempDate As System.DateTime = oDPTo.TradePeriodPC.NextTradeDate(dDateFrom)
            ' Going one second back from the start of the next To bar, then mapping to a From bar,
            ' gives the From bar that holds the end of this To bar. nValueRec is that From record.
            dDateEndTo = oDPFrom.TradePeriodPC.MakeTradeDate(dTempDate.AddSeconds(-1))

            If dDateEndTo = oDPTo.Date(nToRec) Then
                ' Date ranges are same - return last exact record
                Return nToRec
            End If
            ' This record will match unchecked record in oDPFrom and produce the same trade date
            nValueRec = oDPFrom.FindRecordByDate(dDateEndTo)
            ' Since this record date earlier do not want to find an exact match for it so set
            ' ExactMatch to False
            bExactMatch = False
        End If

        If dDateEndTo = dDateFrom Then Return nToRec

        If bExactMatch Then
            ' Return no exact record
            nToRec = -1
            ' On an exact-match failure both results are -1.
            nValueRec = -1
        Else
            ' Return last exact record
            nToRec = oDPTo.FindRecordByDate(dDateFrom)
        End If

        Return nToRec
    End Function

    ''' <summary>
    ''' Moves forward from nRec across records whose timestamps match it to the second, ignoring
    ''' milliseconds, and returns the last of them. Records must be in ascending date order, because
    ''' the scan stops at the first differing timestamp. An out-of-range nRec is returned unchanged.
    ''' Example: records 10, 11 and 12 in the same second at 0, 250 and 500 ms give 12 for nRec 10.
    ''' </summary>
    Public Shared Function MoveRecordToLastOfSameDate(ByVal oDP As COTDPBase, ByVal nRec As Integer) As Integer
        Dim dTempDate As DateTime
        Dim nTempRec As Integer

        If (nRec < 0) OrElse (nRec >= oDP.NumRec) Then
            Return nRec
        End If

        dTempDate = oDP.Date(nRec)
        dTempDate = dTempDate.AddMilliseconds(-oDP.Date(nRec).Millisecond)

        nTempRec = nRec + 1
        Do While (nTempRec < oDP.NumRec) _
            AndAlso (oDP.Date(nTempRec).AddMilliseconds(-oDP.Date(nTempRec).Millisecond) = dTempDate)
            nTempRec += 1
        Loop
        ' The loop exits one record past the run, so this steps back. With no match it returns
        ' nRec itself.
        nTempRec -= 1

        Return nTempRec
    End Function

    ''' <summary>
    ''' Saves oListItems under a name shared with LoadResults, LoadPrevBTResults, LoadResult and
    ''' SaveResult. The name is sItem, then "_" and nDynamicConfirmId when it is non-zero, then "_"
    ''' and nLenBT, e.g. "X_3_250" or "X_250". Changing the pattern in one place stops the others
    ''' from finding saved results. An empty list saves and logs nothing.
    ''' </summary>
    Public Shared Sub SaveResults(ByVal oResult As CVotingResultBase, _
                                  ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                  ByVal nCompression As Short, _
                                  ByVal dDate As System.DateTime, _
                                  ByVal sItem As String, _
                                  ByVal tSettings As CallaRo.TypeAnalyzeSettings, _
                                  ByVal oListItems As System.Collections.SortedList, _
                                  ByVal oSignals As CVotingSignalsBase, _
                                  ByVal sStrategy As String, _
                                  ByVal bLog As Boolean)
        Dim tResults() As CallaRo.TypeResult
        Dim nItem As Integer
        Dim sResultsName As String
        Dim sLogPath As String
        Dim sLine As String
        Dim nOffset As Integer
        Dim bNewFile As Boolean
        Dim oWriter As System.IO.StreamWriter
        Dim nValue As Integer
        Dim tSysStats As CallaRo.TypeSysStats

        If oListItems.Count = 0 Then Return

        ' Copy items to array of structures
        sResultsName = sItem & TIIf(tSettings.nDynamicConfirmId <> 0, "_" & tSettings.nDynamicConfirmId.ToString, "") & _
                        "_" & tSettings.nLenBT
        ReDim tResults(oListItems.Count - 1)
        For nItem = 0 To oListItems.Count - 1
            tResults(nItem).sItem = CStr(oListItems.GetKey(nItem))
            ' Every value in oListItems must be a Single array, otherwise CType throws.
            tResults(nItem).afValues = CType(oListItems.GetByIndex(nItem), Single())
            tResults(nItem).nNumValues = tResults(nItem).afValues.Length
        Next
        ' Results are stored before any logging, so bLog and oSignals only control the text log.
        oResult.SaveResults(nPeriodicity, nCompression, dDate, sResultsName, oListItems.Count, tResults)

        ' We must save result file and exit for experts
        If Not bLog Then Return

        ' Check if log needed
        If oSignals Is Nothing Then Return

        ' Log results
        sLogPath = modAppUtils.UserAppPath & "\OptimizationLogs\"
        If Not System.IO.Directory.Exists(sLogPath) Then
            System.IO.Directory.CreateDirectory(sLogPath)
        End If
        sLogPath = sLogPath & sStrategy & "\"
        If Not System.IO.Directory.Exists(sLogPath) Then
            System.IO.Directory.CreateDirectory(sLogPath)
        End If

        sLogPath = sLogPath & sItem & ".txt"
        ' Checked before the stream opens, because FileMode.Append creates the file.
        bNewFile = modAppUtils.FileExists(sLogPath) = False

        ' FileShare.ReadWrite lets other readers and writers open the log while this writer holds
        ' it.
        oWriter = New System.IO.StreamWriter(New System.IO.FileStream(sLogPath, System.IO.FileMode.Append, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite))
        oWriter.AutoFlush = True

        ' The header is written only when the file is created. Later calls with other items or
        ' value counts append rows that no longer line up with it.
        If bNewFile Then
            sLine = "Symbol, Periodicity, Compression, NumTrades, NumLongs, NumShorts, ProfitableLongs, ProfitableShorts, AvgNetProfit, APR, HitRate"
            For nItem = 0 To oListItems.Count - 1
                ' One header column per value, named sItem.subItem.index, in sorted key order.
                For nValue = 0 To tResults(nItem).nNumValues - 1
                    sLine = sLine & ", " & sItem & "." & tResults(nItem).sItem & "." & nValue
                Next
            Next
            oWriter.WriteLine(sLine)
        End If

        For nItem = 0 To oListItems.Count - 1
            ' Statistics are fetched by the item's index in the sorted list.
            oSignals.TrackStatistics(nPeriodicity, nCompression, nItem, dDate, tSysStats)

            sLine = oResult.Symbol & ", " & _
                        nPeriodicity & ", " & _
                        nCompression & ", " & _
                        (tSysStats.nl + tSysStats.ns) & ", " & _
                        tSysStats.nl & ", " & _
                        tSysStats.ns & ", " & _
                        tSysStats.pl & ", " & _
                        tSysStats.ps & ", " & _
                        tSysStats.fAvgPerTrade & ", " & _
                        tSysStats.fAPR & ", " & _
                        tSysStats.nHitRate

            ' Adjust indents to item number
            For nValue = 0 To nOffset - 1
                ' Each row is padded with one empty field for every value of the earlier items, so
                ' its values sit under their own header columns. For example, when item 0 has 2
                ' values, item 1's row gets 2 empty fields before its first value.
                sLine = sLine & ", "
            Next
            ' Write results
            For nValue = 0 To tResults(nItem).nNumValues - 1
                sLine = sLine & ", " & tResults(nItem).afValues(nValue)
                ' nOffset keeps growing across rows and is not reset within this call.
                nOffset += 1
            Next

            oWriter.WriteLine(sLine)
        Next
        oWriter.Close()

    End Sub

    Public Shared Function LoadResults(ByVal oResult As CVotingResultBase, _
                                      ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                      ByVal nCompression As Short, _
                                      ByVal dDate As System.DateTime, _
                                      ByVal sItem As String, _
                                      ByVal tSettings As CallaRo.TypeAnalyzeSettings, _
                                      ByRef oListItems As System.Collections.SortedList) As Integer

        Dim nCount As Integer
        Dim nItem As Integer
        Dim tResults() As CallaRo.TypeResult = Nothing
        Dim tResult As CallaRo.TypeResult
        Dim sResultsName As String

        sResultsName = sItem & TIIf(tSettings.nDynamicConfirmId <> 0, "_" & tSettings.nDynamicConfirmId.ToString, "") & _
                        "_" & tSettings.nLenBT
        nCount = oResult.LoadResults(nPeriodicity, nCompression, dDate, sResultsName, tResults)
        ' oListItems is always replaced, so an empty list comes back with a count of 0.
        ' SortedList.Add throws on a repeated sub-item name.
        oListItems = New System.Collections.SortedList(nCount)
        For nItem = 0 To nCount - 1
            tResult = CType(tResults.GetValue(nItem), TypeResult)
            oListItems.Add(tResult.sItem, tResult.afValues)
        Next

        Return nCount
    End Function

    ''' <summary>
    ''' Like LoadResults, but when nothing is saved at dDate it walks back one update-period step at
    ''' a time and loads the first earlier save found. The trade periods used come from oResult's
    ''' country and exchange.
    ''' </summary>
    Public Shared Function LoadPrevBTResults(ByVal oResult As CVotingResultBase, _
                                      ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                      ByVal nCompression As Short, _
                                      ByVal dDate As System.DateTime, _
                                      ByVal sItem As String, _
                                      ByVal tSettings As CallaRo.TypeAnalyzeSettings, _
                                      ByRef oListItems As System.Collections.SortedList) As Integer
        Dim nCount As Integer
        Dim nItem As Integer
        Dim tResults() As CallaRo.TypeResult = Nothing
        Dim tResult As CallaRo.TypeResult
        Dim sResultsName As String
        Dim oTradePeriod As CallaRo.INSTradePeriodPC
        Dim oTradePeriodMain As CallaRo.INSTradePeriodPC
        Dim dPrevDate As DateTime
        Dim dDateTemp As DateTime

        sResultsName = sItem & TIIf(tSettings.nDynamicConfirmId <> 0, "_" & tSettings.nDynamicConfirmId.ToString, "") & _
                        "_" & tSettings.nLenBT
        nCount = oResult.LoadResults(nPeriodicity, nCompression, dDate, sResultsName, tResults)
        If nCount = 0 Then
            ' Loop to get previous result from current result
            oTradePeriod = modUtilityMain.goTradePeriodMgr.GetReference("", oResult.Country, oResult.Exchange, tSettings.nUpdatePeriodicity, tSettings.nUpdateCompression, Nothing, Nothing)

            ' Get TradePeriod for processed symbol 
            oTradePeriodMain = modUtilityMain.goTradePeriodMgr.GetReference("", oResult.Country, oResult.Exchange, modUtilityMain.goProfile.MinPeriodicity, modUtilityMain.goProfile.MinCompression, Nothing, Nothing)

            dDateTemp = dDate
            ' The walk stops once the span from the candidate date back to the original dDate,
            ' counted in bars of the profile's minimum period, exceeds nLenBT. If nothing is found
            ' by then, 0 is returned with an empty list.
            While nCount = 0
                ' Get previous optimization date according to UpdatePeriodicity
                dPrevDate = oTradePeriod.PrevTradeDate(dDateTemp)
                ' Loop till number of bars between dPrevDate and dDate exceeds nLenBT
                If oTradePeriodMain.NumTradeBarsBetween(dPrevDate, dDate) > tSettings.nLenBT Then
                    Exit While
                End If
                ' Try to load result with next step
                nCount = oResult.LoadResults(nPeriodicity, nCompression, dPrevDate, sResultsName, tResults)
                dDateTemp = dPrevDate
            End While
        End If

        oListItems = New System.Collections.SortedList(nCount)

        For nItem = 0 To nCount - 1
            tResult = CType(tResults.GetValue(nItem), TypeResult)
            oListItems.Add(tResult.sItem, tResult.afValues)
        Next

        Return nCount
    End Function

    ''' <summary>
    ''' Copies out only the entry whose name equals sSubItem, into a new array. When no entry
    ''' matches, afValues is left untouched and False is returned.
    ''' </summary>
    Public Shared Function LoadResult(ByVal oResult As CVotingResultBase, _
                                      ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                      ByVal nCompression As Short, _
                                      ByVal dDate As System.DateTime, _
                                      ByVal sItem As String, _
                                      ByVal sSubItem As String, _
                                      ByVal tSettings As CallaRo.TypeAnalyzeSettings, _
                                      ByRef afValues() As Single) As Boolean

        Dim nCount As Integer
        Dim nItem As Integer
        Dim tResults() As CallaRo.TypeResult = Nothing
        Dim tResult As CallaRo.TypeResult
        Dim sResultsName As String

        sResultsName = sItem & TIIf(tSettings.nDynamicConfirmId <> 0, "_" & tSettings.nDynamicConfirmId.ToString, "") & _
                        "_" & tSettings.nLenBT
        nCount = oResult.LoadResults(nPeriodicity, nCompression, dDate, sResultsName, tResults)

        For nItem = 0 To nCount - 1
            tResult = CType(tResults.GetValue(nItem), TypeResult)
            If tResult.sItem.CompareTo(sSubItem) = 0 Then
                ReDim afValues(tResult.nNumValues - 1)
                tResult.afValues.CopyTo(afValues, 0)
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Saves afValues as a single-entry set under the shared result name. An empty array saves
    ''' nothing.
    ''' </summary>
    Public Shared Sub SaveResult(ByVal oResult As CVotingResultBase, _
                                 ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                 ByVal nCompression As Short, _
                                 ByVal dDate As System.DateTime, _
                                 ByVal sItem As String, _
                                 ByVal sSubItem As String, _
                                 ByVal tSettings As CallaRo.TypeAnalyzeSettings, _
                                 ByVal afValues() As Single)

        Dim tResults() As CallaRo.TypeResult
        Dim sResultsName As String

        If afValues.Length = 0 Then Return

        sResultsName = sItem & TIIf(tSettings.nDynamicConfirmId <> 0, "_" & tSettings.nDynamicConfirmId.ToString, "") & _
                        "_" & tSettings.nLenBT
        ReDim tResults(0)
        tResults(0).sItem = sSubItem
        tResults(0).afValues = afValues
        tResults(0).nNumValues = afValues.Length

        oResult.SaveResults(nPeriodicity, nCompression, dDate, sResultsName, 1, tResults)
    End Sub

    ''' <summary>
    ''' Returns how far dAlignToDate lies into its oAlignPeriod bar, in oDP base units: the bars
    ''' between the align-bar date and dAlignToDate times nCompression. For example, 3 bars on a
    ''' 5-minute DP give 15. It also sets nKey and sSignalsName to label that position.
    ''' </summary>
    Public Shared Function CalcAlignedDateOffset(ByVal oDP As COTDPBase, _
                                        ByVal dAlignToDate As DateTime, _
                                        ByVal oAlignPeriod As CPeriod, ByVal bUpperIntervalLabel As Boolean, _
                                        ByRef nKey As Integer, ByRef sSignalsName As String) As Integer

        ' Calculate new date
        Dim dCompressDate As DateTime
        Dim oTradePeriodNew As CallaRo.INSTradePeriodPC
        Dim nPriceKey As Integer
        Dim nOffset As Integer
        Dim nCompression As Short
        Dim nPeriodDPRecordOffset As Integer

        ' *** Performance - search trade period for given date - dAlignedStartDate
        If oAlignPeriod.BasePeriodicity = CallaRo.enuPeriodicity.T_UNDEF Then
            ' Use trade period for selected period
            oTradePeriodNew = modUtilityMain.goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, _
                      oDP.Exchange, oAlignPeriod.Periodicity, oAlignPeriod.Compression, enuPeriodicity.T_INTRADAY_MINUTE, 1, CallaRo.enuNSTimeZone.NST_EXCHANGE, _
                      nPriceKey, oDP.Periodicity, True, Nothing)
        Else
            ' Use trade period for comressed period - for Synthetic period - use Base instead of period
            oTradePeriodNew = modUtilityMain.goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, _
                    oDP.Exchange, oAlignPeriod.Periodicity, oAlignPeriod.Compression, oAlignPeriod.BasePeriodicity, oAlignPeriod.BaseCompression, CallaRo.enuNSTimeZone.NST_EXCHANGE, _
                    nPriceKey, oDP.Periodicity, True, Nothing)
        End If
        ' Date of lower interval on control DP
        dCompressDate = oTradePeriodNew.MakeTradeDate(dAlignToDate)

        ' Covert date difference to offset in base dp periodicity
        nPeriodDPRecordOffset = oDP.TradePeriodPC.NumTradeBarsBetween(dCompressDate, dAlignToDate)

        ' Compression of dp in its base units
        nCompression = If(oDP.Period.TimeBased AndAlso oDP.Period.Periodicity <> CallaRo.enuPeriodicity.T_INTRADAY_TICK, _
                                 oDP.Compression, oDP.Period.BaseCompression)

        ' nCompression is the DP's own compression for time-based, non-tick periods and
        ' BaseCompression otherwise, so nOffset is in base units.
        nOffset = nPeriodDPRecordOffset * nCompression

        If (oAlignPeriod.Periodicity = enuPeriodicity.T_WEEKLY) AndAlso (oAlignPeriod.Compression = 1) AndAlso _
            (oDP.Periodicity = enuPeriodicity.T_DAILY) AndAlso (nCompression = 1) Then
            ' Special case - Weekly over Daily - use week days as index in collections
            Dim nComputedKey As DayOfWeek
            ' Key: Monday == 1 ... Friday == 5
            nComputedKey = CType(1 + nOffset, DayOfWeek)
            ' The key is 1 + offset, so offset 0 is Monday (1) and 4 is Friday (5). The upper
            ' label steps back one day, and Monday wraps to Friday.
            If bUpperIntervalLabel Then
                nComputedKey = CType(nComputedKey - 1, DayOfWeek)
                ' Upper interval for Mon will be called Fri, for Sun and Sat - they are never happens
                If nComputedKey = 0 OrElse nComputedKey = DayOfWeek.Saturday Then nComputedKey = DayOfWeek.Friday
            End If

            ' The label is the first three letters of the day name, e.g. "Fri".
            nKey = nComputedKey
            ' Description
            sSignalsName = nComputedKey.ToString.Substring(0, 3)

        Else
            ' Everything else - use offset in base periodicity
            If oAlignPeriod.Periodicity = oDP.Periodicity Then
                ' In same periodicity offset is same as compression
                Dim nKeyOffset As Integer
                If bUpperIntervalLabel Then
                    ' Below zero the key wraps to the last position in the align bar. With a
                    ' 15-unit DP in a 60-unit align bar, offset 0 gives 45 and offset 30 gives 15.
                    nKeyOffset = nOffset - nCompression
                    ' Key: 0...[DP dp].Compression - 1
                    If nKeyOffset < 0 Then nKeyOffset = oAlignPeriod.Compression - nCompression
                Else
                    ' Key: 0...[Only possible base] - 1
                    nKeyOffset = nOffset
                End If
                ' Description
                sSignalsName = oAlignPeriod.ShortDescriptionTL & " + " & nKeyOffset

                nKey = nKeyOffset

            Else
                ' Compute a number of base per original
                Dim nKeyOffset As Integer
                If bUpperIntervalLabel Then
                    Dim dCurrentCompressDateNext As DateTime
                    Dim nOffsetNext As Integer

                    nKeyOffset = nOffset - nCompression

                    ' Key: number of base per original - 1
                    If nKeyOffset < 0 Then
                        ' Compute a number of base per original
                        dCurrentCompressDateNext = oTradePeriodNew.NextTradeDate(dCompressDate)
                        nOffsetNext = oDP.TradePeriodPC.NumTradeBarsBetween(dCompressDate, dCurrentCompressDateNext) * nCompression
                        ' The wrap uses the full length of this align bar in DP units, e.g. an
                        ' align bar of 7 DP bars at compression 1 gives key 6.
                        nKeyOffset = nOffsetNext - nCompression
                    End If
                Else
                    ' Key: 0...[Only possible base] - 1
                    nKeyOffset = nOffset
                End If

                ' Description
                sSignalsName = oAlignPeriod.ShortDescriptionTL & " + " & nKeyOffset

                nKey = nKeyOffset
            End If
        End If

        Return nOffset
    End Function

    ''' <summary>
    ''' Same offset as CalcAlignedDateOffset, without the label. With bUpperInterval the offset
    ''' moves forward one DP bar and wraps to 0 at the end of the align bar, the reverse of the
    ''' upper label there.
    ''' </summary>
    Public Shared Function CalcDPOffset(ByVal oDP As COTDPBase, _
                                        ByVal dAlignToDate As DateTime, _
                                        ByVal oAlignPeriod As CPeriod, ByVal bUpperInterval As Boolean) As Integer

        ' Calculate new date
        Dim dCompressDate As DateTime
        Dim oTradePeriodNew As CallaRo.INSTradePeriodPC
        Dim nPriceKey As Integer
        Dim nOffset As Integer
        Dim nCompression As Short
        Dim nPeriodDPRecordOffset As Integer

        ' *** Performance - search trade period for given date - dAlignedStartDate
        If oAlignPeriod.BasePeriodicity = CallaRo.enuPeriodicity.T_UNDEF Then
            ' Use trade period for selected period
            oTradePeriodNew = modUtilityMain.goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, _
                  oDP.Exchange, oAlignPeriod.Periodicity, oAlignPeriod.Compression, CallaRo.enuPeriodicity.T_INTRADAY_MINUTE, 1, CallaRo.enuNSTimeZone.NST_EXCHANGE, _
                  nPriceKey, oDP.Periodicity, True, Nothing)
        Else
            ' Use trade period for comressed period - for Synthetic period - use Base instead of period
            oTradePeriodNew = modUtilityMain.goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, _
                    oDP.Exchange, oAlignPeriod.Periodicity, oAlignPeriod.Compression, oAlignPeriod.BasePeriodicity, oAlignPeriod.BaseCompression, CallaRo.enuNSTimeZone.NST_EXCHANGE, _
                    nPriceKey, oDP.Periodicity, True, Nothing)
        End If
        ' Date of lower interval on control DP
        dCompressDate = oTradePeriodNew.MakeTradeDate(dAlignToDate)

        ' Covert date difference to offset in base dp periodicity
        nPeriodDPRecordOffset = oDP.TradePeriodPC.NumTradeBarsBetween(dCompressDate, dAlignToDate)

        ' Compression of dp in its base units
        nCompression = If(oDP.Period.TimeBased AndAlso oDP.Period.Periodicity <> CallaRo.enuPeriodicity.T_INTRADAY_TICK, _
                                 oDP.Compression, oDP.Period.BaseCompression)

        nOffset = nPeriodDPRecordOffset * nCompression

        If (oAlignPeriod.Periodicity = enuPeriodicity.T_WEEKLY) AndAlso (oAlignPeriod.Compression = 1) AndAlso _
            (oDP.Periodicity = enuPeriodicity.T_DAILY) AndAlso (nCompression = 1) Then
            ' Special case - Weekly over Daily - offset is day index in week
            If bUpperInterval Then
                ' The day index runs 0 to 4, so Friday's 4 moves to 5 and wraps to 0.
                nOffset = nOffset + 1
                If nOffset >= 5 Then
                    nOffset = 0
                End If
            End If
        Else
            ' Everything else - use offset in base periodicity
            If oAlignPeriod.Periodicity = oDP.Periodicity Then
                ' In same periodicity offset is same as compression
                If bUpperInterval Then
                    ' Example: a 15-unit DP in a 60-unit align bar turns 45 into 60, which wraps
                    ' to 0.
                    nOffset = nOffset + nCompression
                    ' Start with time barEndTime of [oDP dp].Compression
                    If nOffset >= oAlignPeriod.Compression Then
                        nOffset = 0
                    End If
                End If
            Else
                ' Calculate PC bar count between bars with similar End time
                If bUpperInterval Then
                    Dim dCurrentCompressDate As DateTime
                    Dim dCurrentCompressDateNext As DateTime
                    Dim nOffsetNext As Integer

                    ' The align-bar length is taken from the bar that holds oDP's last record, not
                    ' the one that holds dAlignToDate, so oDP must have at least one record here.
                    dCurrentCompressDate = oTradePeriodNew.MakeTradeDate(oDP.Date(oDP.NumRec - 1))
                    dCurrentCompressDateNext = oTradePeriodNew.NextTradeDate(dCurrentCompressDate)
                    nOffsetNext = oDP.TradePeriodPC.NumTradeBarsBetween(dCurrentCompressDate, dCurrentCompressDateNext) * nCompression
                    nOffset = nOffset + nCompression
                    ' Start with time barEndTime of [oDP dp].Compression
                    If nOffset >= nOffsetNext Then
                        nOffset = 0
                    End If
                End If
            End If
        End If

        Return nOffset
    End Function

End Class
