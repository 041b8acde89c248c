' Simulates one long or short trade plan over historical bars for a single signal and writes the
' outcome back into an order record and a shared signal array. ApplyPlan picks the plan, loads a
' CTradePlanData object with the bars, records and scores, then calls ProcessPlan. ProcessPlan
' handles one step per call through ProcessConditions and calls itself for the next step. It
' closes any still-open positions at nEndRec. ApplyPlan then derives APR figures, entry and exit
' records and bit flags from that shared object, and ends with ResetPlan so the mutated plan
' objects can be run again for the next signal.
Imports PelviLix.CStrategyBlockUtils
Imports System.Math
Imports CallaRo.modLocalize
Imports PelviLix
Imports EvmeRen.COrders
Imports System.Xml.Serialization
Imports CallaRo
Imports System.Collections.Generic
Imports System.Runtime.Serialization

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements ISerializable
    ''' <summary>
    ''' Quantity threshold used when deciding whether a position still has something left to close;
    ''' magnitudes at or below it are treated as flat.
    ''' </summary>
    Private Const MIN_QUANTITY As Single = 0.000001

    ''' <summary>
    ''' Returns True whenever a trade plan was obtained, even if the entry was later cancelled, and
    ''' False when nStartRec is not positive or no base plan exists; in those two early exits
    ''' neither oOrder nor anSig is touched. fAPRNet and fAPRGross are only written when positions
    ''' produced a non-zero weighted time width. anSig is modified in place over the range from
    ''' nSigRec to the exit record, so callers see flags from earlier orders combined with this one.
    ''' </summary>
    Private Function ApplyPlan(ByVal bLong As Boolean, oDP As CNSDPBase, oOTDP As COTDPBase, ByVal anTBO() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short,
    ByVal anSig() As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nSigRec As Integer, ByVal sStrategyName As String,
    ByVal tCommissions As TypeTradeCommissions, ByRef oOrder As COrderStrategy, ByVal nNumBarsPerYear As Integer,
                               ByVal bMechanicalExits As Boolean, ByVal oTemplate As ITradePlanTemplate, ByVal sUniqueID As String, ByRef fAPRNet As Single,
                               ByRef fAPRGross As Single) As Boolean
        ' Carries all state shared by ProcessPlan, ProcessConditions and the order helpers; fields
        ' such as nRec, nStartRec, nFinalExitRec and nFinalExitCode are rewritten as steps are
        ' processed.
        Dim oData = New CTradePlanData
        Dim bCreateOrders As Boolean
        Dim nEntryExecution As Integer
        Dim nExitExecution As Integer
        Dim oPosnInfo As CTradePlanPosition
        Dim nRec As Integer
        Dim fNormInitVal As Single
        Dim fTotalTimeWidth As Single
        Dim fSumAPRNet As Single
        Dim fSumAPRGross As Single
        Dim fPositionValue As Single
        Dim fWeight As Single
        Dim nStep As Integer

        If Not (nStartRec > 0) Then
            Exit Function
        End If

        'Create a copy of the original templates in case either getting the option plan or the link condition messes things up
        'Also used in calculating message for NeuroSolutionUI
        If bLong Then
            oData.oBasePlan = moBaseTemplate.LongPlan
        Else
            oData.oBasePlan = moBaseTemplate.ShortPlan
        End If

        If oData.oBasePlan Is Nothing Then
            Exit Function
        End If

        'Now get the option plan
        If oData.oBasePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.TemplateTargetOption AndAlso oData.oBasePlan.OptionSearchSettings.SearchOptionSpace Then
            ' When the base plan targets options and option-space search is on, the plan is built
            ' from the base template at nStartRec instead of taken from oTemplate.
            oData.oTradePlan = moTradePlanMgr.FindOptionPlan(moBaseTemplate, oOTDP, nStartRec, bLong, 100.0F, False, False)
        Else
            If bLong Then
                oData.oTradePlan = oTemplate.LongPlan
            Else
                oData.oTradePlan = oTemplate.ShortPlan
            End If
        End If

        If oData.oTradePlan Is Nothing Then
            ' No plan means no orders: bCreateOrders stays False and the cancelled-entry branch
            ' further down only clears the signal at nSigRec, because oStrategyOrder is never
            ' created.
            oData.bCancelledEntry = True
        Else
            bCreateOrders = True

            ' For spread targets the plan is converted to a spread plan first, then scaled by the
            ' pair weight at the start record, so the ratio is fixed for the whole trade.
            If oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.TemplateTargetSpread Then
                moTradePlanMgr.CreateSpreadPlan(oData.oTradePlan, False)
                oData.oTradePlan.ApplySpreadRatio(oDP.PairWeight2(nStartRec))
            End If
            ' All quantities are per one unit; the APR loop below weights each exit by amount
            ' invested divided by the largest exposure, so the unit size cancels out.
            oData.oTradePlan.InitialQuantity = 1.0F

            oData.oStrategyOrder = New COrderStrategy

            'The internal collection of positions is each instance of a leg in the trade plan
            'If there is not a paired symbol, then as usual option legs have a position id and symbol id in the tradeplan
            'If there is a paired symbol (MA or mult that is not a spread) then each entry of the mult symbol into the plan adds another position
            '   > positions are created when a tradeplan order is inserted into the plan in ProcessOrders
            'For an option and there is a pair symbol then 2 positions for each order for the first entry in the option and one position is closed for each tradeplan order
            '   > same for second entry, 2 positions for first order are closed and each order just closes one position
            '   > this is taken care of in GetPositionForOrder in CTradePlans.vb
            'Thus the collection is keyed on the tradeplan order number. However, also key on the step and cond numbers so can have spread positions for different conditions for a spread plan
            oData.colPositions = New SortedList(Of Integer, CTradePlanPosition)
            oData.colOptionData = New SortedList(Of Integer, IOptionContract)

            oData.oDP = oDP
            oData.oOTDP = oOTDP
            oData.nSigRec = nSigRec
            oData.nStartRec = nStartRec
            oData.nRec = nStartRec
            oData.nEndRec = nEndRec
            oData.anLongScore = anLongScore
            oData.anShortScore = anShortScore
            oData.tCommissions = tCommissions
            oData.nNumBarsPerYear = nNumBarsPerYear
            oData.sStrategyName = sStrategyName
            oData.sUniqueID = sUniqueID

            'Find the leg id of the underlyer before calculating the positions because need it to find out if the symbol/leg is an option underlyer
            oData.nUnderlyerLegID = oData.oTradePlan.UnderlyerLegID

            ' Denominator for the exit weights in the APR calculation below.
            fNormInitVal = LargestExposure(oData.oTradePlan)

            'Create the system order from the trade plan
            ReDim oData.oStrategyOrder.aoOrderTradePlan(10)

            ProcessPlan(oData, False, Nothing, Nothing, Nothing)

            If oData.nNumPlanOrders > 0 Then
                ReDim Preserve oData.oStrategyOrder.aoOrderTradePlan(oData.nNumPlanOrders - 1)
            Else
                oData.oStrategyOrder.aoOrderTradePlan = Nothing
            End If

            'Assign the order values
            oOrder.bLong = bLong
            oOrder.sSource = sUniqueID
            oOrder.nSigEntryRec = nSigRec
            ' The signal record and date are kept separately from the actual entry record, which
            ' only comes from the plan when the entry was not cancelled.
            oOrder.dSigEntryDate = oDP.Date(nSigRec)

            If Not oData.bCancelledEntry Then
                oOrder.nEntryRec = oData.oStrategyOrder.nEntryRec
            End If

            oOrder.aoOrderTradePlan = oData.oStrategyOrder.aoOrderTradePlan

            'Set up the entry/exit dates. Only fully filled orders will be assigned an entry date from the order plan
            If Not (oOrder.aoOrderTradePlan Is Nothing) Then
                ' The entry date is the date of the first generated plan order and, further down,
                ' the exit date is that of the last one.
                oOrder.dEntryDate = oData.oStrategyOrder.aoOrderTradePlan(0).dDate
            End If
        End If

        If Not oData.bCancelledEntry Then

            If Not oData.oStrategyOrder.sSource Is Nothing Then
                ' Weighted average of per-exit returns, weighted by exposure share times time
                ' width and scaled to percent. Example: exits of 50 and 100 with fNormInitVal 100
                ' give weights 0.5 and 1; with widths 1 and 2 and net returns 0.1 and 0.05, the
                ' sum is 0.05+0.1=0.15, the total width is 0.5+2=2.5, so fAPRNet=0.15/2.5*100=6.
                fSumAPRNet = 0
                fSumAPRGross = 0
                fTotalTimeWidth = 0
                For Each oPositn As CTradePlanPosition In oData.colPositions.Values
                    For nStep = 0 To oPositn.nNumPlanExits - 1
                        fPositionValue = oPositn.afAmountInvested(nStep)
                        fWeight = fPositionValue / fNormInitVal
                        fSumAPRNet += fWeight * oPositn.afTimeWidth(nStep) * oPositn.afReturnNet(nStep)
                        fSumAPRGross += fWeight * oPositn.afTimeWidth(nStep) * oPositn.afReturnGross(nStep)
                        fTotalTimeWidth += fWeight * oPositn.afTimeWidth(nStep)
                    Next

                Next
                If fTotalTimeWidth <> 0 Then
                    fAPRNet = fSumAPRNet / fTotalTimeWidth * 100.0F
                    fAPRGross = fSumAPRGross / fTotalTimeWidth * 100.0F
                End If
            End If

            If oData.oStrategyOrder.sSource Is Nothing Then
                ' The entry execution value depends on whether oStrategyOrder.sSource was set
                ' during processing; only the Nothing case gets a direction-specific bit added.
                nEntryExecution = 251658240
                If bLong Then
                    nEntryExecution = nEntryExecution Or 4096
                Else
                    nEntryExecution = nEntryExecution Or 8192
                End If
            Else
                nEntryExecution = 117440512
            End If

            ' bExited holds when the recorded exit reaches nEndRec while the plan is unfinished
            ' and sSource is set. In that case the exit value comes from the final exit code, or
            ' 496 when none, but only if some position still has quantity above MIN_QUANTITY;
            ' otherwise nExitExecution stays 0.
            Dim bExited As Boolean = oData.oStrategyOrder.nExitRec >= nEndRec And Not oData.oTradePlan.Completed And Not oData.oStrategyOrder.sSource Is Nothing
            If bExited And oData.oStrategyOrder.nEntryRec <= nEndRec Then
                For Each oPosnInfo In oData.colPositions.Values
                    If Abs(oPosnInfo.fClosableQuantity) > MIN_QUANTITY Then
                        If oData.nFinalExitCode = 0 Then
                            nExitExecution = 496
                        Else
                            nExitExecution = oData.nFinalExitCode
                        End If
                    End If
                Next
            ElseIf oData.oTradePlan.Completed Then
                ' For a completed plan without an exit code, 432 is recorded at the strategy exit
                ' record so that the OR further down stamps it into anSig.
                nExitExecution = 117440512
                If oData.nFinalExitCode = 0 Then
                    oData.nFinalExitCode = 432
                    oData.nFinalExitRec = oData.oStrategyOrder.nExitRec
                End If
            Else
                nExitExecution = 496
            End If

            oOrder.asStops = oData.oStrategyOrder.asStops
            oOrder.afStopLevels = oData.oStrategyOrder.afStopLevels
            oOrder.abStopActive = oData.oStrategyOrder.abStopActive

            ' Clears every signal strictly between the signal record and the exit record, so only
            ' this trade's entry and exit flags remain in that span.
            For nRec = nSigRec + 1 To oData.oStrategyOrder.nExitRec - 1
                anSig(nRec) = 0
            Next

            With oData.oStrategyOrder
                ' The value at the exit record is cleared when it is 1 or 2, the trade spans at
                ' least one bar (or entered on nEndRec after the signal bar), and the trade either
                ' ran out at nEndRec or never set sSource. It is also cleared whenever sSource is
                ' Nothing.
                If ((anSig(.nExitRec) = 1 Or anSig(.nExitRec) = 2) _
                    And (.nEntryRec < .nExitRec Or (.nEntryRec = nEndRec And .nEntryRec <> nSigRec)) _
                    And (bExited Or oData.oStrategyOrder.sSource Is Nothing)) _
                Or oData.oStrategyOrder.sSource Is Nothing Then
                    anSig(oData.oStrategyOrder.nExitRec) = 0
                End If

                If bLong Then
                    ' Entry flags are only added when none of the bits in mask 983040 are set at
                    ' the entry record, so an existing mark from another order is kept. 983040
                    ' covers 65536, 131072, 262144 and 524288, the four direction bits ORed in
                    ' this block.
                    If (anSig(.nEntryRec) And 983040) = 0 Then
                        anSig(.nEntryRec) = anSig(.nEntryRec) Or 65536 Or nEntryExecution
                    End If
                    ' A specific exit code is always stamped together with the direction bit; the
                    ' 496 or 0 case is only written when the record carries none of the masked
                    ' bits.
                    If nExitExecution <> 496 And nExitExecution <> 0 Then
                        anSig(.nExitRec) = anSig(.nExitRec) Or 262144 Or nExitExecution
                    Else
                        If (anSig(.nExitRec) And 983040) = 0 Then
                            anSig(.nExitRec) = anSig(.nExitRec) Or nExitExecution
                        End If
                    End If
                Else
                    If (anSig(.nEntryRec) And 983040) = 0 Then
                        anSig(.nEntryRec) = anSig(.nEntryRec) Or 131072 Or nEntryExecution
                    End If
                    If nExitExecution <> 496 And nExitExecution <> 0 Then
                        anSig(.nExitRec) = anSig(.nExitRec) Or 524288 Or nExitExecution
                    Else
                        If (anSig(.nExitRec) And 983040) = 0 Then
                            anSig(.nExitRec) = anSig(.nExitRec) Or nExitExecution
                        End If
                    End If
                End If
            End With

            ' nFinalExitCode is 0 when no exit code was chosen, in which case this OR leaves the
            ' record unchanged.
            anSig(oData.nFinalExitRec) = anSig(oData.nFinalExitRec) Or oData.nFinalExitCode

            If bLong Then
                If Not anLongScore Is Nothing Then
                    oOrder.nADV = anLongScore(oOrder.nSigEntryRec)
                End If
            Else
                If Not anShortScore Is Nothing Then
                    oOrder.nADV = anShortScore(oOrder.nSigEntryRec)
                End If
            End If

            If Not (oData.oStrategyOrder.sSource Is Nothing) Then
                ' The reported signal exit record is the final exit record only when it lies
                ' within the entry-to-exit span; otherwise it falls back to the strategy exit
                ' record.
                If oData.nFinalExitRec >= oData.oStrategyOrder.nEntryRec And oData.nFinalExitRec <= oData.oStrategyOrder.nExitRec Then
                    oOrder.nSigExitRec = oData.nFinalExitRec
                Else
                    oOrder.nSigExitRec = oData.oStrategyOrder.nExitRec
                End If
            Else
                oOrder.nSigExitRec = oData.oStrategyOrder.nExitRec
            End If

            oOrder.dSigExitDate = oDP.Date(oOrder.nSigExitRec)
            If Not (oOrder.aoOrderTradePlan Is Nothing) Then
                oOrder.dExitDate = oData.oStrategyOrder.aoOrderTradePlan(oData.oStrategyOrder.aoOrderTradePlan.Length - 1).dDate
            End If
            ' Fills oOrder.fEntryValue and oOrder.fExitValue from the order's own plan orders, so
            ' this must follow the assignment of aoOrderTradePlan.
            CalcEntryExitPriceForWholePosition(oOrder, oOrder.fEntryValue, oOrder.fExitValue)

            With oData.oStrategyOrder
                oOrder.fEntryExchangeRate = .fEntryExchangeRate
                oOrder.nEntryExecution = nEntryExecution
                oOrder.nExitRec = .nExitRec

                If oData.oStrategyOrder.nExitRec <> 0 Then
                    oOrder.nExitRec = oData.oStrategyOrder.nExitRec
                End If

                oOrder.fExitExchangeRate = .fExitExchangeRate
                If Not oData.oStrategyOrder.sSource Is Nothing Then
                    oOrder.nExitExecution = nExitExecution
                End If
                oOrder.fMargin = .fMargin
            End With

        Else
            ' Cancelled entry: the signal bar is cleared, and if a strategy order exists the
            ' signals up to its entry record are wiped and the entry record is flagged with the
            ' direction bits.
            oOrder.nEntryExecution = 1048576
            anSig(nSigRec) = 0

            'Delete all the trade entry signals that have been generated so far
            If Not (oData.oStrategyOrder Is Nothing) Then
                With oData.oStrategyOrder
                    For nRec = nSigRec + 1 To .nEntryRec - 1
                        anSig(nRec) = 0
                    Next
                    If bLong Then
                        anSig(.nEntryRec) = anSig(.nEntryRec) Or 65536 Or 4096
                    Else
                        anSig(.nEntryRec) = anSig(.nEntryRec) Or 131072 Or 8192
                    End If
                End With
            End If

        End If

        If Not oData.oStrategyOrder Is Nothing Then
            If oData.oStrategyOrder.sSource Is Nothing Or oData.bCancelledEntry Then
                ' 196608 is 65536 Or 131072, so this tests whether either entry bit set above is
                ' present before adding 1048576.
                If (anSig(oData.oStrategyOrder.nEntryRec) And 196608) <> 0 Then
                    anSig(oData.oStrategyOrder.nEntryRec) = anSig(oData.oStrategyOrder.nEntryRec) Or 1048576
                End If
            End If
        End If

        oOrder.bMechanical = bMechanicalExits
        ' Must run after every ApplyPlan call, because ProcessPlan leaves steps, conditions and
        ' orders marked as started, filled or satisfied.
        ResetPlan(oData.oTradePlan, oData.oBasePlan)

        ApplyPlan = bCreateOrders

    End Function

    ''' <summary>
    ''' Restores a plan's runtime fields to their unstarted state. Option orders also take
    ''' expiration, moneyness, offset and roll settings back from oBasePlan, which is indexed by the
    ''' same step, condition and order positions. oBasePlan must therefore have the same shape as
    ''' oTradePlan whenever option orders exist. The strike is not reset here. A Nothing oTradePlan
    ''' is ignored.
    ''' </summary>
    Public Sub ResetPlan(ByVal oTradePlan As ITradePlan, ByVal oBasePlan As ITradePlan)


        If oTradePlan Is Nothing Then
            Exit Sub
        End If

        Dim oTradeStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim oOrder As ITradePlanOrder
        Dim oBasePlanOrder As ITradePlanOrder
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim nOrder As Integer

        oTradePlan.Started = False
        oTradePlan.Completed = False
        oTradePlan.CurrentStep = 0
        oTradePlan.PreviousStep = 0

        For nStep = 0 To oTradePlan.Steps.Count - 1
            oTradeStep = oTradePlan.Steps(nStep)
            oTradeStep.Completed = False
            oTradeStep.Started = False
            oTradeStep.StartDate = Nothing
            oTradeStep.CompletedDate = Nothing

            For nCondition = 0 To oTradeStep.Conditions.Count - 1
                oCondition = oTradeStep.Conditions(nCondition)
                oCondition.ConditionMet = False
                oCondition.Satisfied = False
                oCondition.DateSatisfied = Nothing
                oCondition.DateModified = Nothing

                For nOrder = 0 To oCondition.Orders.Count - 1
                    oOrder = oCondition.Orders(nOrder)
                    oOrder.OrderSubmitted = False
                    oOrder.OrderFilled = False
                    oOrder.SubmittedPrice = 0.0
                    oOrder.ExecutedPrice = 0.0
                    oOrder.OrderEvent = IOrder.enuOrderEvent.None
                    oOrder.Quantity = 0.0
                    oOrder.OrderNumber = ""
                    oOrder.OrderToken = ""
                    oOrder.DateSubmitted = New Date
                    oOrder.DateExecuted = New Date

                    ' Offsets of price-band and virtual-dependent orders are cleared because those
                    ' orders have them filled in during processing.
                    If oOrder.OrderType = IOrder.enuOrderType.PriceBand OrElse COrderUtils.IsVirtualDependent(oOrder) Then
                        oOrder.StopOffset = 0
                        oOrder.LimitOffset = 0
                    End If
                    oOrder.StopTriggered = False

                    ' Reset all the option order parameters except Strike to the oBasePlan values because it Is possible
                    'that the values were changed during processing of the plan
                    If oOrder.OrderClass = IOrder.enuOrderClass.Option_ OrElse oOrder.OrderClass = IOrder.enuOrderClass.OptionExit Then
                        oBasePlanOrder = oBasePlan.Steps(nStep).Conditions(nCondition).Orders(nOrder)
                        oOrder.OptionContract = Nothing
                        oOrder.OptionExpiration = oBasePlanOrder.OptionExpiration
                        oOrder.OptionITM = oBasePlanOrder.OptionITM
                        oOrder.OptionOffset = oBasePlanOrder.OptionOffset
                        oOrder.OptionOffsetAmount = oBasePlanOrder.OptionOffsetAmount
                        oOrder.OptionRoll = oBasePlanOrder.OptionRoll
                    End If
                Next

            Next
        Next
    End Sub

    ''' <summary>
    ''' Processes the current step and calls itself for each following step until a step is left
    ''' unsatisfied, the plan completes, or processing passes nEndRec. On the last pass, when no
    ''' step condition fires or the records run out, open positions are closed at nEndRec. Then
    ''' trade statistics are calculated, and Completed is cleared so ApplyPlan can tell this case
    ''' apart from a plan that completed within range.
    ''' </summary>
    Friend Sub ProcessPlan(ByVal oData As CTradePlanData, ByVal bPlot As Boolean, ByVal oSystemPlot As CSystemPlotBase,
                           ByVal oStopsPlotInfo As CStopsPlotInfo, ByVal oDisplaySettings As INSDisplaySettings)

        If oData.oTradePlan.Steps.Count = 0 Then
            Exit Sub
        End If

        If oData.oTradePlan.Completed Then
            Exit Sub
        End If

        oData.oCurrentStep = oData.oTradePlan.Steps(oData.oTradePlan.CurrentStep)

        If Not oData.oCurrentStep.Started Then
            ' A step's start date is the record where the previous step finished, because
            ' nStartRec is moved to nRec after each completed step.
            oData.oCurrentStep.StartDate = oData.oDP.Date(oData.nStartRec)
            oData.oCurrentStep.Started = True
        End If

        CalcEntryExitPriceForWholePosition(oData.oStrategyOrder, oData.fEntryValue, 0.0F)
        oData.aoPositions = GetPositionInfo(oData)

        Dim bTradeCompleted As Boolean = ProcessConditions(oData)

        ' Entry value is taken again after the first step's conditions, because those conditions
        ' are what create the entry orders.
        If oData.oTradePlan.CurrentStep = 0 Then
            CalcEntryExitPriceForWholePosition(oData.oStrategyOrder, oData.fEntryValue, 0.0F)
        End If

        'Sub ProcessConditions performed:
        'positioninfo for each position for 1) for each condition; 2) total entry price for the step

        If bTradeCompleted Then
            oData.nPrevStep = oData.oTradePlan.CurrentStep

            oData.oCurrentStep.Completed = True
            oData.oCurrentStep.CompletedDate = oData.oDP.Date(oData.nRec)

            ' A next step of 0 ends the plan. A next step at or below the current one leaves
            ' CurrentStep unchanged, so the recursive call reprocesses the same step from the new
            ' nStartRec.
            oData.oTradePlan.Completed = (oData.nNextStep = 0)

            If Not oData.oTradePlan.Completed And oData.nNextStep > oData.oTradePlan.CurrentStep Then
                oData.oTradePlan.PreviousStep = oData.oTradePlan.CurrentStep
                oData.oTradePlan.CurrentStep = oData.nNextStep
            End If

            If bPlot Then
                PlotTradeStep(oData, oSystemPlot, oStopsPlotInfo, oDisplaySettings)
            End If
            oData.nStartRec = oData.nRec
        End If

        ' Finalization runs when no condition fired, or when the completed step moved nStartRec
        ' past nEndRec.
        If Not bTradeCompleted Or oData.nStartRec > oData.nEndRec Then
            'Plot stops or targets alone for
            If bPlot Then
                PlotTradeStep(oData, oSystemPlot, oStopsPlotInfo, oDisplaySettings)
            End If

            If Not oData.oStrategyOrder.sSource Is Nothing Then

                ' No exit was recorded, so the trade is closed at nEndRec. The default code
                ' 496 is used when no exit code was set. For calculated periods the exit value
                ' is the base-period close matching nEndRec, not the close of oDP.
                If oData.oStrategyOrder.nExitRec <= 0 Or oData.oStrategyOrder.fExitValue <= 0 Then

                    If oData.nFinalExitCode = 0 Then
                        oData.nFinalExitCode = 496
                        oData.nFinalExitRec = oData.nEndRec
                    End If

                    'To avoid errors for any that didn't get an exit time
                    oData.oStrategyOrder.nExitRec = oData.nEndRec

                    Dim oDPForExitData As CNSDPBase
                    If oData.oDP.Period.Calculated Then
                        ' If the base-period data cannot be obtained, the sub returns here and the
                        ' closing orders, trade stats and Completed reset below are skipped.
                        oDPForExitData = oData.oDP.GetDP(EnuDPConfirmation.Standard, oData.oDP.Period.BasePeriodicity, oData.oDP.Period.BaseCompression)
                        If oDPForExitData Is Nothing Then
                            Exit Sub
                        End If
                        Dim nBaseExitRec As Integer
                        ' On the last calculated record the last base record is used directly;
                        ' otherwise the base record is matched by the close date. If no match is
                        ' found, the close of oDP is used instead.
                        If oData.nEndRec = oData.oDP.NumRec - 1 Then
                            nBaseExitRec = oDPForExitData.NumRec - 1
                        Else
                            nBaseExitRec = oDPForExitData.FindRecordByDate(oData.oDP.CloseDate(oData.nEndRec))
                        End If
                        If nBaseExitRec >= 0 Then
                            oData.oStrategyOrder.fExitValue = oDPForExitData.Close(nBaseExitRec)
                        Else
                            oData.oStrategyOrder.fExitValue = oData.oDP.Close(oData.nEndRec)
                        End If
                    Else
                        oData.oStrategyOrder.fExitValue = oData.oDP.Close(oData.nEndRec)
                    End If

                    Dim sExitName As String
                    Dim fPosnVal As Single

                    If oData.nFinalExitCode <> 496 Then
                        ' Any code other than the default 496 gets the "Order Pending" suffix in
                        ' the closing order's name.
                        sExitName = SigExitName(oData.nFinalExitCode) & TL(" - Order Pending")
                    Else
                        sExitName = SigExitName(oData.nFinalExitCode)
                    End If

                    ' If there are any virtual exits then add any final exit orders for the positions
                    For Each oPosition As CTradePlanPosition In oData.colPositions.Values

                        ' set exit value to end value for Position
                        fPosnVal = GetPositionValue(oPosition, oData.oDP, oData.nEndRec, oData.colOptionData)

                        ' Each position gets a closing order for the negative of its closable
                        ' quantity, priced at its value on nEndRec, which flattens every leg.
                        AppendOrder(oData.oStrategyOrder, oPosition, oData.oCurrentCondition, -oPosition.fClosableQuantity, oData.dStopPrice, oData.dLimitPrice, fPosnVal,
                                    oData.oStrategyOrder.nExitRec, oData.oDP.Date(oData.oStrategyOrder.nExitRec),
                                    oData.oOTDP.ArrTBO(oData.oStrategyOrder.nExitRec), oData.oTradePlan.CurrentStep, oPosition.nLegID, sExitName, oData.tCommissions, False,
                                    oData.oDP.Close(oData.oStrategyOrder.nExitRec), oData.nNumPlanOrders)
                    Next
                End If

                For Each oPosn As CTradePlanPosition In oData.colPositions.Values
                    ' Stats cover nStartRec to the exit record. The time span passed is the
                    ' difference of the ArrTBO values at those two records, not a bar count.
                    CalculateTradeStats(oPosn, oData.nStartRec, oData.oStrategyOrder.nExitRec, oPosn.fLastOrderPrice, GetPositionValue(oPosn, oData.oDP, oData.nEndRec, oData.colOptionData),
                                        oData.oOTDP.ArrTBO, oData.oDP.ProfitData, oData.tCommissions,
                                        oData.oOTDP.ArrTBO(oData.oStrategyOrder.nExitRec) - oData.oOTDP.ArrTBO(oData.nStartRec), oData.nNumBarsPerYear)
                Next

            Else

                'Indicates it was cancelled on entry
                If oData.bCancelledEntry Then
                    ' Cancelled entries collapse entry, exit and final exit onto the timeout
                    ' record. Otherwise they collapse onto nEndRec, and the first condition of
                    ' step 0 has its orders appended there, with margin then computed from them.
                    oData.nFinalExitRec = oData.nTimeoutRec
                    oData.oStrategyOrder.nEntryRec = oData.nTimeoutRec
                    oData.oStrategyOrder.nExitRec = oData.nTimeoutRec
                Else
                    oData.nFinalExitRec = oData.nEndRec
                    oData.oStrategyOrder.nEntryRec = oData.nEndRec
                    oData.oStrategyOrder.nExitRec = oData.nEndRec

                    For Each oStepOrder As ITradePlanOrder In oData.oTradePlan.Steps(0).Conditions(0).Orders
                        AppendOrder(oData.oStrategyOrder, oStepOrder, oData.oDP, oData.oTradePlan.CurrentStep, oData.oTradePlan.Steps(0).Conditions(0), oData.nNumPlanOrders)
                    Next

                    oData.oStrategyOrder.fMargin = CTradeStats.Margin(oData.oStrategyOrder.aoOrderTradePlan, 1, oData.oDP.Symbol, oData.oDP.Country, oData.oDP.Exchange)
                End If

            End If
            oData.oTradePlan.Completed = False
        Else
            If Not oData.oTradePlan.Completed Then
                'This recursive call will process the next step
                ProcessPlan(oData, bPlot, oSystemPlot, oStopsPlotInfo, oDisplaySettings)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prices one position at record nRec. Option legs use the contract stored under the position's
    ''' leg ID, which must exist in colOptionData or Item throws. Normal legs use the close, taken
    ''' from base-period data for calculated periods. Pair legs use the first or second pair close
    ''' on the record's date. Any other order class returns 0.
    ''' </summary>
    Private Function GetPositionValue(ByVal oPosition As CTradePlanPosition, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal colOptionData As SortedList(Of Integer, IOptionContract)) As Single

        If Not oPosition.oSymbolX Is Nothing Then
            With colOptionData
                Dim oOption As IOptionContract = .Item(oPosition.nLegID)
                GetPositionValue = oOption.HistClose(oDP, nRec)
            End With
        ElseIf oPosition.nOrderClass = IOrder.enuOrderClass.Normal Then
            If oDP.Period.Calculated Then
                ' This implicit conversion requires oDP to actually be a COTDPBase when the period
                ' is calculated.
                Dim oOTDP As COTDPBase = oDP
                Dim nTQRec As Integer = MoveRecordToLastOfSameDate(oOTDP, nRec)
                ' A value is only produced when nRec is not before the record returned by
                ' MoveRecordToLastOfSameDate; earlier records, a negative record or missing base
                ' data all give 0.
                If nRec < nTQRec Then
                    GetPositionValue = 0 ' in expired data
                Else
                    Dim nDPRecLastQ As Integer
                    nDPRecLastQ = MoveRecordToLastOfSameDate(oOTDP, nRec) 'get last rec of same settlement
                    If nDPRecLastQ < 0 Then                            ' if goes before start then

                        GetPositionValue = 0 ' in expired data

                    Else
                        Dim dLastQDate As Date = oDP.CloseDate(nDPRecLastQ)
                        Dim oDPPrimary As CNSDPBase = oDP.GetDP(EnuDPConfirmation.Standard, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
                        If oDPPrimary Is Nothing Then
                            GetPositionValue = 0
                        Else
                            Dim nDPPrimaryRec As Integer
                            ' As for exit values above, the last calculated record maps to the
                            ' last base record; otherwise the match is by the close date.
                            If nTQRec = oDP.NumRec - 1 Then ' if at end then use end of dp for base
                                nDPPrimaryRec = oDPPrimary.NumRec - 1
                            Else
                                nDPPrimaryRec = oDPPrimary.FindRecordByDate(dLastQDate)
                            End If
                            If nDPPrimaryRec < 0 Then
                                GetPositionValue = 0 ' in expired data
                            Else
                                GetPositionValue = oDPPrimary.Close(nDPPrimaryRec)
                            End If
                        End If
                    End If
                End If

            Else

                GetPositionValue = oDP.Close(nRec)
            End If
        ElseIf oPosition.nOrderClass = IOrder.enuOrderClass.Price1Normal Then
            GetPositionValue = oDP.PairPrice1(enuPrice.Close, oDP.Date(nRec))
        ElseIf oPosition.nOrderClass = IOrder.enuOrderClass.Price2Normal Then
            GetPositionValue = oDP.PairPrice2(enuPrice.Close, oDP.Date(nRec))
        End If
    End Function

    ''' <summary>
    ''' Returns the absolute value of the quantity change at step nStep across all legs, times each
    ''' leg's last order price. For step 0 it uses the quantity itself. Example: a leg at 2 after
    ''' step 0 and 5 after step 1 with last price 10 gives (5-2)*10=30 for step 1. Long and short
    ''' legs offset each other before Abs is applied.
    ''' </summary>
    Private Function GetPositionValueOfLastFilledOrder(ByVal colPositions As SortedList(Of Integer, CTradePlanPosition),
    ByVal oOrder As COrderStrategy, ByVal nStep As Integer) As Double
        Dim nLegID As Integer
        Dim fTotalValue As Double = 0
        Dim oPosition As CTradePlanPosition
        Dim afClosableQtyBeforeStep()() As Single = Nothing

        GetClosableQuantityForEachLegPerStep(oOrder.aoOrderTradePlan, afClosableQtyBeforeStep)

        For Each oPosition In colPositions.Values
            nLegID = oPosition.nLegID
            If nStep = 0 Then
                fTotalValue = fTotalValue + afClosableQtyBeforeStep(nStep)(nLegID) * oPosition.fLastOrderPrice
            Else
                fTotalValue = fTotalValue + (afClosableQtyBeforeStep(nStep)(nLegID) - afClosableQtyBeforeStep(nStep - 1)(nLegID)) * oPosition.fLastOrderPrice
            End If
        Next
        GetPositionValueOfLastFilledOrder = System.Math.Abs(fTotalValue)
    End Function

    ''' <summary>
    ''' Decides which condition of the current step fires first, runs its orders through
    ''' ProcessOrders, and returns True only if that condition ends up satisfied. On True,
    ''' nNextStep, nRec and possibly the entry or exit record are updated for ProcessPlan. Exit
    ''' fields are zeroed first so results from the previous step don't carry over.
    ''' </summary>
    Private Function ProcessConditions(ByVal oData As CTradePlanData) As Boolean
        Dim oPosition As CTradePlanPosition

        oData.oCurrentCondition = Nothing
        oData.nVirtualExecutedRec = 0
        oData.nVirtualExitCode = 0
        oData.nFinalExitRec = 0
        oData.nFinalExitCode = 0

        For Each oPosition In oData.colPositions.Values
            ' bAnyOpenPosition is only set to True here, when some position has any non-zero
            ' closable quantity.
            If Abs(oPosition.fClosableQuantity) > 0.0# Then
                oData.bAnyOpenPosition = True
                Exit For
            End If
        Next

        Dim tVirtualCondition As ITradeCondition = TestVirtualConditions(oData)
        Dim tOrderCondition As ITradeCondition = TestOrderConditions(oData)

        ' When both kinds fire, the earlier record wins. On the same record with both levels
        ' positive, the level nearer that bar's open wins. Example: open 100, virtual 98, order
        ' 103 gives distances 2 and 3, so the order condition is dropped. All other ties go to the
        ' order condition.
        If Not tVirtualCondition Is Nothing And Not tOrderCondition Is Nothing Then
            If oData.nVirtualExecutedRec = oData.nOrderExecutedRec And oData.dCurrentVirtualLevel > 0 And oData.dCurrentOrderLevel > 0 Then
                Dim dblOpen As Double = oData.oDP.Open(oData.nVirtualExecutedRec)
                Dim dVirtualLevelDistFromOpen As Double = Abs(oData.dCurrentVirtualLevel - dblOpen)
                If dVirtualLevelDistFromOpen < Abs(oData.dCurrentOrderLevel - dblOpen) Then
                    tOrderCondition = Nothing
                Else
                    tVirtualCondition = Nothing
                End If
            ElseIf oData.nVirtualExecutedRec < oData.nOrderExecutedRec Then
                tOrderCondition = Nothing
            Else
                tVirtualCondition = Nothing
            End If
        End If

        If Not tVirtualCondition Is Nothing Then
            oData.oCurrentCondition = tVirtualCondition

            oData.dMarketStopPrice = oData.dCurrentVirtualLevel

            oData.nFinalExitRec = oData.nVirtualExecutedRec
            oData.nFinalExitCode = oData.nVirtualExitCode
            ' A virtual condition sets the final exit record and code and moves the current record
            ' to where it executed.
            oData.nRec = oData.nVirtualExecutedRec
            oData.nPlotEndRec = oData.nVirtualExecutedRec

        ElseIf Not tOrderCondition Is Nothing Then
            oData.oCurrentCondition = tOrderCondition

            oData.nRec = oData.nStartRec
            ' For order conditions nVirtualExecutedRec is set to the order's record so the
            ' price-band handling below can use it.
            oData.nVirtualExecutedRec = oData.nOrderExecutedRec
            oData.nPlotEndRec = oData.nVirtualExecutedRec
        Else
            oData.nPlotEndRec = oData.nEndRec
        End If

        If Not (oData.oCurrentCondition Is Nothing) Then

            'If there are no entry orders that were filled and could close and there is not exit plan order then exit cannot be done at all - on unfilled entry say that too
            If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.RealTime Then
                If oData.oCurrentCondition.VirtualType = ITradeCondition.enuVirtualType.Stop_ Then
                    ' A real-time stop that fires before any plan order exists has nothing to
                    ' exit, so its exit code is cleared.
                    If oData.oStrategyOrder.aoOrderTradePlan Is Nothing OrElse Not oData.oStrategyOrder.aoOrderTradePlan.Length > 0 Then
                        oData.nFinalExitCode = 0
                    End If
                End If
            End If

            If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.RealTime OrElse
               oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.PriceBand Then

                If oData.oCurrentCondition.VirtualType = ITradeCondition.enuVirtualType.Stop_ Then
                    oData.sCondition = CType(oData.oCurrentCondition.Stop, CPlottableBase).ShortName
                ElseIf oData.oCurrentCondition.VirtualType = ITradeCondition.enuVirtualType.DotNet Then
                    oData.sCondition = "VBA"
                End If
            End If


            ProcessOrders(oData)

            If oData.oCurrentCondition.Satisfied Then

                oData.nNextStep = oData.oCurrentCondition.NextStep

                ' A final step reached while sSource is still Nothing is recorded as a cancelled
                ' entry at the current record.
                If oData.nNextStep = 0 And oData.oStrategyOrder.sSource Is Nothing Then
                    oData.oStrategyOrder.nEntryRec = oData.nRec
                    oData.bCancelledEntry = True
                ElseIf oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.PriceBand Then
                    ' Price-band conditions move the current record to their execution record, and
                    ' on the final step also fix the exit record there.
                    oData.nRec = oData.nVirtualExecutedRec
                    If oData.nNextStep = 0 Then
                        oData.oStrategyOrder.nExitRec = oData.nVirtualExecutedRec
                    End If
                End If

                Return True
            End If
        End If

        Return False

    End Function
End Class
