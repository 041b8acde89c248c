''' <summary>
''' Subclasses must supply CalculateInvestment, Clone and PositionUnit. Every other member has a
''' neutral default: no constraints, zero commission, no position increments, no advanced settings,
''' and optimization by final equity.
''' </summary>
Public MustInherit Class CSimulationMethodBase
    Inherits CPlottableBase

#Region "Public Enums"

    ''' <summary>
    ''' Values run from 0 (enuMethodID) to 43 (enuCalmarRatio), with enuLastEnum = 44 kept last.
    ''' Inserting a member shifts every later value. A new stat also needs a case in both
    ''' GetStatName and GetStatValue, or it falls to the "enuSimulationStat.?" text.
    ''' </summary>
    Public Enum enuSimulationStat As Integer

        enuMethodID = 0           ' internal unique id, set by creator, used to group parameter sets together 
        enuMethodPassed           ' 1 or 0 for method passed and failed (used to filter unwanted results)
        enuMethodName             ' human readable name of the method, also used as a key

        ' equity stats
        enuStartingEquity
        enuFinalEquity
        enuEquityHigh
        enuEquityLow

        enuNetProfit
        enuROI
        enuProfitFactor
        enuReturnDrawDownRatio
        enuSharpeRatioModified

        ' size
        enuMaxSize
        enuMaxSizeDollar
        enuMinSize
        enuMinSizeDollar
        enuAvgSize
        enuAvgSizeDollar

        ' trades
        enuNumberOfTrades
        enuHR
        enuWinLossRatio

        enuLargestWin
        enuLargestWinPercent
        enuAvgWinPercent
        enuAvgWinDollar
        enuMaxConsecutiveWins

        enuLargestLoss
        enuLargestLossPercent
        enuAvgLossDollar
        enuAvgLossPercent
        enuMaxConsecutiveLosses

        enuAvgProfitDollar
        enuAvgProfitPercent

        enuMaxDrawDownDollar
        enuMaxDrawDownPercent
        enuMaxDrawDownDate

        enuLargestLossOnEquity

        enuAvgInvestedPercent
        enuProfitStandardDeviation
        enuAvgMonthlyDrawdownPercent
        enuAvgQuarterlyDrawdownPercent
        enuAvgYearlyDrawdownPercent
        enuAvgYearlyROI
        enuCalmarRatio
        enuLastEnum
    End Enum

