' Sizes a position as a share quantity, picked by linear interpolation on the first order's nADV
' value. Low Score and High Score (parameters 0 and 2) mark the ends of the score range. Low Trade
' Size and High Trade Size (parameters 1 and 3) give the quantities at those ends.
' CalculateInvestment needs aoEquityOrder to hold at least one element, and the result is a
' quantity, as PositionUnit states.
Option Strict On
Imports CallaRo

Public Class CSimulationNNTradeSize
    Inherits CSimulationMethodBase

    ''' <summary>Copy of its self</summary>
    Overrides Function Clone(bWithDefaultParams As Boolean) As CSimulationMethodBase
        Dim oReturn As CSimulationMethodBase
        oReturn = New CSimulationNNTradeSize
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
        Const NUM_PARAMS As Int32 = 4
        ReDim aszParamNames(NUM_PARAMS - 1)
        ReDim anParameter(NUM_PARAMS - 1)
        ReDim afMaxValue(NUM_PARAMS - 1)
        ReDim afMinValue(NUM_PARAMS - 1)
        ReDim afIncrementStep(NUM_PARAMS - 1)
        ReDim afOptimizeStep(NUM_PARAMS - 1)
        ReDim abOptimize(NUM_PARAMS - 1)
        aszParamNames(0) = "Low Score"
        aszParamNames(1) = "Low Trade Size"
        aszParamNames(2) = "High Score"
        aszParamNames(3) = "High Trade Size"
        ' Each slot sits at the same index that CalculateInvestment reads, so the order of these
        ' lines matters.
        anParameter(0) = enuParamType.enuShare
        anParameter(1) = enuParamType.enuShare
        anParameter(2) = enuParamType.enuShare
        anParameter(3) = enuParamType.enuShare
        afMaxValue(0) = 0
        afMaxValue(1) = 0
        afMaxValue(2) = 100
        afMaxValue(3) = 100
        afMinValue(0) = 0
        afMinValue(1) = 0
        afMinValue(2) = 0
        afMinValue(3) = 0
        afOptimizeStep(0) = 100
        afOptimizeStep(1) = 100
        afOptimizeStep(2) = 100
        afOptimizeStep(3) = 100
        afIncrementStep(0) = 1
        afIncrementStep(1) = 1
        afIncrementStep(2) = 1
        afIncrementStep(3) = 1

        szDescription = modLocalize.TL("NN Trade Size")
        InitializeDescription(0, szDescription, szDescription, szDescription)
        InitializeParameters(NUM_PARAMS, aszParamNames, anParameter, afMaxValue)
        InitializeOptimization(afMinValue, afOptimizeStep, afIncrementStep, abOptimize)
    End Sub

    Overrides Function CalculateInvestment(oDP As CNSDPBase, oParameters As CEquityParameters, oEquityRunDetails As CEquityRunDetails, aoEquityOrder() As CEquityOrder, dMargin As Double, aoAllEquityOrder() As CEquityOrder) As Double

        ' Equal scores would make the interpolation divide by zero, so that case returns the High
        ' Trade Size directly.
        If MyBase.ParameterValue(2) = MyBase.ParameterValue(0) Then
            Return MyBase.ParameterValue(3) 'return high Trade size
        Else
            ' Only the interpolated offset is rounded, and CInt rounds halves to even. Example:
            ' scores 0 and 100, sizes 10 and 100, and nADV 25 give an offset of 22.5, rounded to
            ' 22, for 32 shares. An nADV outside the score range extrapolates past either size.
            Return MyBase.ParameterValue(1) + CInt((aoEquityOrder(0).nADV - MyBase.ParameterValue(0)) / (MyBase.ParameterValue(2) - MyBase.ParameterValue(0)) * (MyBase.ParameterValue(3) - MyBase.ParameterValue(1)))
        End If


    End Function
End Class
