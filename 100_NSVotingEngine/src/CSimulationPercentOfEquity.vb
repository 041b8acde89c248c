' Sizes each position in dollars as a fixed percentage of current equity, taken from its single
' Percentage of Equity parameter. The constructor registers that parameter with a 3 to 10 range.
' Clone rebuilds the object and can copy its settings, and CalculateInvestment does one
' multiplication with no history or caps involved.
Option Strict On
Imports CallaRo

Public Class CSimulationPercentOfEquity
    Inherits CSimulationMethodBase

    ''' <summary>Copy of its self</summary>
    Overrides Function Clone(bWithDefaultParams As Boolean) As CSimulationMethodBase
        Dim oReturn As CSimulationMethodBase
        oReturn = New CSimulationPercentOfEquity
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
        aszParamNames(0) = "Percentage of Equity"
        anParameter(0) = enuParamType.enuDollar
        ' The parameter is a whole percentage, not a fraction, as the division by 100 below shows.
        afMaxValue(0) = 10
        afMinValue(0) = 3
        afOptimizeStep(0) = 30
        afIncrementStep(0) = 3
        szDescription = modLocalize.TL("% of Equity")
        InitializeDescription(0, szDescription, szDescription, szDescription)
        InitializeParameters(NUM_PARAMS, aszParamNames, anParameter, afMaxValue)
        InitializeOptimization(afMinValue, afOptimizeStep, afIncrementStep, abOptimize)
    End Sub

    Overrides Function CalculateInvestment(oDP As CNSDPBase, oParameters As CEquityParameters, oEquityRunDetails As CEquityRunDetails, aoEquityOrder() As CEquityOrder, dMargin As Double, aoAllEquityOrder() As CEquityOrder) As Double

        ' Example: equity 50000 at 5 percent gives 2500; the result grows and shrinks with equity
        ' on every call.
        Return oEquityRunDetails.dCurrentEquity * (MyBase.ParameterValue(0) / 100)


    End Function
End Class
