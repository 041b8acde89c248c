' Combines per-record data-filter values into long and short permission arrays, works out
' retraining boundaries for a dynamic genetic algorithm from calendar steps, and keeps the list of
' user data filters in the strategy's INI file. It also opens the probe and assistant dialogs,
' answers queries about the knowledge bases, and upgrades stored strategy data through a chain of
' version conversions. LoadUserDataFilters and SaveUserDataFilters fill mcolUserDataFilters, which
' GetUserGADataFilters consults during a back-test pass. InitializeDynamicBoundaries builds matGA,
' which TrainType later reads; both rely on CrossedBoundary to spot a new calendar period.
' CheckVersion walks the stored version string forward one step at a time, saving after each step.
Imports System.Math
Imports CallaRo
Imports CallaRo.modOTError
Imports CallaRo.modDayCounter
Imports PelviLix.modStorage
Imports PelviLix
Imports PelviLix.modFiles
Imports PelviLix.modAITypes
Imports PelviLix.modMiningUtils
Imports DaldeVex
Imports DaldeVex.CGeneticAlgorithm
Imports System.Text

Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase


#Region " Fields "

#End Region

#Region " Combine Filter Data "
    ''' <summary>
    ''' The four output arrays are sized nStartRec + nNumRec, so they are indexed by record number;
    ''' slots below nStartRec keep their defaults of False and 0. afFilterData is indexed (filter,
    ''' record), and its filter index is 1-based to match colDataFilters. Only filters with
    ''' bRequired set take part.
    ''' </summary>
    Private Sub CombineFilterData(ByVal colDataFilters As Collection, _
                                  ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                  ByVal afFilterData(,) As Single, _
                                  ByRef abLongFilter() As Boolean, ByRef abShortFilter() As Boolean, _
                                  ByRef anLongFilterIndex() As Integer, ByRef anShortFilterIndex() As Integer, _
                                  ByRef aoProbeLong() As CAIProbe, ByRef aoProbeShort() As CAIProbe)

        ' This sub loops through and combines the datafilters together.  The combined data is stored into its corresponding ByRef
        ' signal arrays.

        Dim oDataFilter As TypeInput
        Dim oProbe As CAIProbe
        Dim nFilter As Integer
        Dim nRec As Integer
        Dim bFound As Boolean
        Dim bLong As Boolean
        Dim bShort As Boolean
        Dim fValue As Single
        Dim bDataFilterSignalBoth As Boolean
        Dim bDataFilterSignalLong As Boolean
        Dim bDataFilterSignalShort As Boolean


        ' Initialize the signal arrays
        ReDim abLongFilter(nStartRec + nNumRec - 1)
        ReDim abShortFilter(nStartRec + nNumRec - 1)
        ReDim anLongFilterIndex(nStartRec + nNumRec - 1)
        ReDim anShortFilterIndex(nStartRec + nNumRec - 1)

        ' This first pass records whether any required filter can vote long (any signal other than
        ' short-only) and whether any can vote short (any signal other than long-only). These
        ' flags seed the OR combination below.
        bDataFilterSignalBoth = False
        bDataFilterSignalLong = False
        bDataFilterSignalShort = False
        For nFilter = 1 To colDataFilters.Count
            oDataFilter = colDataFilters.Item(nFilter)
            If oDataFilter.bRequired = True Then
                If oDataFilter.nSignal <> enuAISignalType.enuAIShort Then
                    bDataFilterSignalBoth = True
                End If
                If oDataFilter.nSignal <> enuAISignalType.enuAILong Then
                    bDataFilterSignalShort = True
                End If
            End If
        Next nFilter


        ' With ORFilters, a side starts False when at least one required filter can vote on it,
        ' and any firing filter turns it True. A side that no filter touches starts True and stays
        ' open. Without ORFilters both sides start True, and any applicable filter that does not
        ' fire clears them. Example with ORFilters: a long-only filter with value 1 and a
        ' short-only filter with value 0 give long True and short False.
        For nRec = nStartRec To nStartRec + nNumRec - 1
            If moGeneticAlgorithm.ORFilters = True Then
                bLong = Not bDataFilterSignalBoth
                bShort = Not bDataFilterSignalShort
            Else
                bLong = True
                bShort = True
            End If
            For nFilter = 1 To colDataFilters.Count
                oDataFilter = colDataFilters.Item(nFilter)
                If oDataFilter.bRequired = True Then
                    fValue = afFilterData(nFilter, nRec)

                    ' Check the long signal
                    If oDataFilter.nSignal <> enuAISignalType.enuAIShort Then
                        ' The long side fires only on a value of 1, whatever the measurement type.
                        bFound = IIf(oDataFilter.nType = enuAIMeasurementType.enuAIBoolean, fValue = 1, fValue = 1)
                        ' Filters are numbered from 1, so 0 means nothing has fired yet; this
                        ' keeps the lowest-numbered filter that fired for this record.
                        If bFound = True AndAlso anLongFilterIndex(nRec) = 0 Then
                            anLongFilterIndex(nRec) = nFilter
                        End If

                        ' The probe array is optional, and so is each slot in it; when present,
                        ' the probe records the first firing filter the same way as the index
                        ' array.
                        If bFound = True AndAlso Not aoProbeLong Is Nothing Then
                            oProbe = aoProbeLong(nRec)
                            If Not oProbe Is Nothing Then
                                If oProbe.FilterIndex = 0 Then
                                    oProbe.FilterIndex = nFilter
                                End If
                            End If
                        End If

                        If moGeneticAlgorithm.ORFilters = True Then
                            bLong = bLong Or bFound
                        Else
                            bLong = bLong And bFound
                        End If
                    End If

                    ' Check the short signal
                    If oDataFilter.nSignal <> enuAISignalType.enuAILong Then
                        ' The short side fires on 1 for boolean filters and on 2 for any other
                        ' type. A boolean filter that reads 1 therefore fires on both sides.
                        bFound = IIf(oDataFilter.nType = enuAIMeasurementType.enuAIBoolean, fValue = 1, fValue = 2)
                        If bFound = True AndAlso anShortFilterIndex(nRec) = 0 Then
                            anShortFilterIndex(nRec) = nFilter
                        End If

                        If bFound = True AndAlso Not aoProbeShort Is Nothing Then
                            oProbe = aoProbeShort(nRec)
                            If Not oProbe Is Nothing Then
                                If oProbe.FilterIndex = 0 Then
                                    oProbe.FilterIndex = nFilter
                                End If
                            End If
                        End If

                        If moGeneticAlgorithm.ORFilters = True Then
                            bShort = bShort Or bFound
                        Else
                            bShort = bShort And bFound
                        End If
                    End If
                End If
            Next nFilter

            abLongFilter(nRec) = bLong
            abShortFilter(nRec) = bShort
        Next nRec

    End Sub
