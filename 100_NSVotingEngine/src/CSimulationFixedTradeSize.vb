' Sizes every position as one fixed share quantity taken from its single Trade Size parameter,
' whatever the equity or trade history. The constructor registers that parameter with a 10 to 100
' range. Clone rebuilds the object and can copy its settings, and PositionUnit marks the result as
' shares rather than dollars.
Option Strict On
Imports CallaRo

Public Class CSimulationFixedTradeSize
    Inherits CSimulationMethodBase

    ''' <summary>Copy of its self</summary>
    Overrides Function Clone(bWithDefaultParams As Boolean) As CSimulationMethodBase
        Dim oReturn As CSimulationMethodBase
        oReturn = New CSimulationFixedTradeSize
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
            PositionUnit = enuPositionUnit.Shares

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
        aszParamNames(0) = "Trade Size"
        anParameter(0) = enuParamType.enuShare
        afMaxValue(0) = 100
        afMinValue(0) = 10
        afOptimizeStep(0) = 500
        afIncrementStep(0) = 100

        szDescription = modLocalize.TL("Fixed Trade Size")
        InitializeDescription(0, szDescription, szDescription, szDescription)
        ' The literal 1 must match NUM_PARAMS and the array sizes above.
        InitializeParameters(1, aszParamNames, anParameter, afMaxValue)
        InitializeOptimization(afMinValue, afOptimizeStep, afIncrementStep, abOptimize)
    End Sub

    Overrides Function CalculateInvestment(oDP As CNSDPBase, oParameters As CEquityParameters, oEquityRunDetails As CEquityRunDetails, aoEquityOrder() As CEquityOrder, dMargin As Double, aoAllEquityOrder() As CEquityOrder) As Double

        ' Every argument is ignored; the quantity is parameter 0 as it stands.
        Return MyBase.ParameterValue(0)

    End Function
End Class
