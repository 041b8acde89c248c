Imports System.Threading.Thread
Imports CallaRo


Partial Public Class CEquity
    Implements IDisposable, IDPCache

#Region " Optimization of the CITSMarketState's parameters and selected strategies "


    ''' <summary>
    ''' Recursive sweep over every combination of parameter values. nParNum starts at the highest
    ''' index and counts down, so that parameter is the outermost loop and index 0 varies fastest.
    ''' The call with nParNum below zero runs one simulation with the vector gathered in afCur.
    ''' afCur is filled in place and shared by all levels, and nCurIter is passed ByRef so the count
    ''' carries across levels.
    ''' </summary>
    Private Function OptimizeExhaustive(ByVal oDPManager As IOTDPMgr, _
                                        ByVal oSignalWatch As IOTSignalWatch, _
                                        ByVal colDPs As SortedList(Of String, CNSDPBase), _
                                        ByVal oMethod As CITSMethod, _
                                        ByVal oMarketState As CITSMarketState, _
                                        ByVal oParameters As CEquityParameters, _
                                        ByVal adSimDates() As Date, _
                                        ByVal atEquityOrders() As CEquityOrder, _
                                        ByVal dOptimalF As Double, _
                                        ByVal abOptimize() As Boolean, _
                                        ByVal afMin() As Single, _
                                        ByVal afMax() As Single, _
                                        ByVal afInc() As Single, _
                                        ByVal afDef() As Single, _
                                        ByVal afCur() As Single, _
                                        ByVal afOpt() As Single, _
                                        ByVal nNumParams As Integer, _
                                        ByVal nParNum As Integer, _
                                        ByRef nCurIter As Integer, _
                                        ByVal nTotalIterations As Integer, _
                                        ByVal oListArgs As SortedList, _
                                        ByVal delOptimizator As _OptimizeDelegate, _
                                        ByVal bOptimize As Boolean, _
                                        ByVal bAnyOptimizations As Boolean, _
                                        ByVal oResultsFile As IO.StreamWriter, _
                                        ByVal oLogFile As IO.StreamWriter, _
                                        ByRef oBestEquity As CEquityRunDetails, _
                                        ByRef oBestStats As CEquityStatistics) As Boolean
        Dim f As Single
        Dim i As Integer
        Dim bRes As Boolean

        If nParNum < 0 Then
            ' ...do the test and quit...
            Dim sPars As String = ""
            If Me.mtsOptimize.TraceVerbose Then
                ' The below debugging code adds a post-fix of the parameter values to each line in the log file.
                For i = 0 To nNumParams - 1
                    sPars = sPars & afCur(i) & ","
                Next i
                If nNumParams > 0 Then sPars = sPars.Remove(sPars.Length - 1, 1)
            End If
            ' The delegate gets the complete vector in afCur. A False skips only this vector:
            ' levels that step a parameter combine results with Or and keep looping, while fixed
            ' and zero-increment levels pass it up as is.
            If Not delOptimizator.Invoke(oListArgs, afCur) Then
                Return False
            Else
                If bOptimize AndAlso Not Me.mtsOptimize.TraceVerbose Then
                    For i = 0 To nNumParams - 1
                        sPars = sPars & afCur(i) & ","
                    Next i
                    If nNumParams > 0 Then sPars = sPars.Remove(sPars.Length - 1, 1)
                End If
                Dim oPrevBest As CEquityRunDetails = oBestEquity
                If Not RunMarketStateExhaustive(oDPManager, oSignalWatch, colDPs, oMethod, oMarketState, oParameters, nCurIter, nTotalIterations, adSimDates, atEquityOrders, dOptimalF, bOptimize, bAnyOptimizations, sPars, oResultsFile, oLogFile, Nothing, Nothing, oBestEquity, oBestStats) Then Return False

                For i = 0 To oMarketState.NumParameters - 1
                    ' Save these parameters in the CMethod.
                    If oMarketState.ParameterOptimize(i) AndAlso oBestEquity IsNot oPrevBest Then oMarketState.ParameterOptimizedValue(i) = oMarketState.ParameterValue(i)
                Next i

                Return True
            End If
        Else
            ' A parameter that is not optimized is pinned to its default and adds no loop level.
            If Not abOptimize(nParNum) Then
                afCur(nParNum) = afDef(nParNum)
                Return OptimizeExhaustive(oDPManager, oSignalWatch, colDPs, oMethod, oMarketState, oParameters, adSimDates, atEquityOrders, dOptimalF, abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams, nParNum - 1, nCurIter, nTotalIterations, oListArgs, delOptimizator, bOptimize, bAnyOptimizations, oResultsFile, oLogFile, oBestEquity, oBestStats)
            Else
                ' A zero increment runs only the min value and skips the range check below.
                If afInc(nParNum) = 0 Then
                    afCur(nParNum) = afMin(nParNum)
                    bRes = OptimizeExhaustive(oDPManager, oSignalWatch, colDPs, oMethod, oMarketState, oParameters, adSimDates, atEquityOrders, dOptimalF, abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams, nParNum - 1, nCurIter, nTotalIterations, oListArgs, delOptimizator, bOptimize, bAnyOptimizations, oResultsFile, oLogFile, oBestEquity, oBestStats)
                Else
                    ' The product is positive only when the increment points from min toward max.
                    ' For example, min 10, max 5, inc 1 gives -5 and this level returns False
                    ' without running anything; equal min and max also return False here.
                    If (afMax(nParNum) - afMin(nParNum)) * afInc(nParNum) <= 0 Then Return False
                    f = afMin(nParNum)
                    ' The end test is relative to the max so the max itself is still run despite
                    ' Single rounding in f += afInc. With min 1, max 2 and inc 0.1, f can reach
                    ' 2.0000002, and (2.0000002 - 2) / 2 is about 1E-7, below 0.0001. The division
                    ' needs a non-zero max.
                    Do While ((f - afMax(nParNum)) / afMax(nParNum) < 0.0001)
                        afCur(nParNum) = f
                        ' Or, not OrElse, so the recursive call still runs for every remaining
                        ' value after bRes becomes True. With OrElse the rest of this parameter's
                        ' range would be skipped. bRes starts as False, so the result is True when
                        ' at least one value's subtree returned True.
                        bRes = bRes Or OptimizeExhaustive(oDPManager, oSignalWatch, colDPs, oMethod, oMarketState, oParameters, adSimDates, atEquityOrders, dOptimalF, abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams, nParNum - 1, nCurIter, nTotalIterations, oListArgs, delOptimizator, bOptimize, bAnyOptimizations, oResultsFile, oLogFile, oBestEquity, oBestStats)

                        f += afInc(nParNum)
                    Loop
                End If

                Return bRes
            End If
        End If
    End Function

    ''' <summary>
    ''' Walks the parameters with the same branches, range guard and 0.0001 end tolerance as
    ''' OptimizeExhaustive. Any change to the stepping there has to be made here too or the totals
    ''' drift apart. afCur is overwritten as a side effect.
    ''' </summary>
    Private Sub GetNumIterationsExhaustive(ByVal abOptimize() As Boolean, _
                                           ByVal afMin() As Single, _
                                           ByVal afMax() As Single, _
                                           ByVal afInc() As Single, _
                                           ByVal afDef() As Single, _
                                           ByVal afCur() As Single, _
                                           ByVal afOpt() As Single, _
                                           ByVal nNumParams As Integer, _
                                           ByVal nParNum As Integer, _
                                           ByRef nNumIterations As Integer)
        Dim f As Single

        If nParNum < 0 Then
            nNumIterations += 1
            Exit Sub
        End If

        If Not abOptimize(nParNum) Then
            afCur(nParNum) = afDef(nParNum)
            GetNumIterationsExhaustive(abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams, nParNum - 1, nNumIterations)
        ElseIf afInc(nParNum) = 0 Then
            afCur(nParNum) = afMin(nParNum)
            GetNumIterationsExhaustive(abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams, nParNum - 1, nNumIterations)
        Else
            ' An invalid range adds nothing, and the parameters below this one are not visited for
            ' it.
            If (afMax(nParNum) - afMin(nParNum)) * afInc(nParNum) <= 0 Then Exit Sub
            f = afMin(nParNum)
            Do While ((f - afMax(nParNum)) / afMax(nParNum) < 0.0001)
                afCur(nParNum) = f
                GetNumIterationsExhaustive(abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams, nParNum - 1, nNumIterations)
                ' The count grows only at the call below the last level, once for each complete
                ' vector. With 3 values for the outer and 4 for the inner parameter the total is
                ' 3 × 4 = 12. Fixed and zero-increment parameters add
                ' nothing.
                f += afInc(nParNum)
            Loop
        End If
    End Sub

    ' Optimizes a CITSMarketState's Parameters by applying the specified min, max, and increment values
    ' for each market parameter to be optimized.
    Private Function OptimizeMarketStateIncremental(ByVal oMethod As CITSMethod, _
                                                    ByVal oMarketState As CITSMarketState, _
                                                    ByVal oDPManager As IOTDPMgr, _
                                                    ByVal oSignalWatch As IOTSignalWatch, _
                                                    ByVal colDPs As SortedList(Of String, CNSDPBase), _
                                                    ByVal oParameters As CEquityParameters, _
                                                    ByVal adSimDates() As Date, _
                                                    ByVal aoEquityOrders() As CEquityOrder, _
                                                    ByVal dOptimalF As Double, _
                                                    ByVal bAnyOptimizations As Boolean, _
                                                    ByVal oResultsFile As IO.StreamWriter, _
                                                    ByVal oLogFile As IO.StreamWriter) As Boolean
        Dim i As Integer
        Dim nNumIterationsTotal As Integer = 0
        Dim nNumIteration As Integer = 0
        Dim oBestRun As CEquityRunDetails = Nothing
        Dim sBestSuccess As CEquityStatistics
        Dim sThisSuccess As CEquityStatistics
        Dim oThisRun As CEquityRunDetails

        ' Record the fact that we did not find an optimal value of an indicator.
        Dim bIndicatorOptimized As Boolean = False

        Dim fParamValue As Single
        Dim fEndValue As Single
        Dim fIncValue As Single
        Dim bIncPositive As Boolean

        ' Take in the default values of the the market state.
        ' Tally up the total number of iterations (with respect to a method's
        ' optimizable but not fixed parameters) that we'll have to process
        ' in order to measure the total progress.  This would be the same as knowing
        ' the total number of calls to ProcessDurationMinor.Add().  I decided not to
        ' do that since you can get that info by looking at the Events Log.
        For i = 0 To oMarketState.NumParameters - 1
            If oMarketState.ParameterOptimize(i) Then
                fParamValue = oMarketState.ParameterMinValue(i)
                fEndValue = oMarketState.ParameterMaxValue(i)
                fIncValue = oMarketState.ParameterIncValue(i)
                ' A zero increment counts as upward; a negative one steps downward, so the loop
                ' then runs only when min is at or above max.
                bIncPositive = (fIncValue >= 0)

                ' Example: min 10, max 20, inc 5 runs 10, 15 and 20, adding 3 to the total.
                Do While (bIncPositive AndAlso (fParamValue <= fEndValue)) OrElse (Not bIncPositive AndAlso (fParamValue >= fEndValue))
                    nNumIterationsTotal += 1
                    fParamValue += fIncValue
                    If fIncValue = 0 Then Exit Do
                Loop
            End If
        Next i

        ' Now optimize each parameter one at a time.
        For i = 0 To oMarketState.NumParameters - 1
            If Not oMarketState.ParameterOptimize(i) Then
                Continue For
            End If

            ' By setting the following to Nothing, we avoid trying to optimize the market
            ' state if the optimization is canceled.
            oBestRun = Nothing

            ' Each parameter is scanned on its own; the others keep whatever ParameterValue they
            ' currently hold.
            fParamValue = oMarketState.ParameterMinValue(i)
            fEndValue = oMarketState.ParameterMaxValue(i)
            fIncValue = oMarketState.ParameterIncValue(i)
            bIncPositive = (fIncValue >= 0)

            ' This condition must stay identical to the one in the counting loop above, or the "%5
            ' of %6" progress text no longer ends at the total. Values are accumulated rather than
            ' computed as min plus a multiple of inc, and compared without tolerance, so rounding
            ' can leave the last step just past the max and skip it.
            Do While (bIncPositive AndAlso (fParamValue <= fEndValue)) OrElse (Not bIncPositive AndAlso (fParamValue >= fEndValue))
                nNumIteration += 1
                goProcess.ProcessMajor = TL("Running '%1-%2' with %3=%4 (%5 of %6)...", _
                                            oMethod.Name, _
                                            oMarketState.Name, _
                                            oMarketState.ParameterName(i), _
                                            fParamValue, _
                                            nNumIteration, _
                                            nNumIterationsTotal)
                ' Locked only after the message is set, so that text stays on screen during the
                ' run. The Finally unlocks it even when RunMethod throws or the loop exits on
                ' cancel.
                goProcess.LockProcessMajor = True
                Try
                    ' Copy the current value of the parameter from the CEquity's CMethod parameter list
                    ' to the current function.
                    oMarketState.ParameterValue(i) = fParamValue

                    ' Run this simulation with the current parameters.
                    oThisRun = RunMethod(oMethod, _
                                         oMarketState, _
                                         oDPManager, _
                                         oSignalWatch, _
                                         colDPs, _
                                         oParameters, _
                                         adSimDates, _
                                         aoEquityOrders, _
                                         mcolEquityOrdersBytradeID, _
                                         dOptimalF, _
                                         True, _
                                         bAnyOptimizations, _
                                         String.Empty, _
                                         False, _
                                         False, _
                                         oResultsFile, _
                                         oLogFile, _
                                         Nothing, _
                                         Nothing, _
                                         sThisSuccess)

                    ' Make a note of the variation of the equity with the current parameters.
                    If goProcess.ProcessIsCanceled Then Exit Do

                    ' The first run that meets the constraints becomes the baseline for this
                    ' parameter and already counts as optimized. Runs before it are ignored, so if
                    ' none meets them the parameter's optimized value stays unchanged.
                    If oBestRun Is Nothing Then
                        ' Only set the initial market state if it met the equity's constraints.
                        If oThisRun.bConstraintsMet Then
                            oBestRun = oThisRun
                            sBestSuccess = sThisSuccess

                            oMarketState.ParameterOptimizedValue(i) = fParamValue

                            bIndicatorOptimized = True
                        End If
                    ElseIf BetterResults(oParameters.nOptimizationGoal, _
                                         oThisRun, _
                                         sThisSuccess, _
                                         oBestRun, _
                                         sBestSuccess) Then
                        ' In the first iteration there may have been no currently best values.
                        ' Therefore we'll make the best values currently found to the first
                        ' response that is obtained.
                        oBestRun = oThisRun
                        sBestSuccess = sThisSuccess

                        oMarketState.ParameterOptimizedValue(i) = fParamValue

                        bIndicatorOptimized = True
                    End If

                    If goProcess.ProcessIsCanceled Then Exit Do
                Finally
                    goProcess.LockProcessMajor = False
                End Try

                fParamValue += fIncValue
                If fIncValue = 0 Then Exit Do
            Loop

            ' ParameterValue(i) is set to the best value found, when there is one, so later
            ' parameters are scanned with that value in place.
            If oBestRun IsNot Nothing Then oMarketState.ParameterValue(i) = oMarketState.ParameterOptimizedValue(i)
            If goProcess.ProcessIsCanceled Then Exit For
        Next i

        ' True when at least one parameter got an optimized value, including when the scan was
        ' canceled after that.
        Return bIndicatorOptimized
    End Function

    ' Performs a maximum of [2 * Log2(m_oMarketState.BisectionNumDivisions)] + 4 calls to
    ' RunMethod() for each parameter.
    Private Function OptimizeMarketStateBinary(ByVal oMethod As CITSMethod, _
                                               ByVal oMarketState As CITSMarketState, _
                                               ByVal oDPManager As IOTDPMgr, _
                                               ByVal oSignalWatch As IOTSignalWatch, _
                                               ByVal colDPs As SortedList(Of String, CNSDPBase), _
                                               ByVal oParameters As CEquityParameters, _
                                               ByVal adSimDates() As Date, _
                                               ByVal aoEquityOrders() As CEquityOrder, _
                                               ByVal dOptimalF As Double, _
                                               ByVal bAnyOptimizations As Boolean, _
                                               ByVal oResultsFile As IO.StreamWriter, _
                                               ByVal oLogFile As IO.StreamWriter) As Boolean
        Dim i As Integer
        Dim oMinRun As CEquityRunDetails
        Dim oDefRun As CEquityRunDetails
        Dim oMaxRun As CEquityRunDetails
        Dim sMinSuccess As CEquityStatistics
        Dim sDefSuccess As CEquityStatistics
        Dim sMaxSuccess As CEquityStatistics
        Dim fBestValue As Single

        ' Accelarate the optimization by tacking on a binary search for some
        ' of the parameters.
        ' NOTE:  This binary search works on the basis that price data,
        ' treated with the same heuristic function (tree) of codified market attitude,
        ' looks similar when replaying it on left to right or right to left.
        ' But let's leave this part out for now and let the binary search just act
        ' on the currently set up optimal value of the parameters.
        For i = 0 To oMarketState.NumParameters - 1
            ' Parameters are tuned in index order. Each one is simulated with the others at their
            ' current ParameterValue, so a value set here for one parameter is in place for the
            ' next.
            If Not oMarketState.ParameterOptimize(i) Then Continue For

            ' The binary search technique finds an optimum value of each indicator
            ' within the context of the other indicators set at their default values (for now).

            ' Let's put out the corresponding messages in the Process class,
            ' but then turn out the progress bar so we don't get much flickering
            ' of the screen.
            goProcess.ProcessMajor = TL("Running '%1-%2' with MIN value %3=%4...", _
                                        oMethod.Name, _
                                        oMarketState.Name, _
                                        oMarketState.ParameterName(i), _
                                        oMarketState.ParameterMinValue(i))

            ' By turning on this flag we avoid refreshing the progress bar on the screen.
            ' We'll turn it back off when we exit this loop.
            goProcess.LockProcessMajor = True
            Try
                ' Up to three runs per parameter: min, max and, unless it equals an extreme, the
                ' fixed value.
                oMarketState.ParameterValue(i) = oMarketState.ParameterMinValue(i)

                ' Run this simulation with the currently set optimal parameter values.
                oMinRun = RunMethod(oMethod, _
                                    oMarketState, _
                                    oDPManager, _
                                    oSignalWatch, _
                                    colDPs, _
                                    oParameters, _
                                    adSimDates, _
                                    aoEquityOrders, _
                                    mcolEquityOrdersBytradeID, _
                                    dOptimalF, _
                                    True, _
                                    bAnyOptimizations, _
                                    String.Empty, _
                                    False, _
                                    False, _
                                    oResultsFile, _
                                    oLogFile, _
                                    Nothing, _
                                    Nothing, _
                                    sMinSuccess)
            Finally
                goProcess.LockProcessMajor = False
            End Try

            goProcess.LockProcessMajor = True
            Try
                goProcess.ProcessMajor = TL("Running '%1-%2' with MAX value %3=%4...", _
                                            oMethod.Name, _
                                            oMarketState.Name, _
                                            oMarketState.ParameterName(i), _
                                            oMarketState.ParameterMaxValue(i))

                ' Run this simulation with the currently set optimal parameter value.
                oMarketState.ParameterValue(i) = oMarketState.ParameterMaxValue(i)

                oMaxRun = RunMethod(oMethod, _
                                    oMarketState, _
                                    oDPManager, _
                                    oSignalWatch, _
                                    colDPs, _
                                    oParameters, _
                                    adSimDates, _
                                    aoEquityOrders, _
                                    mcolEquityOrdersBytradeID, _
                                    dOptimalF, _
                                    True, _
                                    bAnyOptimizations, _
                                    String.Empty, _
                                    False, _
                                    False, _
                                    oResultsFile, _
                                    oLogFile, _
                                    Nothing, _
                                    Nothing, _
                                    sMaxSuccess)
            Finally
                goProcess.LockProcessMajor = False
            End Try

            ' Have compared both MIN and MAX values with the default values,
            ' but have still not found the optimal value of this parameter yet.
            ' The above logic is a precursor to a binary search algorithm
            ' that attempts to find the global optimal value of the parameter
            ' in the fewest number of calls to BacktestEquity.BacktestMethod().

            ' I am interested in the default "optimal" value that will NOT be recorded
            ' as being optimal unless it happens to coincide with the optimal value
            ' of the parameter after running the binary search.
            If oMarketState.ParameterFixedValue(i) = oMarketState.ParameterMinValue(i) Then
                ' The fixed value equals an extreme, so that extreme's run is reused and no third
                ' simulation is made.
                oDefRun = oMinRun
                sDefSuccess = sMinSuccess
            ElseIf oMarketState.ParameterFixedValue(i) = oMarketState.ParameterMaxValue(i) Then
                oDefRun = oMaxRun
                sDefSuccess = sMaxSuccess
            Else
                ' We only need to run the Default run if its value lies at some distance
                ' from either extreme.
                goProcess.LockProcessMajor = True
                Try
                    goProcess.ProcessMajor = TL("Running '%1-%2' with default value %3=%4...", _
                                                oMethod.Name, _
                                                oMarketState.Name, _
                                                oMarketState.ParameterName(i), _
                                                oMarketState.ParameterFixedValue(i))

                    ' Run this simulation with the currently set optimal parameter value.
                    oMarketState.ParameterValue(i) = oMarketState.ParameterFixedValue(i)

                    oDefRun = RunMethod(oMethod, _
                                        oMarketState, _
                                        oDPManager, _
                                        oSignalWatch, _
                                        colDPs, _
                                        oParameters, _
                                        adSimDates, _
                                        aoEquityOrders, _
                                        mcolEquityOrdersBytradeID, _
                                        dOptimalF, _
                                        True, _
                                        bAnyOptimizations, _
                                        String.Empty, _
                                        False, _
                                        False, _
                                        oResultsFile, _
                                        oLogFile, _
                                        Nothing, _
                                        Nothing, _
                                        sDefSuccess)
                Finally
                    goProcess.LockProcessMajor = False
                End Try
            End If

            ' Based on whether the MethodState achieved higher or lower equity value when the
            ' parameter is set to either min or max, conduct a binary search on the parameter.
            If BetterResults(oParameters.nOptimizationGoal, oDefRun, sDefSuccess, oMinRun, sMinSuccess) AndAlso BetterResults(oParameters.nOptimizationGoal, oDefRun, sDefSuccess, oMaxRun, sMaxSuccess) Then
                ' Performance decreases when either extreme value is moved in the direction
                ' of the default value.
                oMarketState.ParameterValue(i) = oMarketState.ParameterFixedValue(i)
                ' The fixed value beat both extremes: it is kept as current and optimized value
                ' and no search is made.
                oMarketState.ParameterOptimizedValue(i) = oMarketState.ParameterFixedValue(i)
            ElseIf BetterResults(oParameters.nOptimizationGoal, oMinRun, sMinSuccess, oDefRun, sDefSuccess) AndAlso BetterResults(oParameters.nOptimizationGoal, oDefRun, sDefSuccess, oMaxRun, sMaxSuccess) Then
                ' Performance increases when min value decreases in the direction
                ' of the default value (or default value is still better than max).
                If MarketStateBinarySearch(oMethod, _
                                           oMarketState, _
                                           i, _
                                           oMarketState.ParameterIncValue(i), _
                                           oMarketState.ParameterMinValue(i), _
                                           oMinRun, _
                                           sMinSuccess, _
                                           oMarketState.ParameterFixedValue(i), _
                                           oDefRun, _
                                           sDefSuccess, _
                                           oDPManager, _
                                           oSignalWatch, _
                                           colDPs, _
                                           oParameters, _
                                           adSimDates, _
                                           aoEquityOrders, _
                                           dOptimalF, _
                                           oResultsFile, _
                                           oLogFile, _
                                           fBestValue) Then
                    ' Only a True search result is applied. On False both values are left as they
                    ' are, so ParameterValue(i) holds whatever value was simulated last.
                    oMarketState.ParameterValue(i) = fBestValue
                    oMarketState.ParameterOptimizedValue(i) = fBestValue
                End If
            ElseIf BetterResults(oParameters.nOptimizationGoal, oMaxRun, sMaxSuccess, oDefRun, sDefSuccess) AndAlso BetterResults(oParameters.nOptimizationGoal, oDefRun, sDefSuccess, oMinRun, sMinSuccess) Then
                ' Performance increases when max value decreases in the direction
                ' of the default value (or default value is still better than min).
                If MarketStateBinarySearch(oMethod, _
                                           oMarketState, _
                                           i, _
                                           oMarketState.ParameterIncValue(i), _
                                           oMarketState.ParameterFixedValue(i), _
                                           oDefRun, _
                                           sDefSuccess, _
                                           oMarketState.ParameterMaxValue(i), _
                                           oMaxRun, _
                                           sMaxSuccess, _
                                           oDPManager, _
                                           oSignalWatch, _
                                           colDPs, _
                                           oParameters, _
                                           adSimDates, _
                                           aoEquityOrders, _
                                           dOptimalF, _
                                           oResultsFile, _
                                           oLogFile, _
                                           fBestValue) Then
                    oMarketState.ParameterValue(i) = fBestValue
                    oMarketState.ParameterOptimizedValue(i) = fBestValue
                End If
            Else
                ' Have to run a binary search on the side that gives the higher performance.
                ' If they both give the same values then we could just as well pick either
                ' one - so take max continues to work on the correct assumption.
                If BetterResults(oParameters.nOptimizationGoal, oMaxRun, sMaxSuccess, oMinRun, sMinSuccess) Then
                    ' Max beat min: search between the fixed value and the max, passing the runs
                    ' already made so neither end is simulated again.
                    If MarketStateBinarySearch(oMethod, _
                                               oMarketState, _
                                               i, _
                                               oMarketState.ParameterIncValue(i), _
                                               oMarketState.ParameterFixedValue(i), _
                                               oDefRun, _
                                               sDefSuccess, _
                                               oMarketState.ParameterMaxValue(i), _
                                               oMaxRun, _
                                               sMaxSuccess, _
                                               oDPManager, _
                                               oSignalWatch, _
                                               colDPs, _
                                               oParameters, _
                                               adSimDates, _
                                               aoEquityOrders, _
                                               dOptimalF, _
                                               oResultsFile, _
                                               oLogFile, _
                                               fBestValue) Then
                        oMarketState.ParameterValue(i) = fBestValue
                        oMarketState.ParameterOptimizedValue(i) = fBestValue
                    End If
                Else
                    ' Reached whenever BetterResults does not rank the max above the min; the
                    ' search then covers the min up to the fixed value.
                    If MarketStateBinarySearch(oMethod, _
                                               oMarketState, _
                                               i, _
                                               oMarketState.ParameterIncValue(i), _
                                               oMarketState.ParameterMinValue(i), _
                                               oMinRun, _
                                               sMinSuccess, _
                                               oMarketState.ParameterFixedValue(i), _
                                               oDefRun, _
                                               sDefSuccess, _
                                               oDPManager, _
                                               oSignalWatch, _
                                               colDPs, _
                                               oParameters, _
                                               adSimDates, _
                                               aoEquityOrders, _
                                               dOptimalF, _
                                               oResultsFile, _
                                               oLogFile, _
                                               fBestValue) Then
                        oMarketState.ParameterValue(i) = fBestValue
                        oMarketState.ParameterOptimizedValue(i) = fBestValue
                    End If
                End If
            End If
        Next i

        ' Return whether or not we found an optimal value of this indicator.
        Return True
    End Function

    ''' <summary>
    ''' Narrows [fMin, fMax] for one parameter. An end whose run is passed as Nothing is simulated
    ''' here; ends with a run are reused, so each level below the first costs one new simulation.
    ''' fParamValue receives the better end before recursing, but the caller uses it only when True
    ''' comes back, and a deeper level's result is returned as is.
    ''' </summary>
    Private Function MarketStateBinarySearch(ByVal oMethod As CITSMethod, _
                                             ByVal oMarketState As CITSMarketState, _
                                             ByVal nParam As Integer, _
                                             ByVal fInc As Single, _
                                             ByVal fMin As Single, _
                                             ByVal oEquityRunMin As CEquityRunDetails, _
                                             ByVal oStatsMin As CEquityStatistics, _
                                             ByVal fMax As Single, _
                                             ByVal oEquityRunMax As CEquityRunDetails, _
                                             ByVal oStatsMax As CEquityStatistics, _
                                             ByVal oDPManager As IOTDPMgr, _
                                             ByVal oSignalWatch As IOTSignalWatch, _
                                             ByVal colDPs As SortedList(Of String, CNSDPBase), _
                                             ByVal oParameters As CEquityParameters, _
                                             ByVal adSimDates() As Date, _
                                             ByVal aoEquityOrders() As CEquityOrder, _
                                             ByVal dOptimalF As Double, _
                                             ByVal oResultsFile As IO.StreamWriter, _
                                             ByVal oLogFile As IO.StreamWriter, _
                                             ByRef fParamValue As Single) As Boolean
        ' There is a maximum of [2 * Log2(m_oMarketState.BisectionNumDivisions)] + 4 calls to
        ' RunMethod() per indicator.

        Dim fDelta As Double

        ' Stops when the interval is narrower than one increment or empty. For example, fMin 10,
        ' fMax 14, fInc 5 gives a width of 4 and stops. At the first level, where both runs are
        ' passed in, this returns False; below it, True keeps the end chosen by the level above.
        If (Math.Abs(fMax - fMin) < fInc) OrElse (fMin >= fMax) Then
            Return (oEquityRunMin Is Nothing) OrElse (oEquityRunMax Is Nothing)
        End If

        ' Each cancel check comes before a simulation and returns False, so the caller keeps no
        ' value from a canceled search.
        If goProcess.ProcessIsCanceled Then
            Return False
        End If

        ' The parameter is set before the run because the market state is what RunMethod receives.
        If oEquityRunMin Is Nothing Then
            oMarketState.ParameterValue(nParam) = fMin

            goProcess.ProcessMajor = TL("Running '%1-%2' with %3=%4...", oMethod.Name, oMarketState.Name, oMarketState.ParameterName(nParam), oMarketState.ParameterValue(nParam))

            oEquityRunMin = RunMethod(oMethod, _
                                      oMarketState, _
                                      oDPManager, _
                                      oSignalWatch, _
                                      colDPs, _
                                      oParameters, _
                                      adSimDates, _
                                      aoEquityOrders, _
                                      mcolEquityOrdersBytradeID, _
                                      dOptimalF, _
                                      True, _
                                      True, _
                                      String.Empty, _
                                      False, _
                                      False, _
                                      oResultsFile, _
                                      oLogFile, _
                                      Nothing, _
                                      Nothing, _
                                      oStatsMin)
        End If

        If goProcess.ProcessIsCanceled Then
            Return False
        End If

        If oEquityRunMax Is Nothing Then
            oMarketState.ParameterValue(nParam) = fMax

            goProcess.ProcessMajor = TL("Running '%1-%2' with %3=%4...", oMethod.Name, oMarketState.Name, oMarketState.ParameterName(nParam), oMarketState.ParameterValue(nParam))

            oEquityRunMax = RunMethod(oMethod, _
                                      oMarketState, _
                                      oDPManager, _
                                      oSignalWatch, _
                                      colDPs, _
                                      oParameters, _
                                      adSimDates, _
                                      aoEquityOrders, _
                                      mcolEquityOrdersBytradeID, _
                                      dOptimalF, _
                                      True, _
                                      True, _
                                      String.Empty, _
                                      False, _
                                      False, _
                                      oResultsFile, _
                                      oLogFile, _
                                      Nothing, _
                                      Nothing, _
                                      oStatsMax)
        End If

        ' Based on whether the MethodState performed better when the
        ' parameter is set to either min or max, conduct a binary search on the parameter.
        If BetterResults(oParameters.nOptimizationGoal, oEquityRunMax, oStatsMax, oEquityRunMin, oStatsMin) Then
            ' Performed better with larger values of the parameter.
            ' Set the return value to be a valid value of the parameter.
            fParamValue = fMax

            ' First see if we can avoid running the Bisection Expansion/ContractionMod indicators any further
            ' if the total equity isn't growing by at least x% for an increase in the indicator's
            ' iteration value from one binary level to the next deeper binary search level.

            ' We'll simply use the current equity value as the performance indicator,
            ' rather than setting up other constraints on the CEquity's and the
            ' CITSMethod's (and CITSMarketState's?) performance..
            fDelta = (oEquityRunMax.dCurrentEquity - oEquityRunMin.dCurrentEquity) / oEquityRunMin.dCurrentEquity

            ' fDelta is the fractional equity gain of the better end over the other. For example,
            ' equity 11000 at the max and 10000 at the min gives 0.1. It is compared directly with
            ' BisectionConvergencePerc: with 0.05 the search continues, with 0.2 it stops and
            ' keeps fMax. fDelta is negative when the goal ranks the lower-equity end better,
            ' which also stops the search. A value of zero or less turns this test off, leaving
            ' only the width check to end the recursion. To continue, the min moves to the
            ' midpoint, e.g. [10, 20] becomes [15, 20] and [0.2, 0.6] becomes [0.4, 0.6], and
            ' the max run is reused.
            If (oMarketState.BisectionConvergencePerc > 0) AndAlso (fDelta < oMarketState.BisectionConvergencePerc) Then
                ' It has either gone into decreased performance, or is not performing that much
                ' more than a simpler (with fewer iterations used in the indicator calculation)
                ' value.
                Return True
            Else
                ' It has performed better with large values of the parameter.
                ' Perform another binary search in the direction of larger values.
                Return MarketStateBinarySearch(oMethod, _
                                               oMarketState, _
                                               nParam, _
                                               fInc, _
                                               fMin + (fMax - fMin) / 2, _
                                               Nothing, _
                                               Nothing, _
                                               fMax, _
                                               oEquityRunMax, _
                                               oStatsMax, _
                                               oDPManager, _
                                               oSignalWatch, _
                                               colDPs, _
                                               oParameters, _
                                               adSimDates, _
                                               aoEquityOrders, _
                                               dOptimalF, _
                                               oResultsFile, _
                                               oLogFile, _
                                               fParamValue)
            End If
        Else
            ' Performed better with smaller values of the parameter.
            ' Set the return value to be a valid value of the parameter.
            fParamValue = fMin

            ' First see if we can avoid running the Bisection Expansion/ContractionMod indicators any further
            ' if the total equity isn't growing by at least x% for an increase in the indicator's
            ' iteration value from one binary level to the next deeper binary search level.
            fDelta = (oEquityRunMin.dCurrentEquity - oEquityRunMax.dCurrentEquity) / oEquityRunMax.dCurrentEquity

            ' Mirror of the upward case: the max moves down to the midpoint, e.g. [10, 20]
            ' becomes [10, 15], and the min run is reused.
            If (oMarketState.BisectionConvergencePerc > 0) AndAlso (fDelta < oMarketState.BisectionConvergencePerc) Then
                ' It has either gone into decreased performance, or is not performing that much
                ' more than a simpler (with fewer iterations used in the indicator calculation)
                ' value.
                Return True
            Else
                ' It has performed better with small values of the parameter.
                ' Perform another binary search in the direction of smaller values.
                Return MarketStateBinarySearch(oMethod, _
                                               oMarketState, _
                                               nParam, _
                                               fInc, _
                                               fMin, _
                                               oEquityRunMin, _
                                               oStatsMin, _
                                               fMax - (fMax - fMin) / 2, _
                                               Nothing, _
                                               Nothing, _
                                               oDPManager, _
                                               oSignalWatch, _
                                               colDPs, _
                                               oParameters, _
                                               adSimDates, _
                                               aoEquityOrders, _
                                               dOptimalF, _
                                               oResultsFile, _
                                               oLogFile, _
                                               fParamValue)
            End If

        End If
    End Function

    ' Runs the method for every combination of the market state's enabled strategies
    ' and keeps the combination that gives the best results.
    Private Function OptimizeMarketStateStrategies_Exhaustive(ByVal oMethod As CITSMethod, _
                                                              ByVal oMarketState As CITSMarketState, _
                                                              ByVal oDPManager As IOTDPMgr, _
                                                              ByVal oSignalWatch As IOTSignalWatch, _
                                                              ByVal colDPs As SortedList(Of String, CNSDPBase), _
                                                              ByVal oParameters As CEquityParameters, _
                                                              ByVal adSimDates() As Date, _
                                                              ByVal aoEquityOrders() As CEquityOrder, _
                                                              ByVal dOptimalF As Double, _
                                                              ByVal bAnyOptimizations As Boolean, _
                                                              ByVal oResultsFile As IO.StreamWriter, _
                                                              ByVal oLogFile As IO.StreamWriter) As Boolean
        Dim oThisRun As CEquityRunDetails
        Dim sThisSuccess As CEquityStatistics
        Dim oBestRun As CEquityRunDetails = Nothing
        Dim sBestSuccess As CEquityStatistics
        Dim bStrategiesOptimized As Boolean = False
        Dim colCombinations As List(Of List(Of String))
        Dim sbStrategies As New System.Text.StringBuilder()
        Dim colBestStrategies As New List(Of CITSMarketState.CStrategyRecord)
        ' With no strategies the upper bound is -1, which declares an empty array.
        Dim aoOriginalStrategies(oMarketState.Strategies.Count - 1) As CITSMarketState.CStrategyRecord
        Dim i As Integer

        ' Keep a copy of the original strategies so they can be restored afterwards.
        oMarketState.Strategies.CopyTo(aoOriginalStrategies)

        ' The Finally always rebuilds Strategies, so an exception or cancel never leaves a trial
        ' combination in the market state.
        Try
            colCombinations = GetAllStringCombinations(oMarketState.EnabledStrategies)

            For Each oStrategy As CITSMarketState.CStrategyRecord In oMarketState.Strategies
                If oStrategy.Enabled AndAlso oStrategy.InProfile Then colBestStrategies.Add(oStrategy)
            Next

            For i = 0 To colCombinations.Count - 1
                ' The market state holds only the combination under test while RunMethod runs.
                oMarketState.Strategies.Clear()
                sbStrategies.Clear()

                For Each sStrategy As String In colCombinations(i)
                    oMarketState.Strategies.Add(New CITSMarketState.CStrategyRecord(sStrategy, True, True))
                    sbStrategies.Append(sStrategy)
                    sbStrategies.Append(",")
                Next
                ' Drops the trailing comma. This assumes every combination has at least one name,
                ' since an empty one would make Length - 1 negative and Remove throw.
                sbStrategies.Remove(sbStrategies.Length - 1, 1)

                goProcess.ProcessMajor = TL("Running '%1-%2' for strategies %3 (%4 of %5)...", _
                                            oMethod.Name, _
                                            oMarketState.Name, _
                                            sbStrategies, _
                                            i + 1, _
                                            colCombinations.Count)
                goProcess.LockProcessMajor = True
                Try
                    ' Run this simulation with the current combination of strategies.
                    oThisRun = RunMethod(oMethod, _
                                         oMarketState, _
                                         oDPManager, _
                                         oSignalWatch, _
                                         colDPs, _
                                         oParameters, _
                                         adSimDates, _
                                         aoEquityOrders, _
                                         mcolEquityOrdersBytradeID, _
                                         dOptimalF, _
                                         False, _
                                         bAnyOptimizations, _
                                         String.Empty, _
                                         False, _
                                         False, _
                                         oResultsFile, _
                                         oLogFile, _
                                         Nothing, _
                                         Nothing, _
                                         sThisSuccess)

                    ' A cancel clears bStrategiesOptimized, so the Finally restores the original
                    ' strategies even if a better combination was already found.
                    If goProcess.ProcessIsCanceled Then
                        bStrategiesOptimized = False
                        Exit For
                    End If

                    ' The baseline sets no flag. The Finally applies a combination only if a later
                    ' one beats the baseline; otherwise the originals come back.
                    If oBestRun Is Nothing Then
                        ' Only set the initial run if it met the equity's constraints.
                        If oThisRun.bConstraintsMet Then
                            oBestRun = oThisRun
                            sBestSuccess = sThisSuccess
                        End If
                    ElseIf BetterResults(oParameters.nOptimizationGoal, _
                                         oThisRun, _
                                         sThisSuccess, _
                                         oBestRun, _
                                         sBestSuccess) Then
                        ' The best list holds the records created for this combination, not the
                        ' originals.
                        colBestStrategies.Clear()
                        For Each oStrategy As CITSMarketState.CStrategyRecord In oMarketState.Strategies
                            colBestStrategies.Add(oStrategy)
                        Next

                        oBestRun = oThisRun
                        sBestSuccess = sThisSuccess
                        bStrategiesOptimized = True
                    End If
                Finally
                    goProcess.LockProcessMajor = False
                End Try
            Next i
        Finally
            oMarketState.Strategies.Clear()
            If bStrategiesOptimized Then
                ' Apply the best strategies and add the remaining ones as disabled.
                For Each oStrategy As CITSMarketState.CStrategyRecord In colBestStrategies
                    oMarketState.Strategies.Add(oStrategy)
                Next
                ' Originals not in the best combination are kept but disabled so the market state
                ' still lists them. Which records count as present depends on how Contains
                ' compares CStrategyRecord, since the best list holds new records.
                For Each oStrategy As CITSMarketState.CStrategyRecord In aoOriginalStrategies
                    If Not oMarketState.Strategies.Contains(oStrategy) Then
                        oStrategy.Enabled = False
                        oMarketState.Strategies.Add(oStrategy)
                    End If
                Next
            Else
                ' Restore the original strategies.
                For Each oStrategy As CITSMarketState.CStrategyRecord In aoOriginalStrategies
                    oMarketState.Strategies.Add(oStrategy)
                Next
            End If
        End Try

        Return bStrategiesOptimized
    End Function

#End Region

End Class
