' Sets up the entry, exit and re-entry execution settings, either from an ini file or from fixed
' defaults, and later picks the parameter values that stops and entry execution use for a run. The
' Init routines fill parallel arrays of optimize flags and default, min, max and increment values
' from the parameter tables, and seed afOptParam with the defaults. PrepareStops and
' PrepareEntryExecution read those arrays and do one of three things: reuse saved optimals, run an
' exhaustive search over the back-test window, or fall back to defaults. During the search,
' StopOptimizator and EntryOptimizator push each candidate vector into the live stop or entry
' state. The entry data getters then read afOptParam by fixed index, so they depend on entry init
' and preparation having run first.
Option Explicit On
Option Strict On

Imports System.Runtime.Serialization
Imports CallaRo
Imports PelviLix

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements ISerializable
    Implements IDisposable

#Region " Private& Public Variables Declarations "

    '+ Entry specific
    '----------------------------------

    '+ Re-entry specific
    '----------------------------------

#End Region

#Region " Entry execution Init "
    ''' <summary>
    ''' Builds the entry execution state from the "Execution" ini section and the rows of
    ''' mdtEntryParameters, one array slot per row used. The name combines the execution and
    ''' enter-trades enum names, and the entry save and load calls later use it as the result key.
    ''' </summary>
    Private Sub InitEntryExecution(ByVal oIni As CIni)
        Dim nConst As enuCalculationType
        Dim nParam As Integer

        ' "General/OptimizeBy" is read only as the fallback when "Execution/OptimizeEntryBy" is
        ' absent.
        nConst = CType(oIni.LoadData( _
            "General", "OptimizeBy", enuCalculationType.enuCalcOptimized), enuCalculationType)

        With Me.mtEntryExecution
            .mnExecution = CType(oIni.LoadData( _
                "Execution", "EntryExecution", _
                1), enumEntryExecution)
            ' Remove stop disabled. This parameter causes invalid trading report
            If .mnExecution = enumEntryExecution.enuStopMarketDisabled Then
                .mnExecution = enumEntryExecution.enuMarketOnClose
            End If
            .mnOptimizeBy = CType(oIni.LoadData( _
                "Execution", "OptimizeEntryBy", CInt(nConst)), enuCalculationType)
            .mnEnterTrades = CType(oIni.LoadData( _
                "Execution", "EnterTrades", 2), enumEnterTrades)
            .msName = "Entry_" & .mnExecution.ToString() & "_" & .mnEnterTrades.ToString()
            ' Market-on-open and market-on-close use two fewer parameters, and the loop below
            ' reads rows from index 0. For example, 4 table rows with MarketOnClose give
            ' mnNumParam 2, so only rows 0 and 1 are loaded and the last two rows are ignored.
            .mnNumParam = Me.mdtEntryParameters.Rows.Count
            If .mnExecution = enumEntryExecution.enuMarketOnOpen Or _
                .mnExecution = enumEntryExecution.enuMarketOnClose Then
                .mnNumParam -= 2
            End If

            .bOptimize = False
            .bEnabled = True

            ' An upper bound of mnNumParam - 1 gives arrays of exactly mnNumParam elements, and 0
            ' parameters give empty arrays.
            ReDim .abOptimize(0 To .mnNumParam - 1)
            ReDim .afDefParam(0 To .mnNumParam - 1)
            ReDim .afOptParam(0 To .mnNumParam - 1)
            ReDim .afMinParam(0 To .mnNumParam - 1)
            ReDim .afMaxParam(0 To .mnNumParam - 1)
            ReDim .afIncParam(0 To .mnNumParam - 1)

            ' bOptimize ends True if any row is flagged. Each afOptParam starts equal to its
            ' default, so entry execution has usable values even if no optimization ever runs.
            For nParam = 0 To .mnNumParam - 1
                .abOptimize(nParam) = CBool(Me.mdtEntryParameters.Rows.Item(nParam).Item("Optimize"))
                .bOptimize = .bOptimize OrElse .abOptimize(nParam)
                .afDefParam(nParam) = CSng(Me.mdtEntryParameters.Rows.Item(nParam).Item("DefaultValue"))
                .afMinParam(nParam) = CSng(Me.mdtEntryParameters.Rows.Item(nParam).Item("MinValue"))
                .afMaxParam(nParam) = CSng(Me.mdtEntryParameters.Rows.Item(nParam).Item("MaxValue"))
                .afIncParam(nParam) = CSng(Me.mdtEntryParameters.Rows.Item(nParam).Item("Increment"))
                .afOptParam(nParam) = .afDefParam(nParam)
            Next
        End With


    End Sub
#End Region

#Region " Exit execution Init "
    ''' <summary>
    ''' Exit execution has no parameter arrays. Its OptimizeBy comes from the general setting, and
    ''' OptimizeStop uses it as the scoring criterion for every stop search.
    ''' </summary>
    Private Sub InitExitExecution(ByVal oIni As CIni)

        With Me.mtExitExecution
            .mnExecution = CType(oIni.LoadData( _
                "Execution", "ExitExecution", 1), enumExitExecution)
            .mnOptimizeBy = CType(oIni.LoadData( _
                "General", "OptimizeBy", enuCalculationType.enuCalcOptimized), enuCalculationType)
            .msName = "Exit_" & .mnExecution.ToString()
        End With

    End Sub
#End Region

#Region " Re-entry execution Init "
    ''' <summary>
    ''' Mirrors the entry init for re-entry, using all rows of mdtReEntryParameters with no
    ''' parameter-count adjustment. The execution defaults to value 0 when the key is missing.
    ''' </summary>
    Private Sub InitReEntryExecution(ByVal oIni As CIni)
        Dim nConst As enuCalculationType
        Dim nParam As Integer

        nConst = CType(oIni.LoadData( _
            "General", "OptimizeBy", enuCalculationType.enuCalcOptimized), enuCalculationType)

        With Me.mtReEntryExecution
            .mnExecution = CType(oIni.LoadData( _
                "Execution", "ReEntryExecution", 0), enumReEntryExecution)
            .mnOptimizeBy = CType(oIni.LoadData( _
                "Execution", "OptimizeReEntryBy", CInt(nConst)), enuCalculationType)
            .msName = "ReEntry_" & .mnExecution.ToString()
            .mnNumParam = Me.mdtReEntryParameters.Rows.Count

            .bEnabled = True
            .bOptimize = False

            ReDim .abOptimize(0 To .mnNumParam - 1)
            ReDim .afDefParam(0 To .mnNumParam - 1)
            ReDim .afOptParam(0 To .mnNumParam - 1)
            ReDim .afMinParam(0 To .mnNumParam - 1)
            ReDim .afMaxParam(0 To .mnNumParam - 1)
            ReDim .afIncParam(0 To .mnNumParam - 1)

            For nParam = 0 To .mnNumParam - 1
                .abOptimize(nParam) = CBool(Me.mdtReEntryParameters.Rows.Item(nParam).Item("Optimize"))
                .bOptimize = .bOptimize OrElse .abOptimize(nParam)
                .afDefParam(nParam) = CSng(Me.mdtReEntryParameters.Rows.Item(nParam).Item("DefaultValue"))
                .afMinParam(nParam) = CSng(Me.mdtReEntryParameters.Rows.Item(nParam).Item("MinValue"))
                .afMaxParam(nParam) = CSng(Me.mdtReEntryParameters.Rows.Item(nParam).Item("MaxValue"))
                .afIncParam(nParam) = CSng(Me.mdtReEntryParameters.Rows.Item(nParam).Item("Increment"))

                .afOptParam(nParam) = .afDefParam(nParam)
            Next
        End With

    End Sub
#End Region

#Region " Default execution init "
    ''' <summary>
    ''' Fallback entry state with zero parameters, so all arrays are empty. Because bOptimize is
    ''' False, PrepareEntryExecution only copies the empty defaults, and
    ''' GetEntryExecutionTimeBoundaryData reports 0 minutes.
    ''' </summary>
    Private Sub InitDefaultEntryExecution()
        With Me.mtEntryExecution
            .mnExecution = enumEntryExecution.enuMarketOnClose
            .mnOptimizeBy = enuCalculationType.enuCalcOptimized
            .mnEnterTrades = enumEnterTrades.enuBoth
            .msName = "Entry_" & .mnExecution.ToString() & "_" & .mnEnterTrades.ToString()
            .bOptimize = False
            .bEnabled = True
            .mnNumParam = 0

            ReDim .abOptimize(0 To .mnNumParam - 1)
            ReDim .afDefParam(0 To .mnNumParam - 1)
            ReDim .afOptParam(0 To .mnNumParam - 1)
            ReDim .afMinParam(0 To .mnNumParam - 1)
            ReDim .afMaxParam(0 To .mnNumParam - 1)
            ReDim .afIncParam(0 To .mnNumParam - 1)
        End With
    End Sub
    '----------------------------------
    Private Sub InitDefaultExitExecution()
        ' Fallback exit state: market on close, scored by the optimized calculation type.
        With Me.mtExitExecution
            .mnExecution = enumExitExecution.enuMarketOnClose
            .mnOptimizeBy = enuCalculationType.enuCalcOptimized
            .msName = "Exit_" & .mnExecution.ToString()
        End With
    End Sub
    '----------------------------------
    Private Sub InitDefaultReEntryExecution()
        ' Fallback re-entry state with execution enuNone and empty parameter arrays.
        With Me.mtReEntryExecution
            .mnExecution = enumReEntryExecution.enuNone
            .mnOptimizeBy = enuCalculationType.enuCalcOptimized
            .msName = "ReEntry_" & .mnExecution.ToString()
            .mnNumParam = 0

            ReDim .abOptimize(0 To .mnNumParam - 1)
            ReDim .afDefParam(0 To .mnNumParam - 1)
            ReDim .afOptParam(0 To .mnNumParam - 1)
            ReDim .afMinParam(0 To .mnNumParam - 1)
            ReDim .afMaxParam(0 To .mnNumParam - 1)
            ReDim .afIncParam(0 To .mnNumParam - 1)
        End With
    End Sub