#End Region

#Region " Dynamic GA Helpers "

    ''' <summary>
    ''' Returns TrainAll when dynamic mode is off, when inputs are chosen automatically, or when no
    ''' iterations exist. Otherwise it returns TrainAll only if a period boundary falls between the
    ''' last training date and today.
    ''' </summary>
    Private Function TrainType() As enuAITrain
        Dim dTradeDate As Date
        Dim bCrossed As Boolean


        If moGeneticAlgorithm Is Nothing OrElse moGeneticAlgorithm.Dynamic = False _
        OrElse moGeneticAlgorithm.AutoInputs = True OrElse matGA Is Nothing OrElse matGA.Length = 0 Then
            Return enuAITrain.enuAITrainAll
        End If

        Dim dLastTrade As Date
        Dim dToday As Date

        ' Get the last train date
        If matGA.Length < 2 Then
            ' With exactly one iteration, the GA's LastDate is the starting point. With more, the
            ' first iteration's EndDataCollection is the starting point, and it is taken whatever
            ' its trained flags say.
            dLastTrade = moGeneticAlgorithm.LastDate
        Else
            dLastTrade = matGA(0).EndDataCollection
        End If
        ' Later iterations move the date forward only if they trained at least one side.
        For i As Integer = 1 To matGA.Length - 1
            If matGA(i).EndDataCollection > dLastTrade Then
                If matGA(i).TrainedLong Or matGA(i).TrainedShort Then
                    dLastTrade = matGA(i).EndDataCollection
                End If
            End If
        Next i

        dToday = Today
        ' A last training date later than today means there is nothing to retrain.
        If dToday < dLastTrade Then Return enuAITrain.enuAITrainNone

        Dim dLastDate As Date = dLastTrade
        ' Steps one calendar day at a time, so CrossedBoundary always sees adjacent days. Example
        ' with a monthly step: last trade Jan 30 and today Feb 2. Jan 30 to Jan 31 is not a
        ' crossing, but Jan 31 to Feb 1 has the day falling from 31 to 1, so the result is
        ' TrainAll.
        dTradeDate = dLastTrade.AddDays(1)
        Dim nCount As Integer

        While dTradeDate.Date <= dToday.Date
            bCrossed = CrossedBoundary(dLastDate, dTradeDate)
            If bCrossed = True Then Return enuAITrain.enuAITrainAll

            ' Jump to the next day
            dLastDate = dTradeDate
            dTradeDate = dTradeDate.AddDays(1)
            nCount += 1
        End While

        Return enuAITrain.enuAITrainNone

    End Function

    ''' <summary>
    ''' Rebuilds matGA from scratch. It adds one CDynamicGA iteration for each period boundary
    ''' between the GA's LastDate and the trade date after the final bar, and only boundaries that
    ''' land on an existing record are used.
    ''' </summary>
    Private Sub InitializeDynamicBoundaries(ByVal oDP As CNSDPBase)

        Dim dLastDate As Date
        Dim dNext As Date
        Dim dEndOfTime As Date
        Dim nRecord As Integer
        Dim bCrossed As Boolean
        Dim nNewIteration As Integer


        ' The empty array is set before any early return, so callers always see a non-Nothing
        ' array, possibly of length zero.
        ReDim matGA(-1)
        ' Get the original training dates
        If oDP.NumRec <= 0 Then Return
        ' Nothing is built when dynamic mode is off or when training already reaches
        ' mdTrainDateEnd.
        If moGeneticAlgorithm.Dynamic = False Then Return
        If moGeneticAlgorithm.LastDate >= mdTrainDateEnd Then Return

        ' If we got here then we don't have anything that was trained yet.  Find that out now.
        dLastDate = moGeneticAlgorithm.LastDate
        ' The stop date is one trade period past the last bar, so a boundary at the final bar is
        ' still checked.
        dEndOfTime = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(oDP.Date(oDP.NumRec - 1))
        ' The walk moves by NextTradeDate for the data's periodicity and compression, so it ends
        ' only because each call returns a later date.
        Do While dLastDate < dEndOfTime
            ' Find out where this last date is
            dNext = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dLastDate)

            ' Now see if the boundary has been crossed
            bCrossed = CrossedBoundary(dLastDate, dNext)
            If bCrossed = True Then
                ' if So then trade here and maximize
                nRecord = oDP.FindRecordByDate(dNext)
                ' A negative record number means the boundary date has no matching bar, and no
                ' iteration is added for it.
                If nRecord >= 0 Then
                    nNewIteration = matGA.Length
                    ReDim Preserve matGA(nNewIteration)
                    matGA(nNewIteration) = New CDynamicGA

                    ' Data collection starts BarsPriorTo bars before the boundary, clamped at
                    ' record 0. Example: with BarsPriorTo 250 and the boundary at record 100,
                    ' collection starts at the first bar's date.
                    matGA(nNewIteration).StartDataCollection = oDP.Date(Max(nRecord - moGeneticAlgorithm.BarsPriorTo, 0))
                    matGA(nNewIteration).EndDataCollection = dNext
                    matGA(nNewIteration).EndAnalysis = mdTrainDateEnd
                    ' Each new iteration's analysis runs to mdTrainDateEnd, and the previous one
                    ' is cut back to end at this boundary, so analysis windows follow one another
                    ' without overlap. For the first iteration, mdTrainDateStart is moved earlier
                    ' if needed to cover its data window.
                    If nNewIteration > 0 Then
                        matGA(nNewIteration - 1).EndAnalysis = dNext
                    ElseIf mdTrainDateStart > matGA(nNewIteration).StartDataCollection Then
                        mdTrainDateStart = matGA(nNewIteration).StartDataCollection
                    End If
                End If
            End If

            ' Advance the date
            dLastDate = dNext
        Loop

    End Sub

    ''' <summary>
    ''' Compares two consecutive dates under the GA's DynamicStep. A step value not listed here
    ''' falls out of the Select, and the function returns False.
    ''' </summary>
    Private Function CrossedBoundary(ByVal dDate As Date, ByVal dNextDate As Date) As Boolean

        ' This function will return true if the dates cross the desired boundaries.

        Select Case moGeneticAlgorithm.DynamicStep

            ' A change in day of year counts as a crossing, including a change from one year to
            ' the next.
            Case enuDynamicStepType.enuEDST_Daily
                ' Return True if the next date isn't the same day of the year
                Return dDate.DayOfYear <> dNextDate.DayOfYear

            ' DayOfWeek runs from Sunday (0) to Saturday (6), so a decrease means a new week has
            ' started. Example: Friday (5) to Monday (1) returns True.
            Case enuDynamicStepType.enuEDST_Weekly
                ' Return true if the days of the week got smaller
                Return dDate.DayOfWeek > dNextDate.DayOfWeek

            ' A fall in day of month, such as 31 to 1, marks a new month. This works because both
            ' callers pass adjacent days or adjacent trade dates.
            Case enuDynamicStepType.enuEDST_Monthly
                ' Return true based on the day of the month
                Return dDate.Day > dNextDate.Day

            ' A month rollover counts only when the new date lands in January, April, July or
            ' October.
            Case enuDynamicStepType.enuEDST_Quarterly
                ' Return true based on the day of the month (Month is jan,apr,jul,oct)
                Return dDate.Day > dNextDate.Day And (dNextDate.Month = 1 Or dNextDate.Month = 4 Or dNextDate.Month = 7 Or dNextDate.Month = 10)

            Case enuDynamicStepType.enuEDST_HalfYear
                ' Return true based on the day of the month (Month is jan,jul)
                Return dDate.Day > dNextDate.Day And (dNextDate.Month = 1 Or dNextDate.Month = 7)

            ' Any increase in the year is a crossing.
            Case enuDynamicStepType.enuEDST_Yearly
                ' Return true based on the year
                Return dDate.Year < dNextDate.Year

        End Select

    End Function

