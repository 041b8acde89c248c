' Sizes a position in dollars as current equity times the run's optimal f value times a Multiplier
' parameter. In percentage-of-equity allocation the result can be scaled by the max-percent
' setting. It is then capped at the room between the full investment and what is already invested,
' and never drops below zero. Clone and the constructor set up and copy the single Multiplier
' parameter.
Option Strict On
Imports CallaRo

Public Class CSimulationOptimalF
    Inherits CSimulationMethodBase

    ''' <summary>Copy of its self</summary>
    Overrides Function Clone(bWithDefaultParams As Boolean) As CSimulationMethodBase
        Dim oReturn As CSimulationMethodBase
        oReturn = New CSimulationOptimalF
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
        Const NUM_PARAMS As Int32 = 1
        ReDim aszParamNames(NUM_PARAMS - 1)
        ReDim anParameter(NUM_PARAMS - 1)
        ReDim afMaxValue(NUM_PARAMS - 1)
        ReDim afMinValue(NUM_PARAMS - 1)
        ReDim afIncrementStep(NUM_PARAMS - 1)
        ReDim afOptimizeStep(NUM_PARAMS - 1)
        ReDim abOptimize(NUM_PARAMS - 1)
        aszParamNames(0) = "Multiplier"
        anParameter(0) = enuParamType.enuDollar
        afMaxValue(0) = 0.5
        afMinValue(0) = 0.25
        afOptimizeStep(0) = 1
        afIncrementStep(0) = 0.25

        szDescription = modLocalize.TL("Optimal f")
        InitializeDescription(0, szDescription, szDescription, szDescription)
        InitializeParameters(NUM_PARAMS, aszParamNames, anParameter, afMaxValue)
        InitializeOptimization(afMinValue, afOptimizeStep, afIncrementStep, abOptimize)
    End Sub

    Overrides Function CalculateInvestment(oDP As CNSDPBase, oParameters As CEquityParameters, oEquityRunDetails As CEquityRunDetails, aoEquityOrder() As CEquityOrder, dMargin As Double, aoAllEquityOrder() As CEquityOrder) As Double

        Dim dInvestment As Double, dAmount As Double, dABSInvestment As Double
        Dim dMultiplier As Double = MyBase.ParameterValue(0)

        ' Example: equity 100000, dOptimalF 0.2 and Multiplier 0.5 give 10000.
        dInvestment = oEquityRunDetails.dCurrentEquity * (oEquityRunDetails.dOptimalF * dMultiplier)

        'normalize investment
        If oParameters.nAllocationMode = enuAllocationMode.enuPercentageOfEquity Then
            ' When the max-percent flag is set, the amount is scaled by it; for example, 30 turns
            ' 10000 into 3000.
            If oParameters.bMaxPercent Then
                dAmount = dInvestment * (oParameters.fMaxPercent / 100)
            Else
                dAmount = dInvestment
            End If


            ' The headroom is the full investment minus what is already invested, but never
            ' less than zero.
            dABSInvestment = Math.Max(0.0, dInvestment - oEquityRunDetails.dABSInvested)


            ' The room is measured against the unscaled investment. With 8000 already invested the
            ' room is 2000, so 3000 is cut to 2000; investing 10000 or more returns 0.
            If dAmount > dABSInvestment Then
                dAmount = dABSInvestment
            End If


            Return dAmount
        Else
            ' Other allocation modes return the full product, with no scaling or cap.
            Return dInvestment
        End If
    End Function
End Class