#End Region

    ''' <summary>
    ''' Calculates the total value of shares, both long and short, with a specified dMargin, using 
    ''' the specified current price, entry price, dShares and pricefactor. dMargin is the proportion of 
    ''' value posted as dMargin (e.g.) 0.5 = 50% owned by investor, 50% owned by loan shark. Therefore
    ''' the dMargin is the proportion of true equity in the investment.
    ''' </summary>
    ''' <remarks>
    ''' Example: if investor buys $10000 of stock with 25% dMargin, 
    ''' then post $2500 of their own money, and $7500 of borrowed money.
    ''' </remarks>
    ''' <param name="nSymbolType">The asset type, either stock, future, etc.</param>
    ''' <param name="dShares">The number of shares or amount of assets that need to be sold</param>
    ''' <param name="dEntryPrice">The entry price to be used to calculate the value of shorts</param>
    ''' <param name="dCurrentPrice">The current dPrice to be used to calculate the value</param>
    ''' <param name="dPriceFactor">The pricefactor as provided by the future.</param>
    ''' <param name="dMargin">The proportion of investment owned by the investor</param>
    ''' <returns>The value of the investment</returns>
    Protected Shared Function CalcInvestmentValue(ByVal nSymbolType As enuSymbolType _
        , ByVal dShares As Double, ByVal dEntryPrice As Double, ByVal dCurrentPrice As Double, ByVal dPriceFactor As Double, ByVal dMargin As Double) As Double

        ' long or short is determined by dblShares 
        If nSymbolType = enuSymbolType.enuSymbolTypeStock Then

            ' Stocks ignore the price factor. The value is the margin share of the entry value plus
            ' open profit, so a short is positive, e.g. -100 shares entered at 20, now 20, margin 1
            ' gives 2000. Every symbol type other than stock takes the future formula below.
            Return Math.Abs(dShares) * dMargin * dEntryPrice + (dCurrentPrice - dEntryPrice) * dShares ' calculate investment for a long or short
        Else ' some other instrument type, assume symbol type future as there are currently only 2 supported 

            ' Here dMargin is multiplied by the unit count, so it acts as a per-contract amount,
            ' and the value is margin posted plus open profit. Example: 2 contracts, margin 5000,
            ' entry 100, current 102, price factor 50 gives 2*5000 + (102-100)*50*2 = 10200. A
            ' negative dShares flips the sign of both terms.
            Return (dShares * dMargin) + ((dCurrentPrice - dEntryPrice) * dPriceFactor * dShares)
        End If
    End Function

    ' reset all local (per instrument) data, called before a new instrument is started
    Public Overridable Sub PositionReset()
    End Sub

    ' a new position is entered.   this is called BEFORE we actually enter into the equity
    ' so we don't know if this trade will be allowed
    ' this shouldn't typically be overridden, because every method should have the same position entry price
    Public Overridable Sub PositionEntered(ByVal oParameters As CEquityParameters, ByVal oDP As CNSDPBase, ByRef oEntryDetails As CEntryDetails, ByRef oEquityOrder As CEquityOrder)
    End Sub

    ' This is called AFTER the position has been closed.  We can change the equity order here if necessary.  It is "final" otherwise.
    ' will be used rarely, but might be useful for thinks like turning margin off after a previous loss (or win)
    ' do NOT change the equity object in here
    Public Overridable Sub PositionClosed(ByVal oParameters As CEquityParameters, ByVal oDP As CNSDPBase, ByVal oEntryDetails As CEntryDetails, ByRef oEquityOrder As CEquityOrder)

    End Sub

    ' we need to return true if the equity constraints are met
    ' this includes equity stats, like max drawdown
    ' by default, there are no constraints, so we return true
    Public Overridable Function ConstraintsMet(ByVal oEquityBase As CEquityRunDetails, ByVal oStats As CEquityStatistics) As Boolean
        ' The default accepts every run, so nothing is filtered unless a subclass overrides this.
        Return True
    End Function

    ' we need to return true if the equity run is better then the best run
    ' by default, this is a higher net profit, but it could be something else
    ' such as higher return/drawdownratio, higher net profit
    Public Overridable Function Optimized(ByVal oEquityBase As CEquityRunDetails, ByVal oStats As CEquityStatistics, ByVal oBestEquity As CEquityRunDetails, ByVal oBestStats As CEquityStatistics) As Boolean
        ' Only final equity is compared, and both stats objects are ignored. A tie returns False,
        ' so the earlier best run is kept. oBestEquity must not be Nothing.
        Return oEquityBase.dCurrentEquity > oBestEquity.dCurrentEquity
    End Function

    ' calculate commissions for an entry/exit
    ' override if necessary
    Public Overridable Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal oCommissions As ICommissions, ByVal oEntryDetails As CEntryDetails, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean, ByVal oDP As CNSDPBase) As Double
        ' The default charges nothing for both entries and exits, and none of the arguments are
        ' read.
        Return 0  ' default of zero
    End Function

    ' adjust the initial equity.  This is called AFTER the position sizes have been checked, so it shouldn't matter
    ' this is an advanced settings for specific equity methods
    Public Overridable Sub AdjustEquity(ByRef oEquityBase As CEquityRunDetails)
    End Sub

    ''' <summary>
    ''' Defaults to False, matching the empty EditAdvancedSettings below. A subclass that returns
    ''' True should override both.
    ''' </summary>
    Public Overridable ReadOnly Property HasAdvancedSettings() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable Sub EditAdvancedSettings()
        ' no advanced settings available, intentionally left blank 
    End Sub

    ' This determines if we'll attempt to change try the parameter value during
    ' an optimization run. This value is not persistent, so it should always be set false
    ' if there are no parameters to change.
    Protected mbOptimize As Boolean
    ''' <summary>
    ''' Only backs mbOptimize, which subclasses can also set directly because it is Protected.
    ''' </summary>
    Public Property Optimize() As Boolean
        Get
            Return mbOptimize
        End Get
        Set(ByVal value As Boolean)
            mbOptimize = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the investment for the next order. Subclasses decide the units and how dMargin and
    ''' the order arrays are used.
    ''' </summary>
    Public MustOverride Function CalculateInvestment(ByVal oDP As CNSDPBase, ByVal oParameters As CEquityParameters, ByVal oEquityRunDetails As CEquityRunDetails, ByVal aoEquityOrder() As CEquityOrder, ByVal dMargin As Double, ByVal aoAllEquityOrder() As CEquityOrder) As Double

    ' create a copy of the class, but not necessarily the DP,
    ' this is required for the optimization code because many of the items need unique
    ' instances for each thread.  this does NOT need to create a copy of all contained DP, but probably should.
    ' what is that is a collection of some sort.  again, don't need to, but should.
    ' NOTE: THE PARAMETERS SHOULD BE THE SAME IF YOU SET THE BWITHDEFAULTPARAMS FLAG FALSE!
    '       THIS IS ONLY USEFUL IF YOU ARE CREATING A UNIQUE CLASS FOR OPTIMIZATION!
    Public MustOverride Function Clone(ByVal bWithDefaultParams As Boolean) As CSimulationMethodBase

    ' defines how much we should increment the position, in some unit we know, probably the units
    ' 0 means don't bother checking for an increment
    Public Overridable ReadOnly Property GetPositionIncrement() As Single
        Get
            ' The base returns 0, which turns increment checking off. A subclass that enables
            ' increments also needs a nonzero GetIncrementThreshold.
            Return 0
        End Get
    End Property

    ' defines the threshold at which we should increment the position
    ' increment by the unit every this many increments, could be expressed as dollars
    ' so an increment of 1 unit, with a multiplier 5000 means we would increment the base position
    ' by one for every 5000 overages on the equity.
    ' 0 means don't bother checking for an increment
    Public Overridable ReadOnly Property GetIncrementThreshold() As Single
        Get
            ' The base returns 0, which turns threshold checking off. Example: an increment of 1
            ' with a threshold of 5000 and equity 15000 above the base adds 3 units.
            Return 0
        End Get
    End Property

    ' define if we need the settings button, by default it is not shown
    ' advanced parameters should be used for more complicated settings automatically generated code can't handle
    ' IF YOU DO NOT SHOW THE SETTINGS BUTTON, YOU MUST HANDLE ALL DEFAULT EQUITIES YOURSELF
    Public Overridable ReadOnly Property ShowSettingsButton() As Boolean
        Get
            ' Defaults to False. Per the note above, a subclass that keeps this False must then
            ' handle all default equities itself.
            Return False
        End Get
    End Property

    Public MustOverride ReadOnly Property PositionUnit() As enuPositionUnit


    ' display the contents of the stats in the listbox
    ' this is not really a member, but it's something all extending classes will want to have anyway
    Public Overridable Sub DisplayStatistics(ByVal ctlStatistics As IOTListBoxOwnerDrawn, ByVal oDP As COTDPBase, ByVal oCalc As CCalculationsBase, ByVal oStats As CEquityStatistics)
        ' call the other one to display stats
        DisplayStatistics(ctlStatistics, oStats)
    End Sub

    ' display the contents of the stats in the listbox
    ' this is not really a member, but it's something all extending classes will want to have anyway
    Public Shared Sub DisplayStatistics(ByVal ctlStatistics As IOTListBoxOwnerDrawn, ByVal oStats As CEquityStatistics)
        ' A missing list returns before anything is cleared or begun, so no EndUpdate is owed.
        If ctlStatistics Is Nothing Then
            Return ' no list specified
        End If

        ' The list is cleared before BeginUpdate. Both branches below end with EndUpdate so the
        ' pair always matches.
        ctlStatistics.Clear() ' clear the current list
        ctlStatistics.BeginUpdate() ' begin update of listbox

        ' When there are no stats, a single message is shown in place of the report. Unlike a
        ' missing list, this still clears and redraws.
        If oStats Is Nothing Then ' no stats
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
            ctlStatistics.Add(modLocalize.TL("No stats to display!"), "", FontStyle.Bold, Drawing.Color.DarkBlue)
            ctlStatistics.EndUpdate()
            ' completed!
        Else ' do the stats

            ' title
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
            ' The method name comes straight from oStats, not through modLocalize.TL, so it is
            ' shown untranslated.
            ctlStatistics.Add(oStats.sMethodName, "", FontStyle.Bold, Drawing.Color.DarkBlue)
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)

            ' starting and ending equity
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
            ctlStatistics.Add(modLocalize.TL("Equity"), "", FontStyle.Bold, Drawing.Color.DarkBlue)
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            ' Sections are listed in report order, not enum order. MethodID and Passed are never
            ' shown here.
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuStartingEquity), GetStatValue(oStats, enuSimulationStat.enuStartingEquity))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuEquityHigh), GetStatValue(oStats, enuSimulationStat.enuEquityHigh))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuEquityLow), GetStatValue(oStats, enuSimulationStat.enuEquityLow))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuFinalEquity), GetStatValue(oStats, enuSimulationStat.enuFinalEquity))

            ' money stats
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
            ctlStatistics.Add(modLocalize.TL("Equity Analysis"), "", FontStyle.Bold, Drawing.Color.DarkBlue)
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuNetProfit), GetStatValue(oStats, enuSimulationStat.enuNetProfit))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuROI), GetStatValue(oStats, enuSimulationStat.enuROI))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxDrawDownDollar), GetStatValue(oStats, enuSimulationStat.enuMaxDrawDownDollar))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxDrawDownPercent), GetStatValue(oStats, enuSimulationStat.enuMaxDrawDownPercent))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxDrawDownDate), GetStatValue(oStats, enuSimulationStat.enuMaxDrawDownDate))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuLargestLossOnEquity), GetStatValue(oStats, enuSimulationStat.enuLargestLossOnEquity))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuProfitFactor), GetStatValue(oStats, enuSimulationStat.enuProfitFactor))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuReturnDrawDownRatio), GetStatValue(oStats, enuSimulationStat.enuReturnDrawDownRatio))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuSharpeRatioModified), GetStatValue(oStats, enuSimulationStat.enuSharpeRatioModified))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgYearlyROI), GetStatValue(oStats, enuSimulationStat.enuAvgYearlyROI))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgYearlyDrawdownPercent), GetStatValue(oStats, enuSimulationStat.enuAvgYearlyDrawdownPercent))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuCalmarRatio), GetStatValue(oStats, enuSimulationStat.enuCalmarRatio))

            ' money stats
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
            ctlStatistics.Add(modLocalize.TL("Position Size"), "", FontStyle.Bold, Drawing.Color.DarkBlue)
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxSize), GetStatValue(oStats, enuSimulationStat.enuMaxSize))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxSizeDollar), GetStatValue(oStats, enuSimulationStat.enuMaxSizeDollar))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMinSize), GetStatValue(oStats, enuSimulationStat.enuMinSize))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMinSizeDollar), GetStatValue(oStats, enuSimulationStat.enuMinSizeDollar))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgSize), GetStatValue(oStats, enuSimulationStat.enuAvgSize))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgSizeDollar), GetStatValue(oStats, enuSimulationStat.enuAvgSizeDollar))

            ' position stats
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
            ctlStatistics.Add(modLocalize.TL("Trades"), "", FontStyle.Bold, Drawing.Color.DarkBlue)
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuNumberOfTrades), GetStatValue(oStats, enuSimulationStat.enuNumberOfTrades))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuHR), GetStatValue(oStats, enuSimulationStat.enuHR))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuWinLossRatio), GetStatValue(oStats, enuSimulationStat.enuWinLossRatio))

            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuLargestWin), GetStatValue(oStats, enuSimulationStat.enuLargestWin))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuLargestWinPercent), GetStatValue(oStats, enuSimulationStat.enuLargestWinPercent))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgWinDollar), GetStatValue(oStats, enuSimulationStat.enuAvgWinDollar))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgWinPercent), GetStatValue(oStats, enuSimulationStat.enuAvgWinPercent))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxConsecutiveWins), GetStatValue(oStats, enuSimulationStat.enuMaxConsecutiveWins))

            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuLargestLoss), GetStatValue(oStats, enuSimulationStat.enuLargestLoss))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuLargestLossPercent), GetStatValue(oStats, enuSimulationStat.enuLargestLossPercent))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgLossDollar), GetStatValue(oStats, enuSimulationStat.enuAvgLossDollar))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgLossPercent), GetStatValue(oStats, enuSimulationStat.enuAvgLossPercent))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxConsecutiveLosses), GetStatValue(oStats, enuSimulationStat.enuMaxConsecutiveLosses))

            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgProfitDollar), GetStatValue(oStats, enuSimulationStat.enuAvgProfitDollar))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgProfitPercent), GetStatValue(oStats, enuSimulationStat.enuAvgProfitPercent))


            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgInvestedPercent), GetStatValue(oStats, enuSimulationStat.enuAvgInvestedPercent))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuProfitStandardDeviation), GetStatValue(oStats, enuSimulationStat.enuProfitStandardDeviation))

            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
            ctlStatistics.Add(modLocalize.TL("Simulation Parameters"), "", FontStyle.Bold, Drawing.Color.DarkBlue)
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            ' Runs nNumParams times and indexes asNames, abStringType and either asValues or
            ' afValues. Each of these arrays must hold at least nNumParams entries. With zero
            ' parameters only the section header is shown.
            For Parameters As Integer = 0 To oStats.tOptimizedParams.nNumParams - 1
                ' Name, Value
                If oStats.tOptimizedParams.abStringType(Parameters) Then ' value is string 
                    ctlStatistics.Add(oStats.tOptimizedParams.asNames(Parameters), oStats.tOptimizedParams.asValues(Parameters))

                Else ' add number 
                    ' "0.#" keeps at most one decimal and drops the point when it is zero, e.g.
                    ' 2.75 shows as "2.8" and 3 shows as "3".
                    ctlStatistics.Add(oStats.tOptimizedParams.asNames(Parameters), Format(oStats.tOptimizedParams.afValues(Parameters), "0.#"))
                End If

            Next

            ctlStatistics.EndUpdate()
        End If
    End Sub

    ' get the stat name corresponding to the stat number
    Public Shared Function GetStatName(ByVal nStat As enuSimulationStat) As String
        ' MethodID, Passed and enuLastEnum return fixed untranslated names. All other known stats
        ' pass through modLocalize.TL.
        Select Case nStat

            Case enuSimulationStat.enuMethodID
                Return "MethodID"
            Case enuSimulationStat.enuMethodPassed
                Return "Passed"
            Case enuSimulationStat.enuMethodName
                Return modLocalize.TL("Method Name")

            Case enuSimulationStat.enuStartingEquity
                Return modLocalize.TL("Starting Equity")
            Case enuSimulationStat.enuEquityHigh
                Return modLocalize.TL("High Equity")
            Case enuSimulationStat.enuEquityLow
                Return modLocalize.TL("Low Equity")
            Case enuSimulationStat.enuFinalEquity
                Return modLocalize.TL("Final Equity")

            Case enuSimulationStat.enuNetProfit
                Return modLocalize.TL("Net Profit")
            Case enuSimulationStat.enuROI
                Return modLocalize.TL("ROI")
            Case enuSimulationStat.enuProfitFactor
                Return modLocalize.TL("Profit Factor")
            Case enuSimulationStat.enuReturnDrawDownRatio
                Return modLocalize.TL("Return-Drawdown Ratio")
            Case enuSimulationStat.enuSharpeRatioModified
                Return modLocalize.TL("Modified Sharpe Ratio")
            Case enuSimulationStat.enuLargestLossOnEquity
                Return modLocalize.TL("Largest Loss On Equity")

            Case enuSimulationStat.enuAvgSize
                Return modLocalize.TL("Avg Size")
            Case enuSimulationStat.enuAvgSizeDollar
                Return modLocalize.TL("Avg Size $")

            Case enuSimulationStat.enuMaxSize
                Return modLocalize.TL("Max Size")
            Case enuSimulationStat.enuMaxSizeDollar
                Return modLocalize.TL("Max Size $")

            Case enuSimulationStat.enuMinSize
                Return modLocalize.TL("Min Size")
            Case enuSimulationStat.enuMinSizeDollar
                Return modLocalize.TL("Min Size $")

            Case enuSimulationStat.enuNumberOfTrades
                Return modLocalize.TL("Number of Trades")
            Case enuSimulationStat.enuHR
                Return modLocalize.TL("Percent Profitable")
            Case enuSimulationStat.enuWinLossRatio
                Return modLocalize.TL("Win-Loss ratio")

            Case enuSimulationStat.enuLargestWin
                Return modLocalize.TL("Largest Win")
            Case enuSimulationStat.enuLargestWinPercent
                Return modLocalize.TL("Largest Win %")
            Case enuSimulationStat.enuAvgWinDollar
                Return modLocalize.TL("Average Win")
            Case enuSimulationStat.enuAvgWinPercent
                Return modLocalize.TL("Average Win %")
            Case enuSimulationStat.enuMaxConsecutiveWins
                Return modLocalize.TL("Max Consecutive Wins")


            Case enuSimulationStat.enuLargestLoss
                Return modLocalize.TL("Largest Loss")
            Case enuSimulationStat.enuLargestLossPercent
                Return modLocalize.TL("Largest Loss %")
            Case enuSimulationStat.enuAvgLossDollar
                Return modLocalize.TL("Average Loss")
            Case enuSimulationStat.enuAvgLossPercent
                Return modLocalize.TL("Average Loss %")
            Case enuSimulationStat.enuMaxConsecutiveLosses
                Return modLocalize.TL("Max Consecutive Losses")

            Case enuSimulationStat.enuAvgProfitDollar
                Return modLocalize.TL("Average Profit")
            Case enuSimulationStat.enuAvgProfitPercent
                Return modLocalize.TL("Average Profit %")

            Case enuSimulationStat.enuMaxDrawDownDollar
                Return modLocalize.TL("Max Drawdown")
            Case enuSimulationStat.enuMaxDrawDownPercent
                Return modLocalize.TL("Max Drawdown %")
            Case enuSimulationStat.enuMaxDrawDownDate
                Return modLocalize.TL("Max Drawdown % Date")

            Case enuSimulationStat.enuAvgMonthlyDrawdownPercent
                Return modLocalize.TL("Avg Monthly Drawdown %")
            Case enuSimulationStat.enuAvgQuarterlyDrawdownPercent
                Return modLocalize.TL("Avg Quarterly Drawdown %")
            Case enuSimulationStat.enuAvgYearlyDrawdownPercent
                Return modLocalize.TL("Avg Ann MDD")

            Case enuSimulationStat.enuAvgYearlyROI
                Return modLocalize.TL("Avg Ann ROI")

            Case enuSimulationStat.enuCalmarRatio
                Return modLocalize.TL("Calmar Ratio")

            Case enuSimulationStat.enuAvgInvestedPercent
                Return modLocalize.TL("Average Invested %")
            Case enuSimulationStat.enuProfitStandardDeviation
                Return modLocalize.TL("Profit Standard Deviation")

            Case enuSimulationStat.enuLastEnum
                Return "enuLastEnum"

            ' Integer values outside the enum still produce text, e.g. 99 gives
            ' "enuSimulationStat.? (99)".
            Case Else
                Return "enuSimulationStat.? (" & CInt(nStat) & ")"
        End Select
    End Function

    ' get the format of the stat corresponding to the stat number
    Public Shared Function GetStatValue(ByVal oStats As CEquityStatistics, ByVal nStat As enuSimulationStat) As String
        ' Currency values are the current culture's symbol followed by a whole-number format.
        ' Example: -250.4 becomes "$-250" under a dollar culture, with the minus after the symbol.
        Dim sCurrency As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol

        ' depending on the enum, return a different value
        Select Case nStat

            ' These cases return fixed text without reading oStats. Every other stat except
            ' enuLastEnum and unknown values reads oStats, so it must not be Nothing there.
            Case enuSimulationStat.enuMethodID
                Return "(unknown)"
            Case enuSimulationStat.enuMethodPassed
                Return "(unknown)"
            Case enuSimulationStat.enuMethodName
                Return oStats.sMethodName


            Case enuSimulationStat.enuStartingEquity
                Return sCurrency & Format(oStats.dblStartingEquity, "0")
            Case enuSimulationStat.enuEquityHigh
                Return sCurrency & Format(oStats.dblEquityHigh, "0")
            Case enuSimulationStat.enuEquityLow
                Return sCurrency & Format(oStats.dblEquityLow, "0")
            Case enuSimulationStat.enuFinalEquity
                Return sCurrency & Format(oStats.dblEndingEquity, "0")

            Case enuSimulationStat.enuNetProfit
                Return sCurrency & Format(oStats.dblNetProfit, "0")
            Case enuSimulationStat.enuROI
                ' The "Percent" named format multiplies by 100 and keeps two decimals, e.g. 0.1234
                ' shows as "12.34%", so the stored value is a fraction.
                Return Format(oStats.fROI, "Percent")
            Case enuSimulationStat.enuProfitFactor
                Return Format(oStats.fProfitFactor, "0.00")
            Case enuSimulationStat.enuReturnDrawDownRatio
                Return Format(oStats.fReturnDrawDownRatio, "0.00")
            Case enuSimulationStat.enuSharpeRatioModified
                Return Format(oStats.fSharpeRatioModified, "0.00")
            Case enuSimulationStat.enuLargestLossOnEquity
                Return Format(oStats.fLargestLossOnEquity, "Percent")

            Case enuSimulationStat.enuMinSize
                Return Format(oStats.dblMinSizeShares, "0")
            Case enuSimulationStat.enuMaxSize
                Return Format(oStats.dblMaxSizeShares, "0")
            Case enuSimulationStat.enuAvgSize
                Return Format(oStats.dblAvgSizeShares, "0")

            Case enuSimulationStat.enuMinSizeDollar
                Return sCurrency & Format(oStats.dblMinSizeDollar, "0")
            Case enuSimulationStat.enuMaxSizeDollar
                Return sCurrency & Format(oStats.dblMaxSizeDollar, "0")
            Case enuSimulationStat.enuAvgSizeDollar
                Return sCurrency & Format(oStats.dblAvgSizeDollar, "0")

            Case enuSimulationStat.enuNumberOfTrades
                Return oStats.nNumberOfTrades.ToString()


            Case enuSimulationStat.enuHR
                ' The "0.0%" pattern also multiplies by 100, e.g. 0.5678 shows as "56.8%", so
                ' percentage stats are stored as fractions, not as whole percents.
                Return Format(oStats.dblHR, "0.0%")
            Case enuSimulationStat.enuWinLossRatio
                Return Format(oStats.fWinLossRatio, "0.0")

            Case enuSimulationStat.enuLargestWin
                Return sCurrency & Format(oStats.dblLargestWin, "0")
            Case enuSimulationStat.enuLargestWinPercent
                Return Format(oStats.fLargestWinPercent, "0.0%")
            Case enuSimulationStat.enuAvgWinPercent
                Return Format(oStats.dblAvgWinPercent, "0.0%")
            Case enuSimulationStat.enuAvgWinDollar
                Return sCurrency & Format(oStats.dblAvgWinDollar, "0")
            Case enuSimulationStat.enuMaxConsecutiveWins
                Return oStats.nMaxConsecutiveWins.ToString()

            Case enuSimulationStat.enuLargestLoss
                Return sCurrency & Format(oStats.dblLargestLoss, "0")
            Case enuSimulationStat.enuLargestLossPercent
                Return Format(oStats.fLargestLossPercent, "0.0%")
            Case enuSimulationStat.enuAvgLossDollar
                Return sCurrency & Format(oStats.dblAveLossDollar, "0")
            Case enuSimulationStat.enuAvgLossPercent
                Return Format(oStats.dblAvgLossPercent, "0.0%")
            Case enuSimulationStat.enuMaxConsecutiveLosses
                Return oStats.nMaxConsecutiveLosses.ToString()

            Case enuSimulationStat.enuAvgProfitDollar
                Return sCurrency & Format(oStats.dblAvgGainDollar, "0")
            Case enuSimulationStat.enuAvgProfitPercent
                Return Format(oStats.fAvgGainPercent, "Percent")
            Case enuSimulationStat.enuProfitStandardDeviation
                Return Format(oStats.fGainStandardDeviation, "Percent")

            Case enuSimulationStat.enuMaxDrawDownDollar
                Return sCurrency & Format(oStats.dblMaxDrawDownDollar, "0")
            Case enuSimulationStat.enuMaxDrawDownPercent
                Return Format(oStats.fMaxDrawDownPercent, "0.0%")
            Case enuSimulationStat.enuMaxDrawDownDate
                ' GeneralDate omits the time part when it is midnight, so date-only drawdown dates
                ' show just the date.
                Return FormatDateTime(oStats.dMaxDrawDownDate, DateFormat.GeneralDate)
            Case enuSimulationStat.enuAvgYearlyDrawdownPercent
                Return Format(oStats.fAvgYearlyDrawdownPercent, "0.0%")
            Case enuSimulationStat.enuAvgQuarterlyDrawdownPercent
                Return Format(oStats.fAvgQuarterlyDrawdownPercent, "0.0%")
            Case enuSimulationStat.enuAvgMonthlyDrawdownPercent
                Return Format(oStats.fAvgMonthlyDrawdownPercent, "0.0%")

            Case enuSimulationStat.enuAvgInvestedPercent
                Return Format(oStats.fAvgInvestedPercent, "0.0%")

            Case enuSimulationStat.enuAvgYearlyROI
                Return Format(oStats.fAvgYealryROI, "0.0%")

            Case enuSimulationStat.enuCalmarRatio
                Return Format(oStats.fCalmarRatio, "0.00")

            Case enuSimulationStat.enuLastEnum
                Return "enuLastEnum"


            Case Else
                Return "enuSimulationStat.? (" & CInt(nStat) & ")"
        End Select
    End Function



End Class