#End Region

#Region " User Data Filters "
    ''' <summary>
    ''' Reads a count under NumUserFilters, then the keys UserFilter_1 to UserFilter_N. Missing
    ''' entries read as empty and are skipped. The set ignores case, so names differing only in case
    ''' are stored once.
    ''' </summary>
    Private Sub LoadUserDataFilters(ByVal oIni As CIni)

        ' This sub loads the current list of user data filters

        Dim nNumFilters As Integer
        Dim nFilter As Integer
        Dim nNumUserFilters As Integer
        Dim sFilter As String

        mcolUserDataFilters = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        nNumUserFilters = oIni.LoadData("UserGADataFilters", "NumUserFilters", 0)
        For nFilter = 1 To nNumUserFilters
            sFilter = oIni.LoadData("UserGADataFilters", "UserFilter_" & nFilter.ToString, String.Empty)
            If sFilter <> String.Empty Then
                If mcolUserDataFilters.Contains(sFilter) Then
                    ' Can't add it twice
                Else
                    mcolUserDataFilters.Add(sFilter)
                End If
            End If
        Next nFilter

    End Sub

    ''' <summary>
    ''' Rewrites the INI section from the settings and fills mcolUserDataFilters with the names that
    ''' apply to this block. The set is built here with the default case-sensitive comparer, whereas
    ''' LoadUserDataFilters builds it to ignore case.
    ''' </summary>
    Private Sub SaveUserDataFilters(ByVal tSettings As TypeAnalyzeSettings)

        Dim nNumFilters As Integer
        Dim nFilter As Integer
        Dim nBlockId As Integer
        Dim nLastUnderscore As Integer
        Dim oFilter As CGAUserFilter


        nNumFilters = 0
        mcolUserDataFilters = New HashSet(Of String)

        Using oIni As New CIni(msStrategyPath, msUniqueID)
            ' The section is deleted first, so filters removed from the settings do not remain.
            ' When no filters are configured, the method returns after deleting, and a later load
            ' reads a count of 0.
            oIni.DeleteSection("UserGADataFilters")
            If tSettings.UserGAFilters Is Nothing OrElse tSettings.UserGAFilters.Count = 0 Then Return

            ' Get the gablock id
            If Char.IsDigit(msUniqueID.Chars(msUniqueID.Length - 1)) = False Then
                ' This block id is parsed the same way as in GetGABlockId.
                nBlockId = 0
            Else
                nLastUnderscore = msUniqueID.Length - 1
                While Char.IsDigit(msUniqueID.Chars(nLastUnderscore - 1)) = True
                    nLastUnderscore -= 1
                End While

                ' Boom, this is the block id
                nBlockId = Integer.Parse(msUniqueID.Substring(nLastUnderscore))
            End If

            For Each oFilter In tSettings.UserGAFilters.Values
                ' A filter whose strategy is empty or equal to ALL (ignoring case) applies to
                ' every block. Otherwise the strategy name must start with the filter's strategy
                ' and the block ids must match.
                If oFilter.Strategy = String.Empty OrElse String.Compare(oFilter.Strategy, "ALL", True) = 0 OrElse (msStrategyName.StartsWith(oFilter.Strategy, StringComparison.CurrentCultureIgnoreCase) AndAlso oFilter.GABlockId = nBlockId) Then
                    mcolUserDataFilters.Add(oFilter.Name)

                    ' Keys are numbered from 1 over the matching filters only, so they stay
                    ' consecutive for LoadUserDataFilters.
                    nNumFilters += 1
                    oIni.SaveData("UserGADataFilters", "UserFilter_" & nNumFilters.ToString, oFilter.Name)
                End If
            Next oFilter

            ' The count is written after all entries, and it equals the number of UserFilter keys
            ' written.
            oIni.SaveData("UserGADataFilters", "NumUserFilters", nNumFilters)
        End Using

    End Sub

    ''' <summary>
    ''' Returns Nothing when no user filters are configured. Otherwise it returns a collection of
    ''' the matching filters, which may be empty. It uses the same strategy and block-id match as
    ''' SaveUserDataFilters.
    ''' </summary>
    Private Function GetUserGADataFilters(ByVal tSettings As TypeAnalyzeSettings) As Collection

        Dim oFilter As CGAUserFilter
        Dim colFiltersTemp As Collection
        Dim nBlockId As Integer
        Dim oNewFilter As TypeInput


        ' See if we even have any
        If tSettings.UserGAFilters Is Nothing OrElse tSettings.UserGAFilters.Count = 0 Then Return Nothing

        ' Ok, see if we have them for the correct strategy with the correct block id
        nBlockId = GetGABlockId()

        ' Convert the user ga filters into the type input
        colFiltersTemp = New Collection
        For Each oFilter In tSettings.UserGAFilters.Values
            If oFilter.Strategy = String.Empty OrElse String.Compare(oFilter.Strategy, "ALL", True) = 0 OrElse (msStrategyName.StartsWith(oFilter.Strategy, StringComparison.CurrentCultureIgnoreCase) AndAlso oFilter.GABlockId = nBlockId) Then

                ' Now, check the pass
                ' If we are dyanmic ga building, then we better have used this inside of the knowledge base building process
                ' If we are not in the genetic algorithm analysis, then we know we are executing.  If we are executing a strategy
                ' that we are using a data filter that was made, then we can assume that we had previously calculated it
                If tSettings.nPass = enuNeuralNetworkPass.enuNNRunningBackTest Then
                    ' During a back-test run, only filters saved earlier through
                    ' SaveUserDataFilters are used, so the run does not rely on a filter that was
                    ' never part of the knowledge base.
                    If Not mcolUserDataFilters.Contains(oFilter.Name) Then Continue For
                End If

                ' Ok, this looks good, convert it into a measurement
                oNewFilter = New TypeInput
                ' Each user filter becomes a required, dynamic, boolean input. In
                ' CombineFilterData, a value of 1 for such an input fires both the long and the
                ' short check that apply to it.
                oNewFilter.sCondition = "UserFilter"
                oNewFilter.bRequired = True
                oNewFilter.bDynamic = True
                ' A Direction of 1 maps to long and -1 to short; any other value means both.
                oNewFilter.nSignal = If(oFilter.Direction = 1, enuAISignalType.enuAILong, If(oFilter.Direction = -1, enuAISignalType.enuAIShort, enuAISignalType.enuAIBoth))
                oNewFilter.nTolerance = -1
                oNewFilter.nType = enuAIMeasurementType.enuAIBoolean
                oNewFilter.sSymbol = String.Empty
                ' The filter's precomputed values travel with the input in abUserData.
                oNewFilter.abUserData = oFilter.Values

                colFiltersTemp.Add(oNewFilter)

            End If
        Next oFilter

        Return colFiltersTemp

    End Function

    ''' <summary>
    ''' Takes the block id from the trailing digits of msUniqueID, or 0 when the ID does not end in
    ''' a digit. Example: for "GA_12" the scan stops at the "1" and parses "12" to 12.
    ''' </summary>
    Private Function GetGABlockId() As Integer

        Dim nBlockId As Integer
        Dim nLastUnderscore As Integer


        If Char.IsDigit(msUniqueID.Chars(msUniqueID.Length - 1)) = False Then
            nBlockId = 0
        Else
            nLastUnderscore = msUniqueID.Length - 1
            ' Moves the start index back while the previous character is still a digit.
            While Char.IsDigit(msUniqueID.Chars(nLastUnderscore - 1)) = True
                nLastUnderscore -= 1
            End While

            ' Boom, this is the block id
            nBlockId = Integer.Parse(msUniqueID.Substring(nLastUnderscore))
        End If

        Return nBlockId

    End Function

    Private Sub DoAssistant(ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase)

        ' Opens the assistant modally for this block's strategy path and unique ID.
        Dim frmAssistant As New frmBlockGASignalsAssistant(msStrategyPath, msUniqueID)
        frmAssistant.ShowDialog()

    End Sub
#End Region

#Region " Probe "
    ''' <summary>
    ''' Finds a record near nRec that produces AI results, shows the probe form for the first such
    ''' record, then stops. If none of the 21 candidates yields results, no form appears.
    ''' </summary>
    Private Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oSymbol As LandeBex)

        Dim frmProbe As frmBlockGASignalsProbe
        Dim oProbe As CAIProbe
        Dim nDiff As Integer
        Dim iGene As Integer
        Dim nResult As Integer
        Dim nRecProbe As Integer
        Dim anVectorTypes() As Integer
        Dim oInput As TypeInput
        Dim anDisabledGenes() As Integer = Nothing
        Dim sGroup As String = ""


        ' A requested record outside the data range does nothing.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then Return

        oProbe = New CAIProbe

        goMouse.Busy()

        ' We have to generate signals until we have a result.  This may require going back in time a little ways.
        ' We will alternate finding the previous date, and then the next date.

        For nDiff = 0 To 20

            ' Get the record
            If nDiff = 0 Then
                ' Candidates alternate around nRec: offset 0, then +1, -1, +2, -2 and so on, out
                ' to ±10. Odd nDiff values look forward by ceil(nDiff/2), and even values look
                ' back by nDiff/2.
                oProbe.Rec = nRec
            ElseIf nDiff Mod 2 = 0 Then
                oProbe.Rec = nRec - CInt(Floor(nDiff / 2))
            Else
                oProbe.Rec = nRec + CInt(Ceiling(nDiff / 2))
            End If
            ' Candidates that fall outside the data are skipped without generating signals.
            If oProbe.Rec > oDP.NumRec - 1 Or oProbe.Rec < 0 Then Continue For

            ' Get the signal types
            anVectorTypes = GetSignalTypes(mcolGenes)

            ' For spread and spread-option symbols, the symbol's commodity group is passed to
            ' signal generation and to the form.
            If oDP.SymbolType = enuSymbolType.enuSpread Or oDP.SymbolType = enuSymbolType.enuSpreadOption Then
                If Not oSymbol Is Nothing Then
                    sGroup = oSymbol.GetString("comgroup").Trim()
                End If
            End If

            ' Now, generate the signals
            GenerateSignals(oDP, 0, oProbe.Rec + 1, New TypeAnalyzeSettings, oSignals, nPeriodicity, nCompression, sGroup, oProbe, Nothing, Nothing)
            ' Signals are generated for records 0 to Rec into the probe with fresh default
            ' settings. A record with no AI results moves on to the next candidate.
            If oProbe.AIResults.Count = 0 Then Continue For

            ' Ok, run the probe at this record
            For iGene = 0 To mcolGenes.Count - 1
                ' mcolGenes is 1-based, hence iGene + 1.
                oInput = DirectCast(mcolGenes.Item(iGene + 1), TypeInput)

                ' Only genes that apply to the probe's direction are counted, so nResult moves
                ' through AIResults in step with those genes. nResult is still 0 here because
                ' earlier candidates leave the loop before this point, and this pass ends with
                ' Exit For.
                If (oProbe.LongSig = True And oInput.nSignal <> enuAISignalType.enuAIShort) Or (oProbe.LongSig = False And oInput.nSignal <> enuAISignalType.enuAILong) Then
                    ' This is a valid gene
                    If oInput.nType = enuAIMeasurementType.enuAIBoolean Then
                        ' Exactly one of the three flags is set, chosen by measurement type:
                        ' boolean, symbol compare or group compare. All three stay False for any
                        ' other type.
                        oProbe.AIResults.Item(nResult).BoolOperator = True
                        oProbe.AIResults.Item(nResult).Symbol = False
                        oProbe.AIResults.Item(nResult).Group = False
                    ElseIf oInput.nType = enuAIMeasurementType.enuAISymbolCompare Then
                        oProbe.AIResults.Item(nResult).BoolOperator = False
                        oProbe.AIResults.Item(nResult).Symbol = True
                        oProbe.AIResults.Item(nResult).Group = False
                    ElseIf oInput.nType = enuAIMeasurementType.enuAIGroupCompare Then
                        oProbe.AIResults.Item(nResult).BoolOperator = False
                        oProbe.AIResults.Item(nResult).Symbol = False
                        oProbe.AIResults.Item(nResult).Group = True
                    Else
                        oProbe.AIResults.Item(nResult).BoolOperator = False
                        oProbe.AIResults.Item(nResult).Symbol = False
                        oProbe.AIResults.Item(nResult).Group = False
                    End If

                    ' Get the disabled genes
                    If moGeneticAlgorithm.Dynamic = False AndAlso mcolGenes.Count <= 220 Then
                        ' For a static GA with at most 220 genes, disabled genes come from each
                        ' gene's long or short flag. The array grows one slot at a time and holds
                        ' gene numbers.
                        If IIf(oProbe.LongSig = True, oInput.bDisabledLong, oInput.bDisabledShort) = True Then
                            If anDisabledGenes Is Nothing Then
                                ReDim Preserve anDisabledGenes(0)
                            Else
                                ReDim Preserve anDisabledGenes(anDisabledGenes.Length)
                            End If
                            anDisabledGenes(anDisabledGenes.Length - 1) = oInput.nNumber
                        End If
                    End If

                    nResult = nResult + 1
                End If
            Next iGene

            ' Disabled genes dynamic or > 220
            If moGeneticAlgorithm.Dynamic = True OrElse mcolGenes.Count > 220 Then
                ' In dynamic mode, or with more than 220 genes, the array is instead handed to the
                ' GA's DisabledGenes together with the probe's dynamic date and direction.
                moGeneticAlgorithm.DisabledGenes(oProbe.DynamicDate, oProbe.LongSig, anDisabledGenes)
            End If

            ' Now, show the probe form!
            frmProbe = New frmBlockGASignalsProbe(mcolGenes, oProbe, moGeneticAlgorithm.FitnessType, msStrategyPath, msUniqueID, moStopNBar, moStopNPP, anVectorTypes, oDP.Symbol, sGroup, anDisabledGenes)
            ' The form is modal and is disposed right after it closes.
            frmProbe.ShowDialog()
            frmProbe.Dispose()

            ' Only the first candidate with results is shown.
            Exit For
        Next nDiff

        goMouse.Done()

    End Sub
#End Region

#Region " Public Interface "

    Public Sub SetGAProbeSettings(ByVal nRecord As Integer)

        ' Replaces any earlier probe with a fresh one aimed at nRecord; GAProbe exposes it.
        moGAProbe = New CAIProbe
        moGAProbe.Rec = nRecord

    End Sub

    Public ReadOnly Property GAProbe() As CAIProbe
        Get
            Return moGAProbe
        End Get
    End Property

    Public Function GetGASignalsAccuracySetting(ByRef fDesiredSignals As Single) As Boolean

        ' Returns False, leaving fDesiredSignals unchanged, for any selection other than the
        ' default setting. Only the default setting yields its desired signal count.
        If mnCannedSetting <> enuCannedAccuracy.enuCANDefault Then Return False
        fDesiredSignals = matCannedSettings(mnCannedSetting).DesiredSignals
        Return True

    End Function

    ''' <summary>
    ''' Both dates start at a fixed early default, and a side with no knowledge base keeps it. A
    ''' side that has one takes the last-updated time of its _Info-L or _Info-S table.
    ''' </summary>
    Public Sub GetGAInfo(ByVal sStrategyPath As String, ByRef dLastTrainedLongs As Date, ByRef dLastTrainedShorts As Date)

        ' This function will load the last trained dates from the KB

        Dim dTrained As Date
        ' This early default never exceeds a real table timestamp, so the data table only counts
        ' when expert mode reads it below.
        Dim dLastDataUpdate As Date = #1/2/1970#
        Dim bLongStrategy As Boolean
        Dim bShortStrategy As Boolean
        Dim bExpertMode As Boolean = False


        bLongStrategy = False
        bShortStrategy = False

        ' Opened with the DAO arguments exclusive = False and read-only = True, and closed in
        ' Finally even when a lookup throws.
        Dim oDB As dao.Database = goDBEngine.OpenDatabase(sStrategyPath, False, True)
        Try
            dLastTrainedLongs = #1/1/1900#
            dLastTrainedShorts = #1/1/1900#

            ' CheckKBs reports which sides have knowledge bases and whether expert mode is on.
            moGeneticAlgorithm.CheckKBs(Nothing, New TypeGALookup, Nothing, "", "", 0, bLongStrategy, 0, 0, bShortStrategy, 0, 0, 0)
            moGeneticAlgorithm.CheckKBs(False, False, bExpertMode)
            If bExpertMode = True Then
                dLastDataUpdate = oDB.TableDefs(msUniqueID & "_Data").LastUpdated
            End If

            If bLongStrategy Then
                dLastTrainedLongs = oDB.TableDefs(msUniqueID & "_Info-L").LastUpdated
                ' In expert mode, a newer update to the shared data table moves that side's
                ' trained date forward to it.
                If dLastDataUpdate > dLastTrainedLongs Then
                    dLastTrainedLongs = dLastDataUpdate
                End If
            End If

            If bShortStrategy Then
                dLastTrainedShorts = oDB.TableDefs(msUniqueID & "_Info-S").LastUpdated
                If dLastDataUpdate > dLastTrainedShorts Then
                    dLastTrainedShorts = dLastDataUpdate
                End If
            End If

        Finally
            oDB.Close()
        End Try

    End Sub

    Public Function KBExists(ByRef bSamplesCollected As Boolean, ByRef nCurIterationsLong As Integer, ByRef nCurIterationsShort As Integer) As Boolean

        ' Returns true if the KB exists for both strategies

        Dim bLong As Boolean
        Dim bShort As Boolean

        ' The ByRef outputs are passed straight through to CheckKBs.
        moGeneticAlgorithm.CheckKBs(Nothing, bLong, bShort, bSamplesCollected, Nothing, Nothing, Nothing, nCurIterationsLong, nCurIterationsShort)

        ' True when either side's knowledge base exists.
        Return bLong OrElse bShort

    End Function

    ''' <summary>
    ''' Sets the flag in memory and also saves it under Rerun/Value, so it persists.
    ''' </summary>
    Public Sub SetRerunFlag(ByVal bValue As Boolean)

        ' This function will set the rerun flag to true or false

        moGeneticAlgorithm.ReRun = bValue
        Using oIni As New CIni(msStrategyPath, msUniqueID)
            oIni.SaveData("Rerun", "Value", bValue)
        End Using

    End Sub

    ''' <summary>
    ''' Does nothing when the default setting adjusts itself automatically on the absolute-hit
    ''' metric, so the automatic value is not overwritten.
    ''' </summary>
    Public Sub SetCustomMinHitRate(ByVal nMinHitRate As Integer)

        ' This function will set a custom min hit rate

        If matCannedSettings(enuCannedAccuracy.enuCANDefault).AutomaticAdjustment = True AndAlso matCannedSettings(enuCannedAccuracy.enuCANDefault).AutomaticMetric = enuGALookupType.enuAbsHit Then Return

        matCannedSettings(enuCannedAccuracy.enuCANDefault).MinHitRate = nMinHitRate
        Using oIni As New CIni(msStrategyPath, msUniqueID)
            ' The updated default setting is saved under Filters before the rules are rebuilt.
            SaveFilter(matCannedSettings(enuCannedAccuracy.enuCANDefault), oIni, "Filters")
        End Using

        ' Rules are regenerated so the new minimum hit rate takes effect at once.
        GetRules(Nothing)

    End Sub

    Public Function GetSystemsUsedInInputs() As List(Of String)

        Dim sSystem As String
        Dim colSystems As New List(Of String)

        ' Collects the Measurement value of every gene row whose Type is signal or neural network.
        ' Rows keep table order, and duplicates are not removed.
        For i As Integer = 0 To mdtGAGenes.Rows.Count - 1
            sSystem = CStr(mdtGAGenes.Rows(i).Item("Measurement"))
            If CInt(mdtGAGenes.Rows(i).Item("Type")) = enuAIMeasurementType.enuAISignal OrElse CInt(mdtGAGenes.Rows(i).Item("Type")) = enuAIMeasurementType.enuAINeuralNetwork Then
                colSystems.Add(sSystem)
            End If
        Next i


        Return colSystems
    End Function

