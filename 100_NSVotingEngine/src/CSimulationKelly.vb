' Sizes positions from a Kelly-style fraction built from the run's closed-trade statistics.
' CalculateInvestment returns the Initial Amount until enough positions have closed and both
' average profit and average loss are nonzero. After that it scales the fraction by the Multiplier
' and by current equity over maximum loss, and raises it to at least the margin argument. In
' percentage-of-equity allocation it may then cut the result to a percent cap and to the room left
' beside what is already invested. Parameters are read by index 0 to 2 in the order the
' constructor defines them.
Option Strict On
Imports CallaRo

Public Class CSimulationKelly
    Inherits CSimulationMethodBase

    ''' <summary>Copy of its self</summary>
    Overrides Function Clone(bWithDefaultParams As Boolean) As CSimulationMethodBase
        Dim oReturn As CSimulationMethodBase

        oReturn = New CSimulationKelly
        ' Unless defaults are requested, each parameter's range, step, fixed value and optimized
        ' flag is copied by index onto the new instance.
        If Not bWithDefaultParams Then
            For k As Int32 = 0 To Me.NumParameters - 1
                oReturn.SetParameterMinValue(k, Me.ParameterMinValue(k))
                oReturn.SetParameterMaxValue(k, Me.ParameterMaxValue(k))
                oReturn.SetParameterIncrementValue(k, Me.ParameterIncrementValue(k))
                oReturn.SetParameterFixedValue(k, Me.ParameterFixedValue(k))
                oReturn.SetParameterOptimized(k, Me.ParameterOptimized(k))
            Next
        End If

        Clone = oReturn

    End Function
    Overrides ReadOnly Property PositionUnit As enuPositionUnit
        Get
            PositionUnit = enuPositionUnit.Dollar

        End Get
    End Property

    Sub New()


        Dim anParameter() As enuParamType
        Dim aszParamNames() As String
        Dim afMaxValue() As Single
        Dim afMinValue() As Single
        Dim afIncrementStep() As Single
        Dim afOptimizeStep() As Single
        Dim abOptimize() As Boolean
        Dim szDescription As String
        Const NUM_PARAMS As Int32 = 3
        ReDim aszParamNames(NUM_PARAMS - 1)
        ReDim anParameter(NUM_PARAMS - 1)
        ReDim afMaxValue(NUM_PARAMS - 1)
        ReDim afMinValue(NUM_PARAMS - 1)
        ReDim afIncrementStep(NUM_PARAMS - 1)
        ReDim afOptimizeStep(NUM_PARAMS - 1)
        ReDim abOptimize(NUM_PARAMS - 1)
        aszParamNames(0) = "Initial Amount"
        aszParamNames(1) = "Warmup Trades"
        aszParamNames(2) = "Multiplier"
        anParameter(0) = enuParamType.enuShare
        anParameter(1) = enuParamType.enuShare
        anParameter(2) = enuParamType.enuDollar
        afMaxValue(0) = 1000
        afMaxValue(1) = 4
        afMaxValue(2) = 0.5
        afMinValue(0) = 100
        afMinValue(1) = 2
        afMinValue(2) = 0.25
        afOptimizeStep(0) = 5000
        afOptimizeStep(1) = 8
        afOptimizeStep(2) = 1
        afIncrementStep(0) = 1000
        afIncrementStep(1) = 1
        afIncrementStep(2) = 0.25


        szDescription = modLocalize.TL("Kelly Criteria")
        InitializeDescription(0, szDescription, szDescription, szDescription)
        InitializeParameters(NUM_PARAMS, aszParamNames, anParameter, afMaxValue)
        InitializeOptimization(afMinValue, afOptimizeStep, afIncrementStep, abOptimize)
    End Sub

    Overrides Function CalculateInvestment(oDP As CNSDPBase, oParameters As CEquityParameters, oEquityRunDetails As CEquityRunDetails, aoEquityOrder() As CEquityOrder, dMargin As Double, aoAllEquityOrder() As CEquityOrder) As Double

        Dim dInvestment As Double

        Dim dStartAmount As Double = MyBase.ParameterValue(0)
        ' CInt rounds the Warmup Trades value to a whole count.
        Dim dMinNumTrades As Integer = CInt(MyBase.ParameterValue(1))
        Dim dMultiplier As Double = MyBase.ParameterValue(2)


        ' The nonzero checks keep the profit-to-loss ratio below from dividing by zero. And
        ' evaluates all three conditions even when the first one fails.
        If oEquityRunDetails.nNumPositionsClosed >= dMinNumTrades And oEquityRunDetails.dAvgProfit <> 0 And oEquityRunDetails.dAvgLoss <> 0 Then

            Dim dPercentageWin As Double, dPercentageLoss As Double, dFullKelly As Double, dMarginReq As Double
            Dim dABSInvestment As Double


            dPercentageWin = CDbl(oEquityRunDetails.nNumWinners) / CDbl(oEquityRunDetails.nNumPositionsClosed)
            dPercentageLoss = CDbl(oEquityRunDetails.nNumLosers) / CDbl(oEquityRunDetails.nNumPositionsClosed)

            ' Example: 10 closed, 6 winners, 4 losers, average profit 200 and average loss -100
            ' give a win rate of 0.6, a loss rate of 0.4, a ratio of 2, and a fraction of 0.6 -
            ' 0.4/2 = 0.4.
            dFullKelly = (dPercentageWin - dPercentageLoss / (oEquityRunDetails.dAvgProfit / Math.Abs(oEquityRunDetails.dAvgLoss)))

            ' With a Multiplier of 0.5 the example becomes 0.2.
            dInvestment = dFullKelly * dMultiplier

            'normalize KellyAmount
            dMarginReq = dInvestment * oEquityRunDetails.dCurrentEquity / Math.Abs(oEquityRunDetails.dMaximumLoss)
            'its possible that the initial Kelly Amount will fall below the margin amount, make sure this doesn't happen
            If dMarginReq < dMargin Then
                ' Example: 0.2 x equity 50000 / |maximum loss 1000| = 10, which a margin of 2000
                ' lifts to 2000.
                dMarginReq = dMargin
            End If
            ' In percentage-of-equity mode, a value sitting exactly at the margin floor is
            ' returned as is; only a larger value is scaled and capped.
            If oParameters.nAllocationMode = enuAllocationMode.enuPercentageOfEquity Then
                If dMarginReq > dMargin Then

                    If oParameters.bMaxPercent Then

                        ' fMaxPercent is a percentage, so 50 halves the amount.
                        dMarginReq = dMarginReq * (oParameters.fMaxPercent / 100)
                    End If


                    ' Whenever something is already invested, the amount becomes the scaled value
                    ' minus dABSInvested, but never less than zero.
                    dABSInvestment = Math.Max(0.0, dMarginReq - oEquityRunDetails.dABSInvested)
                    ' Example: 5000 scaled by 50 becomes 2500; with 1000 already invested the room
                    ' is 1500, and that is returned. Once the invested amount reaches the scaled
                    ' value, the result is 0.
                    If dMarginReq > dABSInvestment Then
                        dMarginReq = dABSInvestment
                    End If
                End If

                Return dMarginReq

            Else
                ' Other allocation modes get the floored amount with no cap applied.
                Return dMarginReq
            End If

        Else
            'return the initial amount until enough trades have closed
            Return dStartAmount

        End If


    End Function
End Class
