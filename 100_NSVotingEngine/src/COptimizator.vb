Imports System.Collections.Generic
Imports CallaRo
Imports PelviLix

''' <summary>
''' Tunes strategy parameters by trying value ranges and scoring each trial through the stops block.
''' The shared routines keep no state between calls; the best score so far is carried in a
''' TypeProfitStats passed by reference.
''' </summary>
Class COptimizator
   Private moStrategy As CStrategyBlockBase
   Private moOptimize As INSOptimize

   ''' <summary>
   ''' Applies one trial value to the parameter at nParamIndex and writes the resulting signals into
   ''' anSig. Returning False skips that value without scoring it.
   ''' </summary>
   Delegate Function OptimizeDelegateParamSingle(ByRef anSig() As Integer, ByRef nNumSig As Integer, _
                                                 ByVal oDP As CNSDPBase, _
                                                 ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                                 ByVal oListArgs As SortedList, _
                                                 ByVal nParamIndex As Integer, _
                                                 ByVal fTestParam As Single) _
                                                 As Boolean

   ''' <summary>
   ''' Applies a full parameter set, one Single per parameter, and writes the resulting signals into
   ''' anSig. Returning False skips that combination without scoring it.
   ''' </summary>
   Delegate Function OptimizeDelegateMultiParamSingle(ByRef anSig() As Integer, ByRef nNumSig As Integer, _
                                                ByVal oDP As CNSDPBase, _
                                                ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                                ByVal oListArgs As SortedList, _
                                                ByVal afParams() As Single) _
                                                As Boolean


   ''' <summary>
   ''' Both fields refer to the same strategy object, one typed as the block and one as INSOptimize.
   ''' </summary>
   Public Sub New(ByVal oStrategy As CStrategyBlockBase)
      Me.moStrategy = oStrategy
      Me.moOptimize = oStrategy
   End Sub


   ''' <summary>
   ''' Stores one symbol's optimized parameters under period, date and exit or filter name. Does
   ''' nothing outside the GlobalOptimization pass. Missing levels are created on demand, and
   ''' listResults itself is created when it is Nothing.
   ''' </summary>
   Public Shared Sub GlobalOptimizationCollectData(ByVal tSettings As TypeAnalyzeSettings, _
                                                   ByVal oPeriod As CPeriod, _
                                                   ByVal dDate As Date, _
                                                   ByVal sName As String, _
                                                   ByVal sSymbol As String, _
                                                   ByVal afParam() As Single,
                                                   ByRef listResults As SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, SortedList)))
                                                   )
      'Here is what results should look like:
      'CPeriod - [Date] - Exit/Filter Method Name - Symbol - Float()
      'This routine CREATES a new copy of all the data, so we create a new structure

      If tSettings.nPass = enuNeuralNetworkPass.GlobalOptimization Then
         If listResults Is Nothing Then
            listResults = New SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, SortedList)))
         End If

         '*** CPeriod
         Dim listDates As SortedList(Of Date, SortedList(Of String, SortedList))
         If listResults.ContainsKey(oPeriod) Then
            listDates = listResults.Item(oPeriod)
         Else
            listDates = New SortedList(Of Date, SortedList(Of String, SortedList))
         End If

         '*** Date
         Dim listExits As SortedList(Of String, SortedList)
         If listDates.ContainsKey(dDate) Then
            listExits = listDates.Item(dDate)
         Else
            listExits = New SortedList(Of String, SortedList)
         End If

         '*** Exit name
         Dim listSymbols As SortedList
         If listExits.ContainsKey(sName) Then
            listSymbols = listExits.Item(sName)
         Else
            listSymbols = New SortedList
         End If

         '*** Symbol
         If listSymbols.ContainsKey(sSymbol) Then
            ' A second result for the same period, date, name and symbol replaces the earlier one.
            listSymbols.Item(sSymbol) = afParam
         Else
            listSymbols.Add(sSymbol, afParam)
         End If

         '*** Assign it all back up
         'Update symbol to symbols list
         If listExits.ContainsKey(sName) Then
            listExits.Item(sName) = listSymbols
         Else
            ' Newly created inner lists reach their parents only through these Add calls; for
            ' lists that already existed, the Item assignments store the same instance again.
            listExits.Add(sName, listSymbols)
         End If

         'Update exit to dates list
         If listDates.ContainsKey(dDate) Then
            listDates.Item(dDate) = listExits
         Else
            listDates.Add(dDate, listExits)
         End If

         'Update date to period
         If listResults.ContainsKey(oPeriod) Then
            listResults.Item(oPeriod) = listDates
         Else
            listResults.Add(oPeriod, listDates)
         End If
      End If

   End Sub


   ''' <summary>
   ''' In the SortGlobalOptimization pass, merges listResults across symbols into one parameter
   ''' array per period, date and name, written to a new listGlobalOptResults. Returns True only for
   ''' passes it does not handle.
   ''' </summary>
   Public Shared Function RunGlobalOptimization(ByVal nPeriodicity As enuPeriodicity,
                                                ByVal nCompression As Short,
                                                ByVal tSettings As TypeAnalyzeSettings,
                                                ByVal bFilters As Boolean,
                                                ByVal colSystems As Collection,
                                                ByRef listResults As SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, SortedList))),
                                                ByRef listGlobalOptResults As SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, Single())))
                                                ) As Boolean
      '*** Sort data and find the total optimized value for each PARAM
      '  The idea is to find the highest frequency value for each param, across all dates for each
      '  exit.  (the sum of each is also possible - maybe that is a thing to discuss more)
      '  For now, take the most frequent value (or first most frequent if there happens to be a tie).
      'Once done to a pointer, with output of CPeriod, then Date, then exit type
      '  and the optimized PARAMs (each a Single) for that date
      'then we overwrite the profit file?

      'From the given structure, this would be  CPeriod - [Date] - Exit/Filter Method Name - Symbol - Float()
      'We could look at symbols relative to the OTHER values on the same date, but this would make it much
      '  harder to average the values.

      Dim oPeriod As New CPeriod(nPeriodicity, nCompression)

      ' Checked before the InputsOptimization reset so that these later stages keep the collected
      ' results.
      If tSettings.nPass = enuNeuralNetworkPass.SortOptInputs OrElse tSettings.nPass = enuNeuralNetworkPass.RunNetwork Then
         Return False 'Reached next stage, nothing more to do here
      End If

      ' Clears everything collected so far; listGlobalOptResults is left as it was.
      If tSettings.nPass = enuNeuralNetworkPass.InputsOptimization Then
         'Reset the listResults
         listResults = New SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, SortedList)))

         Return False 'Death to everyone after we just reset the data
      End If

      ' A profile value of 1 selects the mode merge. Any other value, including the default 0,
      ' selects the average merge.
      Dim bIntradaysType As Boolean = (goProfileIni.LoadData("Time Periods", "GlobalOptSelection", 0) = 1)

      'Nothing below this MUST change the market data in any way
      '   This is because most if not all of it is taking place after the main
      '   optimization, and placed as a new section.


      If tSettings.nPass = enuNeuralNetworkPass.SortGlobalOptimization Then
         'SortOptInputs Locally

         If listResults Is Nothing Then
            Return False 'Death to everyone
         End If

         'This is the same structure as listResults
         listGlobalOptResults = New SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, Single())))

         '*** CPeriod
         For Cper As Integer = 0 To listResults.Count - 1
            ' SortedList keys are ordered, so periods, dates and names are visited in ascending
            ' key order.
            oPeriod = listResults.Keys.Item(Cper)
            Dim listDates As SortedList(Of Date, SortedList(Of String, SortedList)) = listResults.Item(oPeriod)
            'Date, NameofFilter, List of Symbol, List of FLoat()
            Dim newListDates As New SortedList(Of Date, SortedList(Of String, Single()))

            '*** Date
            For [Cdate] As Integer = 0 To listDates.Count - 1
               Dim dDate As Date = listDates.Keys.Item([Cdate])
               Dim listExits As SortedList(Of String, SortedList) = listDates.Item(dDate)
               Dim newListExits As New SortedList(Of String, Single())

               '*** Exit name
               For Cexit As Integer = 0 To listExits.Count - 1
                  Dim afParam() As Single = Nothing
                  Dim listSymbolPer() As Single
                  Dim sName As String = listExits.Keys.Item(Cexit)
                  Dim listSymbols As SortedList = listExits.Item(sName)

                  Dim parentArray2() As SortedList(Of Single, Integer) = Nothing
                  ' Mode merge: for each parameter position, count how often each value occurs
                  ' across the symbols and keep the most frequent one.
                  If bIntradaysType Then
                     '*** Mode Calculation
                     'Use the mode value of each
                     Dim Cparam As Integer
                     For Each listSymbolPer In listSymbols.Values
                        If parentArray2 Is Nothing Then
                           ' Sized from the first symbol's array, so every symbol under this name
                           ' is expected to have the same parameter count.
                           ReDim parentArray2(listSymbolPer.Count - 1)
                        End If
                        '*** Symbols
                        '** Loop through the parameters
                        For Cparam = 0 To listSymbolPer.Count - 1
                           'parentArray2  (Cparam) is the SortedList(of Single, Integer)
                           'containing each possible Single (key) and the times it was found for a symbol/date
                           If parentArray2(Cparam) Is Nothing Then
                              parentArray2(Cparam) = New SortedList(Of Single, Integer)
                           End If
                           '** add value to the SortedList of it
                           If parentArray2(Cparam).ContainsKey(listSymbolPer(Cparam)) Then
                              parentArray2(Cparam).Item(listSymbolPer(Cparam)) += 1
                           Else
                              parentArray2(Cparam).Add(listSymbolPer(Cparam), 1)
                           End If
                        Next
                     Next ' For Each symbol
                     ' Nothing when the name has no symbols, and then no entry is written for it.
                     ' Unlike the average merge, this result is added without checking colSystems.
                     If Not parentArray2 Is Nothing Then
                        '* Symbol Loop complete, calculate largest number of times each setting is found for a date
                        Dim nMostTime As Integer
                        '*** Parameters
                        For Cparam = 0 To listSymbolPer.Count - 1
                           '* set the first found value to the key of the Parameter
                           listSymbolPer(Cparam) = parentArray2(Cparam).Keys.Item(0)
                           '* find the corresponding # of times it was found
                           nMostTime = parentArray2(Cparam).Values.Item(0)
                           '* set it to the array
                           '** for each value in the parameter
                           For Cvalue As Integer = 1 To parentArray2(Cparam).Values.Count - 1
                              '* is this new number of times larger than the largest number we
                              '  have seen of times found?
                              If parentArray2(Cparam).Values.Item(Cvalue) > nMostTime Then
                                 ' The strict comparison keeps the earlier key on a tie, and keys
                                 ' ascend, so the smallest of the equally frequent values wins.
                                 ' Example: values 5, 10, 10, 5, 20 give the counts 5→2, 10→2 and
                                 ' 20→1, so 5 is chosen.
                                 nMostTime = parentArray2(Cparam).Values.Item(Cvalue)
                                 '** set the highest number found thus far to the array
                                 'and update the "largest yet found" value to THIS one found.
                                 listSymbolPer(Cparam) = parentArray2(Cparam).Keys.Item(Cvalue)
                              End If
                           Next
                        Next
                        'Cyclical Loop For Param
                        '*** end of ALL symbols
                        newListExits.Add(sName, listSymbolPer)
                     End If ' IF parentArray2() Is Nothing
                  Else
                     '*** Average Calculation
                     'Add the parameters
                     For Each listSymbolPer In listSymbols.Values
                        ' Average merge: sum each parameter across symbols and divide by the
                        ' symbol count. Each optimized parameter is then snapped to the nearest
                        ' point of its min/increment grid.
                        If afParam Is Nothing Then
                           ' Sized from the first symbol's array, so every symbol is expected to
                           ' carry the same number of parameters.
                           ReDim afParam(listSymbolPer.Length - 1)
                        End If
                        For Cparam As Integer = 0 To listSymbolPer.Count - 1
                           ' Example: symbols with {10, 2} and {14, 4} sum to {24, 6}, which the
                           ' division below turns into {12, 3}.
                           afParam(Cparam) += listSymbolPer(Cparam)
                        Next
                     Next ' For Each symbol
                     'There is a possibility that NO dates involved this exit.
                     If listSymbols.Count > 0 Then
                        'Due to the number of symbols involved, we need to divide the array by this number
                        For Cparam As Integer = 0 To afParam.Count - 1
                           'average the value (end with number of symbols)
                           afParam(Cparam) /= listSymbols.Count
                        Next ' For each parameter
                        listSymbolPer = CType(afParam.Clone(), Single())

                        'Add to end of listRsults (change to Single()'s)
                        Dim bIsEnabled As Boolean = False
                        'Check that filter is enabled
                        For Cfilter As Integer = 1 To colSystems.Count
                           ' colSystems is a one-based Collection. It holds TypeFilterInfo items
                           ' when bFilters is set and TypeSystemInfo items otherwise. Both kinds
                           ' are copied into the same locals so that the matching below serves
                           ' either one.
                           Dim sysInfo As CBlockSystemTesting.TypeSystemInfo
                           Dim filterInfo As CBlockFilter.TypeFilterInfo
                           Dim sName1 As String
                           Dim bEnabled As Boolean
                           Dim bOptimize As Boolean
                           Dim abOptimize() As Boolean
                           Dim afMinParam() As Single
                           Dim afMaxParam() As Single
                           Dim afIncParam() As Single
                           Dim afDefParam() As Single
                           If bFilters Then
                              filterInfo = colSystems.Item(Cfilter)
                              With filterInfo
                                 sName1 = .sName
                                 bEnabled = .bEnabled
                                 bOptimize = .bOptimize
                                 abOptimize = .abOptimize
                                 afMinParam = .afMinParam
                                 afMaxParam = .afMaxParam
                                 afIncParam = .afIncParam
                                 afDefParam = .afDefParam
                              End With
                           Else
                              sysInfo = colSystems.Item(Cfilter)
                              With sysInfo
                                 sName1 = .sName
                                 bEnabled = .bEnabled
                                 bOptimize = .bOptimize
                                 abOptimize = .abOptimize
                                 afMinParam = .afMinParam
                                 afMaxParam = .afMaxParam
                                 afIncParam = .afIncParam
                                 afDefParam = .afDefParam
                              End With
                           End If 'IF (can filter module be local?)
                           'The loop through all filters should be a tight one which finds
                           '   each one, then verifys that it is enabled, and finally that
                           '   it is being optimized.  If not, exit the loop.

                           If sName1 = sName Then
                              'This name equals the exit name - all system names must be unique

                              'Cycle through fixed parameters
                              If bEnabled Then
                                 ' An enabled entry is kept even when it is not optimized. Only
                                 ' optimized entries have their parameters rewritten below.
                                 If bOptimize Then 'Exit filter is enabled and being optimized
                                    'First, find the best value
                                    For Cparam As Integer = 0 To afParam.Count - 1
                                       ' Parameters that are not optimized take their default
                                       ' value, not the average.
                                       If abOptimize(Cparam) Then
                                          'Pick the VALUE in the minimum/maximum range that is the closest to
                                          '    THIS FIXED VALUE taken from the AVERAGE NUMBER of all parameters
                                          'First, set each to the MINIMUM number
                                          'Second, cycle through all increments
                                          'Third, if the number is closer to the average than the last closest one, set the new best

                                          'Set BEST to the first value
                                          Dim nBestParam As Single = Math.Abs(afParam(Cparam) - afMinParam(Cparam))
                                          ' Example: an average of 12 with min 5, max 20 and
                                          ' increment 5 tries 5, 10, 15 and 20. 10 is 2 away and
                                          ' 15 is 3 away, so 10 is kept. On an exact tie the
                                          ' strict comparison keeps the lower grid point.
                                          listSymbolPer(Cparam) = afMinParam(Cparam)
                                          'Cycle every parameter incrementally
                                          If afIncParam(Cparam) <> 0 Then
                                          For Cx As Single = afMinParam(Cparam) + afIncParam(Cparam) To afMaxParam(Cparam) Step afIncParam(Cparam)
                                             'Is this value closer than the previous best?
                                             If Math.Abs(afParam(Cparam) - Cx) < nBestParam Then
                                                'Yes - set the best calculation to this difference, and the best param to this increment
                                                nBestParam = Math.Abs(afParam(Cparam) - Cx)
                                                listSymbolPer(Cparam) = Cx
                                                'Is it closer to us than anything else?
                                                If nBestParam = 0 Then
                                                   'Yup, this is as good as it gets
                                                   Exit For
                                                End If
                                             End If
                                          Next '(cx) cycled through all parameters for THIS parameter
                                          End If
                                       Else '(CAN this parameter be optimized?)
                                          'Use THIS parameter instead
                                          'Set it to the parameter
                                          listSymbolPer(Cparam) = afDefParam(Cparam)
                                       End If
                                    Next '(cparam) - for each system, optimize every parameter
                                 End If '(was exit optimizing?)
                                 ' Only an enabled matching entry lets the name into the merged
                                 ' results. Names not found in colSystems are dropped.
                                 bIsEnabled = True
                              End If '(was exit enabled?)
                              ' Names are taken as unique, so the search stops at the first match
                              ' whether or not it is enabled.
                              Exit For
                           End If
                        Next '(cfilter) - go through all filters to find this exit one.

                        If bIsEnabled Then
                           newListExits.Add(sName, listSymbolPer)
                        End If

                     End If '(count <* 0) - not at LeAST 1, check for at least 1 exit application.
                  End If '(calc methods)
               Next '(cexit) 'Done with exits

               'Write the parameters back to the date (for all exits)
               newListDates.Add(dDate, newListExits)
            Next '(cdate) 'Done adding to dates
            'Add to updated period.

            listGlobalOptResults.Add(oPeriod, newListDates)
         Next '(cper) 'Done with filters
         ' Records in the profile that the merge ran. Like the other handled passes, this returns
         ' False.
         goProfileIni.SaveData("Global Optimization", "Performed", True)
         Return False 'Kill off the current results
      End If ' Pass = dataSort

      Return True 'To save the data
   End Function

   ''' <summary>
   ''' Sweeps one parameter from fMin to fMax by fIncrement, scores each value by nOptimizeBy, and
   ''' leaves in fBestParam the value with the strictly best score. Returns False, leaving
   ''' fBestParam untouched, when there are no signals, the range is empty, or no value could be
   ''' applied and scored.
   ''' </summary>
   Public Shared Function OptimizeRangeParam(ByVal oStops As CBlockStops,
                                             ByVal oDP As CNSDPBase,
                                             ByVal oSymbol As LandeBex,
                                             ByVal anSig() As Integer,
                                             ByVal anLongScore() As Short, ByVal anShortScore() As Short,
                                             ByVal nNumSig As Integer, ByVal bCopySig As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer,
                                             ByVal nOptimizeBy As enuCalculationType,
                                             ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single,
                                             ByVal nParamIndex As Integer,
                                             ByRef fBestParam As Single,
                                             ByVal Optimizator As OptimizeDelegateParamSingle,
                                             ByVal oListArgs As SortedList) As Boolean
      Dim tBestProfit As New PelviLix.modProfit.TypeProfitStats

      Dim anSigWork() As Integer

      Dim fParam As Single
      Dim bFound As Boolean

      Const BOGUS As Integer = Integer.MinValue

      If nNumSig <= 0 Then
         Return False
      End If

      ' Rejects a zero increment, equal bounds, and an increment that points away from fMax.
      ' Example: fMin 10, fMax 5 and fIncrement 1 give -5, so the function returns False.
      If (fMax - fMin) * fIncrement <= 0 Then
         Return False
      End If

      ' With bCopySig set, each trial starts from the original anSig. Without it, the delegate
      ' works directly on the caller's array, so each trial starts from the previous trial's
      ' output.
      If bCopySig Then
         ReDim anSigWork(nNumSig - 1)
      Else
         anSigWork = anSig
      End If

      ' Starting from minimum values makes the first successfully scored value always become the
      ' best.
      tBestProfit.nHitRate = BOGUS
      tBestProfit.fAPR = Single.MinValue
      tBestProfit.fTotalNet = Single.MinValue
      tBestProfit.fSignificanceRating = Single.MinValue
      tBestProfit.fAvgPerTrade = Single.MinValue

      If gtsOptimize.TraceVerbose Then
      End If

      Dim oDataPoint As COTDPBase

      ' CType throws if oDP is not a COTDPBase. Close prices, bar times and bars per year all come
      ' from it.
      oDataPoint = CType(oDP, COTDPBase)

      For fParam = fMin To fMax Step fIncrement

         If bCopySig Then
            Array.Copy(anSig, anSigWork, nNumSig)
         End If

         If gtsOptimize.TraceVerbose Then
         End If

         If Optimizator.Invoke(anSigWork, nNumSig, oDP, nStartRec, nNumRec, oListArgs, nParamIndex, fParam) Then
            ' Scored through the signal path (bOrders False). On a tie the earlier, lower value is
            ' kept, because OptimizeProfit replaces the best only on a strictly higher score.
            If OptimizeProfit(oStops, False, oDP, oDataPoint.ArrClose, oDataPoint.ArrTBO, oDataPoint.TradePeriodPC.NumBarsPerYear, anSigWork, anLongScore, anShortScore, nNumSig, nStartRec, nNumRec, nOptimizeBy, tBestProfit) Then
               bFound = True
               fBestParam = fParam
               If gtsOptimize.TraceVerbose Then
               End If
            End If
         Else
            If gtsOptimize.TraceVerbose Then
            End If
         End If
      Next fParam
      If gtsOptimize.TraceVerbose Then
      End If
      OptimizeRangeParam = bFound
   End Function


   ''' <summary>
   ''' Tries every combination of the optimized parameters' ranges and writes the best-scoring
   ''' combination to afOpt. Parameters that are not optimized stay at afDef. The number of trials
   ''' multiplies: three parameters with 10, 5 and 4 values cost 200 trials.
   ''' </summary>
   Public Shared Function OptimizeMultiParamsExhaustive(ByVal oStops As CBlockStops,
                                                        ByVal bOrders As Boolean,
                                                        ByVal oDP As CNSDPBase,
                                                        ByVal oSymbol As LandeBex,
                                                        ByVal anSig() As Integer, ByVal anLongScore() As Short,
                                                        ByVal anShortScore() As Short,
                                                        ByVal nNumSig As Integer, ByVal bCopySig As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer,
                                                        ByVal nOptimizeBy As enuCalculationType,
                                                        ByVal abOptimize() As Boolean,
                                                        ByVal afMin() As Single,
                                                        ByVal afMax() As Single,
                                                        ByVal afInc() As Single,
                                                        ByVal afDef() As Single,
                                                        ByVal afOpt() As Single,
                                                        ByVal nNumParams As Integer,
                                                        ByVal Optimizator As OptimizeDelegateMultiParamSingle,
                                                        ByVal oListArgs As SortedList) As Boolean

      Dim tBestProfit As New PelviLix.modProfit.TypeProfitStats

      Dim anSigWork() As Integer

      Dim bResult As Boolean
      Dim afCur() As Single
      Dim nParam As Integer
      Dim alStartTicks As Long

      Const BOGUS As Integer = Integer.MinValue


      If nNumSig <= 0 Then
         Return False
      End If

      If bCopySig Then
         ReDim anSigWork(nNumSig - 1)
      Else
         anSigWork = anSig
      End If

      tBestProfit.nHitRate = BOGUS
      tBestProfit.fAPR = Single.MinValue
      tBestProfit.fTotalNet = Single.MinValue
      tBestProfit.fSignificanceRating = Single.MinValue
      tBestProfit.fAvgPerTrade = Single.MinValue

      If gtsOptimize.TraceVerbose Then
         For nParam = 0 To nNumParams - 1
            If abOptimize(nParam) Then
            End If
         Next nParam
         alStartTicks = Now.Ticks
      End If
      Dim oDataPoint As COTDPBase
      oDataPoint = CType(oDP, COTDPBase)

      ' Seeded from afDef so that positions which are not optimized already hold their defaults
      ' before the recursion starts.
      ReDim afCur(nNumParams - 1)
      afDef.CopyTo(afCur, 0)

      ' The recursion starts at the last parameter and moves down, so parameter 0 changes fastest.
      bResult = OptimizeMultiExhaustive(oStops, bOrders, oDP,
                                        oDataPoint.ArrClose,
                                        oDataPoint.ArrTBO,
                                        oDataPoint.TradePeriodPC.NumBarsPerYear,
                                        anSig, anLongScore, anShortScore, nNumSig,
                                        anSigWork,
                                        bCopySig, nStartRec, nNumRec,
                                        nOptimizeBy, abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams,
                                        nNumParams - 1, tBestProfit, Optimizator, oListArgs)

      ' afOpt is written only when a trial improves the best score, so without any improvement it
      ' receives the defaults here.
      If bResult = False Then
         afDef.CopyTo(afOpt, 0)
      End If

      If gtsOptimize.TraceVerbose Then
         Call TraceTiming(alStartTicks, "Optimization took ")
      End If
      OptimizeMultiParamsExhaustive = bResult
   End Function

   ''' <summary>
   ''' Tunes the optimized parameters one at a time in index order, holding the others at their
   ''' defaults or their already-tuned values. This is cheaper than the exhaustive search (two
   ''' parameters with 10 values each cost 20 trials instead of 100), but combinations are not
   ''' explored.
   ''' </summary>
   Public Shared Function OptimizeMultiParamsIncremental(ByVal oStops As CBlockStops,
                                                         ByVal bOrders As Boolean,
                                                         ByVal oDP As CNSDPBase,
                                                         ByVal oSymbol As LandeBex,
                                                         ByVal anSig() As Integer, ByVal anLongScore() As Short,
                                                         ByVal anShortScore() As Short,
                                                         ByVal nNumSig As Integer, ByVal bCopySig As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer,
                                                         ByVal nOptimizeBy As enuCalculationType,
                                                         ByVal abOptimize() As Boolean,
                                                         ByVal afMin() As Single,
                                                         ByVal afMax() As Single,
                                                         ByVal afInc() As Single,
                                                         ByVal afDef() As Single,
                                                         ByVal afOpt() As Single,
                                                         ByVal nNumParams As Integer,
                                                         ByVal Optimizator As OptimizeDelegateMultiParamSingle,
                                                         ByVal oListArgs As SortedList) As Boolean

      Dim anSigWork() As Integer

      Dim bResult As Boolean
      Dim afCur() As Single
      Dim nParam As Integer
      Dim alStartTicks As Long


      If nNumSig <= 0 Then
         Return False
      End If

      If bCopySig Then
         ReDim anSigWork(nNumSig - 1)
      Else
         anSigWork = anSig
      End If

      If gtsOptimize.TraceVerbose Then
         For nParam = 0 To nNumParams - 1
            If abOptimize(nParam) Then
            End If
         Next nParam
         alStartTicks = Now.Ticks
      End If

      Dim oDataPoint As COTDPBase
      oDataPoint = CType(oDP, COTDPBase)


      ' Seeded from afDef so that parameters not yet tuned hold their defaults while earlier ones
      ' are swept.
      ReDim afCur(nNumParams - 1)
      afDef.CopyTo(afCur, 0)

      bResult = OptimizeMultiIncremental(oStops, bOrders, oDP,
                                         oDataPoint.ArrClose,
                                         oDataPoint.ArrTBO,
                                         oDataPoint.TradePeriodPC.NumBarsPerYear,
                                         anSig, anLongScore, anShortScore, nNumSig,
                                         anSigWork, bCopySig,
                                         nStartRec, nNumRec,
                                         nOptimizeBy, abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams,
                                         Optimizator, oListArgs)

      ' bResult is False only when no parameter found a scored value, and afOpt then holds the
      ' defaults throughout.
      If bResult = False Then
         afDef.CopyTo(afOpt, 0)
      End If

      If gtsOptimize.TraceVerbose Then
         Call TraceTiming(alStartTicks, "Incremental optimization took ")
      End If

      OptimizeMultiParamsIncremental = bResult
   End Function

   ''' <summary>
   ''' Recursive step of the exhaustive search. nParNum is the parameter set at this depth; below
   ''' zero, every position in afCur is set and the combination is evaluated. Returns True when this
   ''' call, or any call beneath it, produced a new best. tBestProfit carries the best score across
   ''' the whole recursion.
   ''' </summary>
   Private Shared Function OptimizeMultiExhaustive(ByVal oStops As CBlockStops,
                                                   ByVal bOrders As Boolean,
                                                   ByVal oDP As CNSDPBase,
                                                   ByVal afClose() As Single,
                                                   ByVal anTBO() As Integer,
                                                   ByVal nNumBarsPerYear As Integer,
                                                   ByVal anSig() As Integer,
                                                   ByVal anLongScore() As Short,
                                                   ByVal anShortScore() As Short,
                                                   ByVal nNumSig As Integer,
                                                   ByVal anSigWork() As Integer,
                                                   ByVal bCopySig As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer,
                                                   ByVal nOptimizeBy As enuCalculationType,
                                                   ByVal abOptimize() As Boolean,
                                                   ByVal afMin() As Single,
                                                   ByVal afMax() As Single,
                                                   ByVal afInc() As Single,
                                                   ByVal afDef() As Single,
                                                   ByVal afCur() As Single,
                                                   ByVal afOpt() As Single,
                                                   ByVal nNumParams As Integer,
                                                   ByVal nParNum As Integer,
                                                   ByRef tBestProfit As PelviLix.modProfit.TypeProfitStats,
                                                   ByVal Optimizator As OptimizeDelegateMultiParamSingle,
                                                   ByVal oListArgs As SortedList) As Boolean

      Dim bResult As Boolean
      Dim fParam As Single
      Dim nParam As Integer


      ' Checked on every call, so a cancellation stops the search within one trial.
      If CallaRo.modMain.goProcess.ProcessIsCanceled Then
         Return False
      End If

      If nParNum < 0 Then
         'Evaluate the parameters
         If bCopySig Then
            ' Restores the original signals, because the delegate writes into anSigWork.
            Array.Copy(anSig, anSigWork, nNumSig)
         End If

         If gtsOptimize.TraceVerbose Then
            Dim sExhVal As String
            sExhVal = ""
            For nParam = 0 To nNumParams - 1
               sExhVal = sExhVal & CStr(afCur(nParam)) & ","
            Next nParam
         End If

         If Not Optimizator.Invoke(anSigWork, nNumSig, oDP, nStartRec, nNumRec, oListArgs, afCur) Then
            OptimizeMultiExhaustive = False
            Exit Function
         End If

         ' False here means the combination scored no better than the best so far. It does not
         ' mean an error.
         If Not OptimizeProfit(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSigWork, anLongScore, anShortScore, nNumSig, nStartRec, nNumRec, nOptimizeBy, tBestProfit) Then
            OptimizeMultiExhaustive = False
            Exit Function
         End If

         ' afOpt is overwritten only on a new best, so after the full recursion it holds the best
         ' combination.
         For nParam = 0 To nNumParams - 1
            afOpt(nParam) = afCur(nParam)
         Next nParam
         OptimizeMultiExhaustive = True
         Exit Function
      End If

      ' A parameter that is not optimized contributes exactly one value, its default.
      If Not abOptimize(nParNum) Then
         afCur(nParNum) = afDef(nParNum)
         OptimizeMultiExhaustive = OptimizeMultiExhaustive(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSig, anLongScore, anShortScore, nNumSig, anSigWork, bCopySig, nStartRec, nNumRec, nOptimizeBy, abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams, nParNum - 1, tBestProfit, Optimizator, oListArgs)
         Exit Function
      End If

      ' A zero or negative increment fixes the parameter at afMin instead of sweeping it.
      If afInc(nParNum) <= 0 Then
         'Just evaluate min value
         afCur(nParNum) = afMin(nParNum)
         bResult = OptimizeMultiExhaustive(
            oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSig, anLongScore,
            anShortScore, nNumSig, anSigWork, bCopySig, nStartRec, nNumRec, nOptimizeBy,
            abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams,
            nParNum - 1, tBestProfit, Optimizator, oListArgs)
      Else
         ' With a positive increment, afMax must exceed afMin. Equal bounds also return False from
         ' this branch.
         If (afMax(nParNum) - afMin(nParNum)) * afInc(nParNum) <= 0 Then
            OptimizeMultiExhaustive = False
            Exit Function
         End If

         For fParam = afMin(nParNum) To afMax(nParNum) Step afInc(nParNum)
            afCur(nParNum) = fParam
            ' Or evaluates both operands (unlike OrElse), so the recursion runs for every value,
            ' and the result stays True once any value produced a new best.
            bResult = bResult Or OptimizeMultiExhaustive(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSig, anLongScore, anShortScore, nNumSig, anSigWork, bCopySig, nStartRec, nNumRec, nOptimizeBy, abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams, nParNum - 1, tBestProfit, Optimizator, oListArgs)
         Next fParam
      End If
      OptimizeMultiExhaustive = bResult
   End Function

   ''' <summary>
   ''' Body of the incremental search. Each optimized parameter is swept with its own fresh best
   ''' score, so scores are compared only within that parameter's sweep.
   ''' </summary>
   Private Shared Function OptimizeMultiIncremental(ByVal oStops As CBlockStops,
                                                    ByVal bOrders As Boolean,
                                                    ByVal oDP As CNSDPBase,
                                                    ByVal afClose() As Single,
                                                    ByVal anTBO() As Integer,
                                                    ByVal nNumBarsPerYear As Integer,
                                                    ByVal anSig() As Integer,
                                                    ByVal anLongScore() As Short,
                                                    ByVal anShortScore() As Short,
                                                    ByVal nNumSig As Integer,
                                                    ByVal anSigWork() As Integer,
                                                    ByVal bCopySig As Boolean,
                                                    ByVal nStartRec As Integer, ByVal nNumRec As Integer,
                                                    ByVal nOptimizeBy As enuCalculationType,
                                                    ByVal abOptimize() As Boolean,
                                                    ByVal afMin() As Single,
                                                    ByVal afMax() As Single,
                                                    ByVal afInc() As Single,
                                                    ByVal afDef() As Single,
                                                    ByVal afCur() As Single,
                                                    ByVal afOpt() As Single,
                                                    ByVal nNumParams As Integer,
                                                    ByVal Optimizator As OptimizeDelegateMultiParamSingle,
                                                    ByVal oListArgs As SortedList) As Boolean

      Dim bResult As Boolean
      Dim tBestProfit As PelviLix.modProfit.TypeProfitStats
      Dim fParam As Single
      Dim fBestParam As Single
      Dim nParam As Integer

      For nParam = 0 To nNumParams - 1
         If Not abOptimize(nParam) Then
            Continue For
         End If
         ' Lets the form process pending events, including a cancel request, before each parameter
         ' is swept.
         System.Windows.Forms.Application.DoEvents()
         If CallaRo.modMain.goProcess.ProcessIsCanceled Then
            OptimizeMultiIncremental = False
            Exit Function
         End If
         tBestProfit.nHitRate = Integer.MinValue
         tBestProfit.fAPR = Single.MinValue
         tBestProfit.fTotalNet = Single.MinValue
         tBestProfit.fSignificanceRating = Single.MinValue
         tBestProfit.fAvgPerTrade = Single.MinValue
         ' This sentinel means no value of this parameter scored as an improvement.
         fBestParam = Single.MinValue
         For fParam = afMin(nParam) To If(afInc(nParam) = 0, afMin(nParam), afMax(nParam)) Step If(afInc(nParam) = 0, 1, afInc(nParam))
            If bCopySig Then
               Array.Copy(anSig, anSigWork, nNumSig)
            End If
            afCur(nParam) = fParam
            ' A value the delegate rejects is skipped, and the sweep continues.
            If Not Optimizator.Invoke(anSigWork, nNumSig, oDP, nStartRec, nNumRec, oListArgs, afCur) Then
               Continue For
            End If
            If OptimizeProfit(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSigWork, anLongScore, anShortScore, nNumSig, nStartRec, nNumRec, nOptimizeBy, tBestProfit) Then
               fBestParam = fParam
            End If
         Next fParam
         If fBestParam <> Single.MinValue Then
            bResult = True
            ' The best value is written back into afCur before the next parameter, so later sweeps
            ' run against it.
            afCur(nParam) = fBestParam
            afOpt(nParam) = fBestParam
         Else
            ' Without a scored value the parameter reverts to its default, since afCur still holds
            ' the last swept value.
            afCur(nParam) = afDef(nParam)
            afOpt(nParam) = afDef(nParam)
         End If
      Next nParam
      OptimizeMultiIncremental = bResult
   End Function


   ''' <summary>
   ''' Applies stops to the trial signals and computes profit statistics over records nStartRec to
   ''' nStartRec + nNumRec - 1 (start 100 and count 50 cover 100 to 149). Replaces tBestProfit when
   ''' the chosen measure is strictly higher, and returns True only when such a replacement happens.
   ''' </summary>
   Private Shared Function OptimizeProfit(ByVal oStops As CBlockStops,
                                          ByVal bOrders As Boolean,
                                          ByVal oDP As CNSDPBase,
                                          ByVal afClose() As Single,
                                          ByVal alTBO() As Integer,
                                          ByVal nNumBarsPerYear As Integer,
                                          ByVal anSig() As Integer,
                                          ByVal anLongScore() As Short,
                                          ByVal anShortScore() As Short,
                                          ByVal nNumSig As Integer,
                                          ByVal nStartRec As Integer, ByVal nNumRec As Integer,
                                          ByVal nOptimizeBy As enuCalculationType,
                                          ByRef tBestProfit As PelviLix.modProfit.TypeProfitStats) As Boolean

      Dim tProfit As PelviLix.modProfit.TypeProfitStats
      Dim tCommInfo As TypeTradeCommissions
      Dim tOrder() As COrderStrategy
      ' Order path: the stops produce an order list, and profit is computed from those orders.
      If bOrders Then
         '??? Why doesn't this use the stops module ApplySignals?
         Dim nNumOrders As Integer = oStops.ApplyStops(oDP, alTBO, afClose, nNumBarsPerYear,
                                                       tCommInfo, Nothing, Nothing, anSig, Nothing,
                                                       nNumSig, tOrder, nStartRec, nStartRec + nNumRec - 1,
                                                       False, False, False, False, False)
         ' No orders means no score, so this trial can never become the best.
         If nNumOrders = 0 Then
            Return False
         End If
         If Not tProfit.Calculate(alTBO, afClose, nNumBarsPerYear, oDP.ProfitData, tOrder, nNumOrders, nStartRec, nNumRec) Then
            Return False
         End If
      Else
         ' Signal path: the stops are applied directly to the signals and the long and short
         ' scores.
         If Not oStops.ApplyStops(oDP, anSig, anLongScore, anShortScore, nNumSig,
                                  nStartRec, nStartRec + nNumRec - 1,
                                  False, False) Then
            Return False
         End If
         tProfit.Calculate(anSig, afClose, alTBO, nNumBarsPerYear, oDP.ProfitData, nStartRec, nNumRec)
      End If

      Select Case nOptimizeBy
         Case enuCalculationType.TradeNetProfit
            If gtsOptimize.TraceVerbose Then
            End If
            ' Strict comparison: equal scores keep the earlier trial.
            If tBestProfit.fTotalNet < tProfit.fTotalNet Then
               tBestProfit = tProfit
               Return True
            End If
         Case enuCalculationType.AnnualROI
            If gtsOptimize.TraceVerbose Then
            End If
            If tBestProfit.fAPR < tProfit.fAPR Then
               tBestProfit = tProfit
               Return True
            End If
         Case enuCalculationType.WinLossRatio
            If gtsOptimize.TraceVerbose Then
            End If
            If tBestProfit.nHitRate < tProfit.nHitRate Then
               tBestProfit = tProfit
               Return True
            End If
         Case enuCalculationType.AvgPerTrade
            If gtsOptimize.TraceVerbose Then
            End If
            If tBestProfit.fAvgPerTrade < tProfit.fAvgPerTrade Then
               tBestProfit = tProfit
               Return True
            End If
         ' An unrecognised measure never produces a best, so every optimization that uses it
         ' returns False.
         Case Else
            Return False
      End Select
      Return False
   End Function

End Class