#End Region

#Region " Version Conversion "
    ''' <summary>
    ''' Upgrades run as a chain of separate If blocks, not ElseIf, so a strategy at any older
    ''' version passes through every later step in one call. A version that matches no step,
    ''' including the newest, is left unchanged.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection)

        Dim sCurrentVersion As String

        ' Update Version
        UpdateVersion(oIni)

        sCurrentVersion = oIni.LoadData("General", "StrategyVersion", "")
        ' Comparisons ignore case. Each step saves the new version right after its conversion, so
        ' if a later step fails, the next call resumes from the last completed step.
        If String.Compare(sCurrentVersion, "2004 R1", True) = 0 Then
            ConvertFrom2004R1to2004R2(oConn)

            sCurrentVersion = "2004 R2"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2004 R2", True) = 0 Then
            ConvertFrom2004R2to2004R5(oConn)

            sCurrentVersion = "2004 R5"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2004 R5", True) = 0 Then
            ConvertFrom2004R5to2005R1(oConn)

            sCurrentVersion = "2005 R1"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2005 R1", True) = 0 Then
            ConvertFrom2005R1to2005R2(oConn, oIni)

            sCurrentVersion = "2005 R2"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2005 R2", True) = 0 Then
            ConvertFrom2005R2to2005R2E(oConn)

            sCurrentVersion = "2005 R2E"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2005 R2E", True) = 0 Then
            ConvertFrom2005R2Eto2005R3(oConn)

            sCurrentVersion = "2005 R3"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2005 R3", True) = 0 Then
            ConvertFrom2005R3to2006R1(oConn, oIni)

            sCurrentVersion = "2006 R1"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2006 R1", True) = 0 Then
            ConvertFrom2006R1to2006R2E(oConn)

            sCurrentVersion = "2006 R2E"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2006 R2E", True) = 0 Then
            ConvertFrom2006R2Eto2006R5C(oConn)

            sCurrentVersion = "2006 R5C"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2006 R5C", True) = 0 Then
            ConvertFrom2007R3Ato2008R2C(oConn)

            sCurrentVersion = "2008 R2C"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2008 R2C", True) = 0 Then
            modAIUtils.ConvertTo2011R3G(oConn, msUniqueID & GENES_TABLE)

            sCurrentVersion = "2011 R3G"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2011 R3G", True) = 0 Then
            modAIUtils.ConvertTo2016R3G(oConn, msUniqueID)

            sCurrentVersion = "2016 R3G"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2016 R3G", True) = 0 Then
            modAIUtils.ConvertTo2016R3H(oConn, msUniqueID)

            sCurrentVersion = "2016 R3H"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2016 R3H", True) = 0 Then
            modAIUtils.ConvertTo2016R3I(oConn, msUniqueID)

            sCurrentVersion = "2016 R3I"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2016 R3I", True) = 0 Then
            modAIUtils.ConvertTo2016R3I2(oConn, msUniqueID)

            sCurrentVersion = "2016 R3I2"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2016 R3I2", True) = 0 Then
            modAIUtils.ConvertTo2016R3J(oConn, msUniqueID)

            sCurrentVersion = "2016 R3J"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2016 R3J", True) = 0 Then
            modAIUtils.ConvertTo2019R2E(oConn, msUniqueID)

            sCurrentVersion = "2019 R2E"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2019 R2E", True) = 0 Then
            modAIUtils.ConvertTo2019R2H(oConn, msUniqueID)

            sCurrentVersion = "2019 R2H"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2019 R2H", True) = 0 Then
            modAIUtils.ConvertTo2019R2I(oConn, msUniqueID)

            sCurrentVersion = "2019 R2I"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2019 R2I", True) = 0 Then
            modAIUtils.ConvertTo2019R2J(oConn, msUniqueID)

            sCurrentVersion = "2019 R2J"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2019 R2J", True) = 0 Then
            modAIUtils.ConvertTo2019R2K(oConn, msUniqueID)

            sCurrentVersion = "2019 R2K"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

        If String.Compare(sCurrentVersion, "2019 R2K", True) = 0 Then
            modAIUtils.ConvertTo2019R2P(oConn, msUniqueID)

            sCurrentVersion = "2019 R2P"
            oIni.SaveData("General", "StrategyVersion", sCurrentVersion)
        End If

    End Sub

    ''' <summary>
    ''' Splits NumBarsAgo in the chromosome table into NumBarsAgo1 (set to 0) and NumBarsAgo2
    ''' (holding the old values), then drops the old column.
    ''' </summary>
    Private Sub ConvertFrom2004R1to2004R2(ByVal oConn As CADOConnection)

        Dim sTable As String


        sTable = msUniqueID & "_Chromosome"

        ' Add 2 fields NumBarsAgo1 and NumBarsAgo2.  Populate both 
        ' - 1 default to 0
        ' - 2 default to the old values from NumBarsAgo

        If oConn.FieldExists(sTable, "NumBarsAgo1") = True Then
            ' If it already exists, then we already converted it.
            modOTError.Log("ConvertFrom2004R1to2004R2: field NumBarsAgo1 already exists in " & sTable)
            ' An existing NumBarsAgo1 is taken to mean the table is already converted, so nothing
            ' is changed.
            Return
        End If

        ' Add the field to the DB
        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [NumBarsAgo1] TEXT(255) NOT NULL")

        ' Set the default values
        oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [NumBarsAgo1] = 0")


        ' Check to see if the second field exists
        If oConn.FieldExists(sTable, "NumBarsAgo2") = True Then
            ' If it already exists, then we already converted it.
            modOTError.Log("ConvertFrom2004R1to2004R2: field NumBarsAgo2 already exists in " & sTable)
            ' If only NumBarsAgo2 already exists, the method stops before copying or dropping, and
            ' NumBarsAgo stays in place.
            Return
        End If

        ' Add the second field to the DB
        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [NumBarsAgo2] TEXT(255) NOT NULL")

        ' Set the second field to the old value
        oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [NumBarsAgo2] = [NumBarsAgo]")

        ' Delete the old field
        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [NumBarsAgo]")


    End Sub

#End Region

End Class
