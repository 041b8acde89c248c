' Holds one trade's dates, direction, margin, price extremes and array of trade plans, and derives
' per-trade statistics from them. ToBinary and FromBinary persist the record and must write and
' read the same fields in the same order, with each trade plan serialized between the count and
' the price extremes by its own methods. Profit, percent, investment, drawdown, efficiency and
' unrealized gain figures are delegated to shared COrders routines, which receive either the plan
' array or the record itself. Bars in trade, exposure and commissions are computed locally by
' walking the plans in array order. APR combines PctNetProfit with BarsInTrade, and Exposure
' divides by LargestInvestment.
Imports CallaRo
Public Class COrderRecord
    'Variables almost always set first
    Public dEntryDate As Date
    Public dSigEntryDate As Date                'The date that the signal to entry is calculated, prior to position calculation
    Public dExitDate As Date
    Public dSigExitDate As Date                 'The date that the signal to exit is calculated, prior to position calculation
    Public dMargin As Double
    Public bLong As Boolean
    Public fEntryValue As Single
    Public fExitValue As Single

    'Set when order is opened
    Public nNumOrderTradePlan As Integer
    ''' <summary>
    ''' nNumOrderTradePlan must equal the array length, because ToBinary writes the count and then
    ''' every element, while FromBinary and Clone trust the count to size and fill the array.
    ''' </summary>
    Public aoOrderTradePlan() As CallaRo.COrderTradePlan
    ''' <summary>
    ''' The extremes reached while the order was open are passed unchanged to WDD, Efficiency and
    ''' UnrealizedGain.
    ''' </summary>
    Public fHighestHigh As Single
    Public fLowestLow As Single
    Public nADV As Integer
    ''' <summary>
    ''' Persisted as a single byte, so only enum values from 0 to 255 can be written.
    ''' </summary>
    Public nTestPeriod As CallaRo.enuTestPeriod
    Public sSource As String
    '*************************************************************************************************
    '* To Binary
    '*************************************************************************************************
    Friend Sub ToBinary(ByVal oBin As IO.BinaryWriter, ByVal oConditionMgr As CallaRo.CConditionManager)

        ' Dates are stored as OLE Automation doubles so FromBinary can rebuild them with
        ' Date.FromOADate; any new field must be added at the same position in both methods.
        oBin.Write(dEntryDate.ToOADate)
        oBin.Write(dSigEntryDate.ToOADate)
        oBin.Write(dExitDate.ToOADate)
        oBin.Write(dSigExitDate.ToOADate)
        oBin.Write(dMargin)
        oBin.Write(bLong)
        oBin.Write(nNumOrderTradePlan)
        ' When the array is Nothing no plan bytes are written, so the count written above must be
        ' zero in that case for FromBinary to stay aligned with the stream.
        If Not aoOrderTradePlan Is Nothing Then
            Dim nOTP As Integer
            For nOTP = 0 To aoOrderTradePlan.Length - 1
                aoOrderTradePlan(nOTP).ToBinary(oBin, oConditionMgr)
            Next
        End If
        oBin.Write(fHighestHigh)
        oBin.Write(fLowestLow)
        oBin.Write(nADV)
        ' CByte throws an OverflowException for values outside 0 to 255.
        oBin.Write(CByte(nTestPeriod))
        oBin.Write(fEntryValue)
        oBin.Write(fExitValue)
        ' A Nothing source is written as an empty string, so after a round trip sSource is ""
        ' rather than Nothing.
        oBin.Write(If(sSource Is Nothing, String.Empty, sSource))


    End Sub

    '*************************************************************************************************
    '* From Binary
    '*************************************************************************************************
    Friend Sub FromBinary(ByVal oBin As IO.BinaryReader, ByVal oConditionMgr As CallaRo.CConditionManager)

        dEntryDate = Date.FromOADate(oBin.ReadDouble)
        dSigEntryDate = Date.FromOADate(oBin.ReadDouble)
        dExitDate = Date.FromOADate(oBin.ReadDouble)
        dSigExitDate = Date.FromOADate(oBin.ReadDouble)
        dMargin = oBin.ReadDouble()
        bLong = oBin.ReadBoolean
        nNumOrderTradePlan = oBin.ReadInt32
        ' With a count of zero the upper bound is -1, which gives an empty array rather than
        ' Nothing; the Length checks in the statistics treat both as having no plans.
        ReDim aoOrderTradePlan(nNumOrderTradePlan - 1)
        Dim n As Integer
        For n = 0 To nNumOrderTradePlan - 1
            ' Each plan is created before its FromBinary call reads its own bytes, so the reader
            ' is positioned at fHighestHigh only after all plans are consumed.
            aoOrderTradePlan(n) = New COrderTradePlan
            aoOrderTradePlan(n).FromBinary(oBin, oConditionMgr)
        Next n
        fHighestHigh = oBin.ReadSingle
        fLowestLow = oBin.ReadSingle
        nADV = oBin.ReadInt32
        ' The stored byte is widened back to the enum.
        nTestPeriod = oBin.ReadByte
        fEntryValue = oBin.ReadSingle
        fExitValue = oBin.ReadSingle
        sSource = oBin.ReadString
    End Sub

    '*************************************************************************************************
    '* Clone
    '*************************************************************************************************
    Public Function Clone() As COrderRecord

        Dim oOrderRecordClone As COrderRecord = New COrderRecord
        Dim n As Integer

        With oOrderRecordClone
            .nTestPeriod = Me.nTestPeriod
            .dEntryDate = Me.dEntryDate
            .dSigEntryDate = Me.dSigEntryDate
            .dExitDate = Me.dExitDate
            .dSigExitDate = Me.dSigExitDate
            .dMargin = Me.dMargin
            .bLong = Me.bLong
            .nNumOrderTradePlan = Me.nNumOrderTradePlan
            .fEntryValue = Me.fEntryValue
            .fExitValue = Me.fExitValue
            .fHighestHigh = Me.fHighestHigh
            .fLowestLow = Me.fLowestLow
            .nADV = Me.nADV
            .sSource = Me.sSource

            ' Sizing uses the count, not the source array's length, and a count of zero leaves the
            ' clone's array Nothing.
            If .nNumOrderTradePlan > 0 Then
                .aoOrderTradePlan = New CallaRo.COrderTradePlan(.nNumOrderTradePlan - 1) {}

                For n = 0 To .nNumOrderTradePlan - 1
                    ' Each plan goes through its own Clone instead of the clone sharing the
                    ' source's array reference.
                    .aoOrderTradePlan(n) = Me.aoOrderTradePlan(n).Clone
                Next n
            End If
        End With

        Return oOrderRecordClone
    End Function
    Public ReadOnly Property IsLong() As Boolean
        Get
            Return bLong
        End Get
    End Property

    '*************************************************************************************************
    '* EntryValue
    '*************************************************************************************************
    Friend ReadOnly Property EntryValue() As Single
        Get
            ' Returning Nothing from a Single property yields 0, so a record without plans reports
            ' an entry value of 0 whatever fEntryValue holds.
            If aoOrderTradePlan Is Nothing Then Return Nothing
            If aoOrderTradePlan.Length <= 0 Then Return Nothing

            Return fEntryValue

        End Get
    End Property

    '*************************************************************************************************
    '* ExitValue
    '*************************************************************************************************
    Friend ReadOnly Property ExitValue() As Single
        Get
            ' As with EntryValue, no plans gives 0.
            If aoOrderTradePlan Is Nothing Then Return Nothing
            If aoOrderTradePlan.Length <= 0 Then Return Nothing

            Return fExitValue

        End Get
    End Property

    '*************************************************************************************************
    '* GrossProfit
    '*************************************************************************************************
    Public Function GrossProfit(ByVal nSymbolType As CallaRo.enuSymbolType,
                                ByVal dPriceFactor As Double) As Single
        ' Gross and net profit differ only in the fourth argument, False here and True in
        ' NetProfit; both pass True as the fifth.
        Return COrders.CalculateProfit(aoOrderTradePlan,
                                       nSymbolType,
                                       dPriceFactor,
                                       False,
                                       True)

    End Function

    '*************************************************************************************************
    '* NetProfit
    '*************************************************************************************************
    Public Function NetProfit(ByVal nSymbolType As CallaRo.enuSymbolType,
                              ByVal dPriceFactor As Double) As Single

        Return COrders.CalculateProfit(aoOrderTradePlan,
                                       nSymbolType,
                                       dPriceFactor,
                                       True,
                                       True)

    End Function

    '*************************************************************************************************
    '* PctGrossProfit
    '*************************************************************************************************
    Public Function PctGrossProfit(ByVal sSymbol As String,
                          ByVal sCountry As String,
                          ByVal sExchange As String,
                          ByVal nSymbolType As CallaRo.enuSymbolType,
                          ByVal dPriceFactor As Double) As Single

        ' The fraction from CalculateProfitPercent is scaled to a percentage, so 0.052 becomes
        ' 5.2.
        Return COrders.CalculateProfitPercent(aoOrderTradePlan,
                                                       sSymbol,
                                                       sCountry,
                                                       sExchange,
                                                       nSymbolType,
                                                       dPriceFactor,
                                                       dMargin,
                                                       False) * 100
    End Function
    Public Function PctNetProfit(ByVal sSymbol As String,
                          ByVal sCountry As String,
                          ByVal sExchange As String,
                          ByVal nSymbolType As CallaRo.enuSymbolType,
                          ByVal dPriceFactor As Double) As Single
        ' Same as PctGrossProfit but with True as the last argument; APR uses this net figure.
        Return COrders.CalculateProfitPercent(aoOrderTradePlan,
                                                       sSymbol,
                                                       sCountry,
                                                       sExchange,
                                                       nSymbolType,
                                                       dPriceFactor,
                                                       dMargin,
                                                       True) * 100

    End Function

    '*************************************************************************************************
    '* Purpose:  PctNetProfitSimple calculates the unweighted percent net profit from the TradePlans.
    '*************************************************************************************************
    Friend Function PctNetProfitSimple(ByVal oOrderData As COrderData, ByVal nNumBarsPerYear As Integer) As Single

        Dim fPctNetProfit As Single
        Dim enuSigSign As PelviLix.modSignals.enuSigSign
        Dim oProfitData As New PelviLix.CProfitData

        '******* Set a few basic params
        If Me.IsLong Then
            enuSigSign = PelviLix.modSignals.enuSigSign.eBuy
        Else
            enuSigSign = PelviLix.modSignals.enuSigSign.eSell
        End If

        '******* Calculate the Net Profit
        oProfitData.SymbolType = oOrderData.nSymbolType
        oProfitData.CurrencyIndicator = oOrderData.nCurrencyIndicator
        oProfitData.PriceFactor = oOrderData.dPriceFactor
        ' The first plan's exchange rate is read here, so this method needs at least one plan; a
        ' Nothing or empty array throws.
        oProfitData.SetCalculatedFields(Me.dMargin, Me.aoOrderTradePlan(0).fExchangeRate)

        ' The returned value comes from the unweighted calculation only, scaled from a fraction to
        ' a percentage.
        fPctNetProfit = COrders.CalculateProfitPercentUnWeighted(aoOrderTradePlan,
                                                       oOrderData.sSymbol,
                                                       oOrderData.sCountry,
                                                       oOrderData.sExchange,
                                                       oOrderData.nSymbolType,
                                                       oOrderData.dPriceFactor,
                                                       dMargin, True) * 100

        Return fPctNetProfit

    End Function

    '*************************************************************************************************
    '* BarsInTrade
    '*************************************************************************************************
    Public Function BarsInTrade() As Integer

        ' Return Nothing in an Integer function yields 0, so a record without plans reports 0 bars
        ' rather than the minimum of 1 applied below.
        If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then Return Nothing

        Dim n As Integer
        Dim nMaxBarsInTrade As Integer
        ' Maps each leg ID to the index of the first plan seen for that leg, so later steps of the
        ' same leg are measured from that first plan.
        Dim oLegIndices As SortedList = New SortedList

        '******* Enumerate the Legs in the OrderTradePlan
        '******* Since the multiple orders within the OrderTradePlan are by leg and step we need to ignore the
        '******* steps to determine the maximum bars in trade.
        For n = 0 To aoOrderTradePlan.Length - 1

            If oLegIndices.ContainsKey(aoOrderTradePlan(n).nLegID) Then
                ' For example, if leg 1 first appears with nTBO 10 and a later plan of leg 1 has
                ' nTBO 25, the candidate is 15; the largest such difference over all legs is kept.
                If nMaxBarsInTrade < aoOrderTradePlan(n).nTBO - aoOrderTradePlan(CInt(oLegIndices(aoOrderTradePlan(n).nLegID))).nTBO Then
                    nMaxBarsInTrade = aoOrderTradePlan(n).nTBO - aoOrderTradePlan(CInt(oLegIndices(aoOrderTradePlan(n).nLegID))).nTBO
                End If
            Else
                oLegIndices.Add(aoOrderTradePlan(n).nLegID, n)
            End If

        Next n

        '******* Bars in trade must be a minimum of one bar or it will cause a divide by zero error.
        If nMaxBarsInTrade = 0 Then nMaxBarsInTrade = 1
        ' A single plan, or legs whose plans all share one nTBO, end at 1 bar so APR can divide by
        ' the result.
        Return nMaxBarsInTrade

    End Function

    '*************************************************************************************************
    '* APR
    '*************************************************************************************************
    Public Function APR(ByVal nNumBarsPerYear As Integer,
                        ByVal sSymbol As String,
                        ByVal sCountry As String,
                        ByVal sExchange As String,
                        ByVal nSymbolType As CallaRo.enuSymbolType,
                        ByVal dPriceFactor As Double) As Single

        If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then Return Nothing

        Dim fAPR As Single

        ' Percent net profit per bar is scaled to a year: 3 percent over 15 bars with 252 bars per
        ' year gives 3 / 15 * 252 = 50.4.
        fAPR = (PctNetProfit(sSymbol,
                         sCountry,
                         sExchange,
                         nSymbolType,
                         dPriceFactor) / BarsInTrade()) * nNumBarsPerYear

        Return fAPR

    End Function

    '*************************************************************************************************
    '* Exposure
    '*************************************************************************************************
    Public Function Exposure() As Single

        ' Return Nothing yields 0 here, which also keeps the divisions by LargestInvestment below
        ' from running with no plans.
        If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then Return Nothing

        Dim nTradePlan As Integer
        Dim nNumBars As Integer
        Dim nTotalQty As Single
        Dim nExpPerBar As Single
        Dim nExp As Single
        Dim nStep As Integer
        Dim fLargestInvestment As Single

        '******* Calculate the largest investment.
        fLargestInvestment = LargestInvestment()

        '******* Loop through each order in the array, and calculate the total exposure.
        nStep = aoOrderTradePlan(0).nStep
        ' Plans must be grouped by nStep in array order. For example, with LargestInvestment 100,
        ' plan 0 (step 0, quantity 100, nTBO 5) sets the per-bar exposure to 1; plan 1 (step 1,
        ' quantity -100, nTBO 12) first adds 1 * 7 = 7 for the step change, then is revisited,
        ' bringing the total quantity to 0; the result is 7.
        For nTradePlan = 0 To aoOrderTradePlan.Length - 1

            '******* If the TradePlan is in the same step, then just set the total quantity,
            '******* and recalculate the exposure per bar.
            If aoOrderTradePlan(nTradePlan).nStep = nStep Then
                ' The quantity total is never reset between steps, so the per-bar exposure follows
                ' the running position across all steps.
                nTotalQty += aoOrderTradePlan(nTradePlan).fQuantity
                nExpPerBar = nTotalQty / fLargestInvestment

            Else

                '******* We want to make sure we calculate at least one bar.
                nNumBars = aoOrderTradePlan(nTradePlan).nTBO - aoOrderTradePlan(nTradePlan - 1).nTBO
                ' Two steps with the same nTBO still count as one bar of exposure.
                If nNumBars = 0 Then nNumBars = 1
                nStep = aoOrderTradePlan(nTradePlan).nStep
                nExp += (Math.Abs(nExpPerBar) * nNumBars)
                ' Stepping the index back makes the For increment revisit this plan, now matching
                ' the new nStep, so its quantity is added on the next pass.
                nTradePlan -= 1
            End If

        Next nTradePlan

        ' Exposure is added only when a step change is met.
        Return nExp

    End Function

    '*************************************************************************************************
    '* Commissions
    '*************************************************************************************************
    Public Function Commissions() As Single

        If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then Return Nothing

        Dim nTradePlan As Integer
        Dim nCommissions As Single

        ' Commissions of every plan are summed; no plans yields 0 through the Return Nothing
        ' above.
        For nTradePlan = 0 To aoOrderTradePlan.Length - 1
            nCommissions += aoOrderTradePlan(nTradePlan).fCommissions
        Next nTradePlan

        Return nCommissions

    End Function

    '*************************************************************************************************
    '* LargestInvestment
    '*************************************************************************************************
    Public Function LargestInvestment() As Single
        ' The True argument is passed through to COrders.LargestInvestment unchanged; Exposure
        ' uses this result as its divisor.
        Return COrders.LargestInvestment(aoOrderTradePlan, True)
    End Function

    '*************************************************************************************************
    '* WDD
    '*************************************************************************************************
    Public Function WDD() As Single
        ' The record itself is passed along with its recorded extremes, so COrders can read any
        ' other field it needs.
        Return COrders.WDD(Me, fHighestHigh, fLowestLow)
    End Function
    Public Function Efficiency() As Single
        Return COrders.Efficiency(Me, fHighestHigh, fLowestLow)
    End Function
    Public Function UnrealizedGain() As Single
        Return COrders.UnrealizedGain(Me, fHighestHigh, fLowestLow)
    End Function

End Class