#End Region


#Region " Optimize Stops "
    Private Function PrepareStops(ByVal oDP As CNSDPBase, _
            ByVal oSymbol As LandeBex, _
            ByVal oResult As CVotingResultBase, _
            ByVal tSettings As TypeAnalyzeSettings, _
            ByVal bOptimize As Boolean, _
            ByVal nPass As enuNeuralNetworkPass, _
            ByVal anSig() As Integer, _
            ByVal anLongScore() As Short, _
            ByVal anShortScore() As Short, _
            ByVal nNumSig As Integer, _
            ByVal nBegBT As Integer, ByVal nLenBT As Integer, _
            ByVal nBegFT As Integer, ByVal nLenFT As Integer, _
            ByRef bDisable As Boolean, _
            ByVal oSignals As CVotingSignalsBase) _
        As Boolean

        ' bStopsOptimizeRequired gates the loading of saved optimals. colOptimals is only filled
        ' when it is True, and it is only read later for the same enabled, optimizable stops.
        Dim bStopsOptimizeRequired As Boolean = False
        Dim bStopsOptimized As Boolean = False
        Dim sAdditional As String = ""
        Dim noStopInfo As TypeStopInfo
        Dim nProgressCount As Integer
        Dim nProgress As Integer
        Dim oStop As CStopBase
        Dim colOptimals As SortedList
        Dim afOptimal() As Single
        Dim afDefault() As Single
        Dim nStop As Integer
        Dim bOptimizeByStop As Boolean
        Dim colParams As SortedList
        Dim bAdvancedAuth As Boolean = goSecurity.AuthorizedRunAdvancedStrategies()

        ' If no optimization is required for the stops, go back
        For Each noStopInfo In mcolStops.Values
            ' Stops with no parameters are never searched, even when flagged for optimization.
            If noStopInfo.bEnabled Then
                If noStopInfo.bOptimize AndAlso noStopInfo.oStop.NumParameters > 0 Then
                    bStopsOptimizeRequired = True
                    Exit For
                End If
            End If
        Next

        If bStopsOptimizeRequired Then

            ' The period description is only used in progress text.
            sAdditional = oDP.Period.DescriptionTL

            ' If we have optimized stops during a previous voting, use the optimized
            ' value in the current voting.
            CStrategyBlockUtils.LoadResults( _
                oResult, _
                oDP.Periodicity, oDP.Compression, _
                tSettings.dBTEndDate, _
                "Stops", tSettings, colOptimals)
        End If

        ' colParams gathers the final vector of each optimizable stop, keyed by stop Name, for
        ' saving at the end.
        colParams = New SortedList(mcolStops.Count)

        For nStop = 0 To mcolStops.Count - 1

            noStopInfo = CType(mcolStops.GetByIndex(nStop), TypeStopInfo)

            If noStopInfo.bEnabled Then

                oStop = noStopInfo.oStop

                afDefault = noStopInfo.afDefParam
                ' Per-stop choice: non-optimizable stops use their defaults. Optimizable stops
                ' need advanced authorization. Without it, bDisable is set and the function exits
                ' with its default False result, leaving the remaining stops' parameters unset.
                If noStopInfo.bOptimize AndAlso oStop.NumParameters > 0 Then

                    If Not bAdvancedAuth Then
                        ' THis triggers does not support launching the STRATEGY
                        bDisable = True
                        Exit Function
                    ElseIf colOptimals.Contains(oStop.Name) Then
                        afOptimal = CType(colOptimals.Item(oStop.Name), Single())
                        ' A saved vector whose length differs from the stop's current parameter
                        ' count is discarded. Nothing then forces a fresh search, or defaults if
                        ' there is no back-test window.
                        If afOptimal.Length = oStop.NumParameters Then
                            afDefault = afOptimal
                        Else
                            afDefault = Nothing
                        End If
                    Else
                        afDefault = Nothing
                    End If
                    ' Or is not short-circuited here, but both operands are plain values. A search
                    ' runs when the caller demands one or when no usable saved vector exists.
                    If bOptimize Or afDefault Is Nothing Then
                        ' With an empty back-test window, nothing can be optimized, so defaults
                        ' are applied and nothing is recorded for this stop.
                        If nLenBT > 0 Then
                            '20080522 - Voting does not save stop optimized values
                            bStopsOptimized =
                                bStopsOptimized Or OptimizeStop(noStopInfo, oDP, oSymbol, _
                                anSig, anLongScore, anShortScore, nBegBT, nLenBT)
                            ' OptimizeStop wrote its result into the afOptParam array, and that
                            ' same array is recorded for saving and applied below.
                            colParams.Add(oStop.Name, noStopInfo.afOptParam)
                            bOptimizeByStop = True
                            afDefault = noStopInfo.afOptParam
                        Else
                            afDefault = noStopInfo.afDefParam
                        End If
                    Else
                        ' Reused saved vectors are re-recorded so the save below writes the
                        ' complete set of stop parameters.
                        colParams.Add(oStop.Name, afDefault)
                    End If

                Else
                    afDefault = noStopInfo.afDefParam
                End If
                ' Pushes the chosen vector into the stop object. String and period parameters are
                ' left unchanged by SetStopParams.
                SetStopParams(oStop, afDefault)
            End If

            ' Progress is only reported once some stop has actually been optimized. For example,
            ' with 3 stops, nStop 0 gives CInt(33.3) = 33, which is above 0, so it prints and sets
            ' the next threshold to 38. nStop 1 gives 67, which prints again.
            If bStopsOptimized Then
                nProgress = CInt((nStop + 1) / mcolStops.Count * 100)
                If nProgress Mod 5 = 0 Or nProgress > nProgressCount Then
                    ' Pass 0 shows the optimization message, and any other pass shows a
                    ' sample-collection message.
                    If nPass = 0 Then
                        goProcess.ProcessMajor = String.Format( _
                            "{0}: {1}: Optimizing {2} {3} ({4})%...", _
                            oDP.Symbol, msStrategyDisplayName, msUniqueID, sAdditional, nProgress)
                    Else
                        goProcess.ProcessMajor = String.Format( _
                           "{0}: Collecting Samples...", oDP.Symbol)
                    End If
                    nProgressCount = nProgress + 5
                End If
            End If

        Next

        ' Saving happens only if at least one stop was searched in this call. When all vectors
        ' came from saved results, the stored data is left as it was.
        If bOptimizeByStop Then
            CStrategyBlockUtils.SaveResults( _
                oResult, _
                oDP.Periodicity, oDP.Compression, _
                tSettings.dBTEndDate, _
                "Stops", tSettings, _
                colParams, _
                oSignals, msStrategyDisplayName, goSecurity.AuthorizedDalrizaInternal())
        End If

        ' True only when some OptimizeStop call returned True.
        PrepareStops = bStopsOptimized

    End Function

    ' Stop Optimizer

    Private Function OptimizeStop( _
            ByRef tStopInfo As TypeStopInfo, _
            ByVal oDP As CNSDPBase, _
            ByVal oSymbol As LandeBex, _
            ByVal anSig() As Integer, _
            ByVal anLongScore() As Short, _
            ByVal anShortScore() As Short, _
            ByVal nStartRec As Integer, _
            ByVal nNumRec As Integer) As Boolean

        ' Optimizes one stop in isolation. It wraps the stop in a new CBlockStops with exit
        ' caching and entries turned off, and passes the stop to the callback through osrtVarList
        ' under "Stop". The result lands in tStopInfo.afOptParam.
        Dim nParam As Integer
        Dim nLastRecord As Integer

        Dim osrtVarList As New SortedList
        Dim oOTDP As COTDPBase
        Dim bResult As Boolean

        'Initializes stop (including GA params)
        Dim blkStop As New CBlockStops

        Try

            bResult = False

            ' The data copy is bounded by the end of the back-test window, for example start 100
            ' with length 500 gives 600.
            nLastRecord = nStartRec + nNumRec
            oOTDP = CType(CType(oDP, CDP).Copy(nLastRecord), COTDPBase)

            blkStop.CacheExits = False
            blkStop.UseEntries = False

            ' Load the list of variables to optimize
            osrtVarList.Add("Stop", tStopInfo.oStop)
            blkStop.AddStop(tStopInfo.oStop)

            ' Seeds afOptParam with the defaults before the search writes its result into that
            ' array.
            tStopInfo.afDefParam.CopyTo(tStopInfo.afOptParam, 0) ' Default value used to initialize the params

            If gtsOptimize.TraceInfo Then
                For nParam = 0 To tStopInfo.oStop.NumParameters - 1

                Next
            End If

            ' The search is scored by the exit execution's OptimizeBy setting. It steps each
            ' flagged parameter from min to max by increment, and calls StopOptimizator for each
            ' candidate.
            bResult = COptimizator.OptimizeMultiParamsExhaustive(blkStop, True, oOTDP, oSymbol, _
                    anSig, anLongScore, anShortScore, nLastRecord, True, nStartRec, nNumRec, _
                    mtExitExecution.mnOptimizeBy, tStopInfo.abOptimize, _
                    tStopInfo.afMinParam, tStopInfo.afMaxParam, tStopInfo.afIncParam, tStopInfo.afDefParam, _
                    tStopInfo.afOptParam, _
                    tStopInfo.oStop.NumParameters, _
                    AddressOf StopOptimizator, osrtVarList)

            If gtsOptimize.TraceInfo Then
                For nParam = 0 To tStopInfo.oStop.NumParameters - 1

                Next
            End If

            OptimizeStop = bResult

        Catch Exc As Exception
            Throw Exc
        End Try

    End Function

    Private Function StopOptimizator( _
        ByRef anSig() As Integer, ByRef nNumSig As Integer, _
        ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, _
        ByVal nNumRec As Integer, ByVal oListArgs As SortedList, ByVal afParams As Single()) _
        As Boolean

        ' Optimizer callback: it applies the candidate vector to the stop carried in oListArgs.
        ' The signal and record arguments are not used, and it always reports success.
        Dim nParam As Integer
        Dim oStop As CStopBase

        'Back test a strategy and score it
        oStop = CType(oListArgs.Item("Stop"), CStopBase)

        With oStop
            For nParam = 0 To .NumParameters - 1
                ' String and period parameters are not numeric candidates, so they keep their
                ' current values.
                If .ParameterType(nParam) <> enuParamType.enuString And _
                    .ParameterType(nParam) <> enuParamType.enuPeriod Then
                    .ParameterValue(nParam) = afParams(nParam)
                End If
            Next
        End With

        StopOptimizator = True

    End Function

    Private Sub SetStopParams(ByVal oStop As CStopBase, ByVal afParam() As Single)

        ' Applies a parameter vector to a stop under the same type filter as StopOptimizator.
        ' afParam needs at least NumParameters elements.
        Dim nParam As Integer

        With oStop
            For nParam = 0 To .NumParameters - 1
                If .ParameterType(nParam) <> enuParamType.enuString And _
                    .ParameterType(nParam) <> enuParamType.enuPeriod Then
                    .ParameterValue(nParam) = afParam(nParam)
                End If
            Next
        End With

    End Sub

    ' Entry Execution Optimizer

    Private Function PrepareEntryExecution(ByVal oDP As CNSDPBase, ByVal oSymbol As LandeBex, _
            ByVal oResult As CVotingResultBase, _
            ByVal tSettings As TypeAnalyzeSettings, _
            ByVal oProfitData As IProfitData, _
            ByVal bOptimize As Boolean, _
            ByVal nPass As enuNeuralNetworkPass, _
            ByVal anSig() As Integer, _
            ByVal anLongScore() As Short, _
            ByVal anShortScore() As Short, _
            ByVal nNumSig As Integer, _
            ByVal nBegBT As Integer, ByVal nLenBT As Integer, _
            ByVal nBegFT As Integer, ByVal nLenFT As Integer, _
            ByVal oSignals As CVotingSignalsBase) _
        As Boolean

        ' When entry execution has optimizable parameters, it first tries to load a saved vector
        ' into afOptParam under the "Entry" section and msName. It searches when the caller forces
        ' it or the load fails, and otherwise uses defaults.
        Dim sExtraInfo As String

        If mtEntryExecution.bOptimize Then

            sExtraInfo = oDP.Period.DescriptionTL

            ' Or does not short-circuit, so LoadResult runs even when bOptimize is True. Any
            ' values it loads are then overwritten by the search.
            If bOptimize Or Not CStrategyBlockUtils.LoadResult( _
                    oResult, _
                    oDP.Periodicity, oDP.Compression, _
                    tSettings.dBTEndDate, _
                    "Entry", mtEntryExecution.msName, tSettings, mtEntryExecution.afOptParam) Then
                ' A zero-length back-test window leaves nothing to score, so defaults are copied
                ' instead.
                If nLenBT > 0 Then
                    If nPass = 0 Then
                        goProcess.ProcessMajor = String.Format("{0}: {1}: Optimizing entry execution {2} {3}...", _
                            oDP.Symbol, msStrategyDisplayName, msUniqueID, sExtraInfo)
                    Else
                        goProcess.ProcessMajor = String.Format( _
                               "{0}: Collecting Samples...", oDP.Symbol)
                    End If
                    ' Or evaluates OptimizeEntry regardless of bOptimize. The result is True if
                    ' the caller forced optimization or the search succeeded.
                    bOptimize = bOptimize Or Me.OptimizeEntry(oDP, oSymbol, oProfitData, _
                        anSig, anLongScore, anShortScore, nBegBT, nLenBT)
                    ' The new vector is saved immediately, keyed by periodicity, compression and
                    ' back-test end date.
                    CStrategyBlockUtils.SaveResult(oResult, _
                        oDP.Periodicity, oDP.Compression, _
                        tSettings.dBTEndDate, _
                        "Entry", mtEntryExecution.msName, tSettings, mtEntryExecution.afOptParam)
                Else
                    mtEntryExecution.afDefParam.CopyTo(mtEntryExecution.afOptParam, 0)
                End If
            End If

        Else
            ' Without optimizable entry parameters, the defaults always become the working values.
            mtEntryExecution.afDefParam.CopyTo(mtEntryExecution.afOptParam, 0)
        End If

        Return bOptimize

    End Function

    Private Function OptimizeEntry(ByVal oDP As CNSDPBase, ByVal oSymbol As LandeBex, _
        ByVal oProfitData As IProfitData, _
        ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
        ByVal nStartRec As Integer, ByVal nNumRec As Integer) _
        As Boolean

        ' Runs the exhaustive search with this block itself as the strategy. The winning vector
        ' goes into a local array, which is then copied into afOptParam.
        Dim nParam As Integer
        Dim nLastRecord As Integer

        Dim osrtVarList As New SortedList
        Dim oOTDP As COTDPBase
        Dim bResult As Boolean

        Try

            bResult = False

            nLastRecord = nStartRec + nNumRec
            oOTDP = CType(CType(oDP, CDP).Copy(nLastRecord), COTDPBase)

            With Me.mtEntryExecution
                Dim afDefParam() As Single
                ' A local output buffer sized to the entry parameter count. It is empty when the
                ' count is 0.
                ReDim afDefParam(.mnNumParam - 1)

                If gtsOptimize.TraceInfo Then
                    For nParam = 0 To .mnNumParam - 1


                    Next
                End If

                ' The block's own entry-execution arrays supply the flags, ranges and defaults.
                ' EntryOptimizator applies each candidate before it is scored.
                bResult = COptimizator.OptimizeMultiParamsExhaustive(Me, True, oOTDP, oSymbol, _
                    anSig, anLongScore, anShortScore, nLastRecord, True, nStartRec, nNumRec, _
                    .mnOptimizeBy, .abOptimize, .afMinParam, .afMaxParam, .afIncParam, .afDefParam, _
                    afDefParam, _
                    .mnNumParam, _
                    AddressOf EntryOptimizator, osrtVarList)

                ' Replaces whatever the last callback left in afOptParam with the winning vector.
                afDefParam.CopyTo(.afOptParam, 0)

                If gtsOptimize.TraceInfo Then
                    For nParam = 0 To .mnNumParam - 1

                    Next
                End If
            End With

            OptimizeEntry = bResult

        Catch Exc As Exception
            Throw Exc
        End Try

    End Function

    Private Function EntryOptimizator( _
        ByRef anSig() As Integer, ByRef nNumSig As Integer, _
        ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, _
        ByVal nNumRec As Integer, ByVal oListArgs As SortedList, _
        ByVal afParams As Single()) _
        As Boolean

        ' Optimizer callback for entry execution. It writes every candidate value into afOptParam
        ' with no type filter, so the block's backtest runs with them. It always reports success.
        Dim nParam As Integer

        'Back test a strategy and score it
        For nParam = 0 To Me.mtEntryExecution.mnNumParam - 1
            Me.mtEntryExecution.afOptParam(nParam) = afParams(nParam)
        Next

        EntryOptimizator = True

    End Function

#End Region

#Region "Entry execution data gathering"
    Private Function GetEntryExecutionData( _
            ByVal oDP As CNSDPBase, _
            ByRef afHighHigh() As Single, _
            ByRef afLowLow() As Single, _
            ByRef nTimeLimit As Integer) _
        As Boolean

        ' Reads the bar count from afOptParam(2) and the time limit from afOptParam(3), so at
        ' least four entry parameters must be present. It fills afHighHigh and afLowLow from the
        ' highest-high and lowest-low indicators over that many bars.
        Dim oIndi As CIndicatorBase
        Dim afFiller() As Single
        Dim bFiller As Boolean
        Dim nBars As Integer

        ' CInt rounds to nearest with ties to even, so 5.6 gives 6 bars and 2.5 gives 2.
        nBars = CInt(Me.mtEntryExecution.afOptParam(2))
        nTimeLimit = CInt(Me.mtEntryExecution.afOptParam(3))

        ' The indicator is created from the class name registered under its display name in
        ' gcolAllIndicators.
        oIndi = CVotingEngineLib.CreateIndicatorObject(CStr(modSDK.gcolAllIndicators.Item("Highest High Price")))
        oIndi.ParameterValue(0) = nBars
        ' afFiller and bFiller are output slots the call requires, and their values are discarded.
        If Not oIndi.GetEntryFilterData(oDP, goIndiLib, afHighHigh, afFiller, bFiller) Then
            Return False
        Else
            ' A successful call that still returns no array counts as failure, and the lowest-low
            ' series is then not computed.
            If afHighHigh Is Nothing Then
                Return False
            End If
            oIndi = CVotingEngineLib.CreateIndicatorObject(CStr(modSDK.gcolAllIndicators.Item("Lowest Low Price")))
            oIndi.ParameterValue(0) = nBars
            If Not oIndi.GetEntryFilterData(oDP, goIndiLib, afLowLow, afFiller, bFiller) Then
                Return False
            Else
                If afLowLow Is Nothing Then
                    Return False
                End If
                Return True
            End If
        End If

    End Function

    Private Sub GetEntryExecutionTimeBoundaryData( _
            ByVal oDP As CNSDPBase, _
            ByRef adDate() As Date, _
            ByRef oTP As INSTradePeriodPC, _
            ByRef nMinsAfterOpen As Integer, _
            ByRef nMinsBeforeClose As Integer)

        ' Returns the bar dates, the trade-period information, and the minutes after open and
        ' before close taken from afOptParam(0) and (1). oDP must be a COTDPBase for the cast.
        adDate = oDP.ArrDate()

        oTP = CType(oDP, COTDPBase).TradePeriodPC

        ' An empty afOptParam, as left by the default entry init, means no time-of-day
        ' restriction, so both values are 0.
        If Me.mtEntryExecution.afOptParam.Length = 0 Then
            nMinsAfterOpen = 0
            nMinsBeforeClose = 0
        Else
            nMinsAfterOpen = CInt(Me.mtEntryExecution.afOptParam(0))
            nMinsBeforeClose = CInt(Me.mtEntryExecution.afOptParam(1))
        End If

    End Sub

#End Region

End Class
