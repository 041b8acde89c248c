' Sizes a position as a percentage of current equity, picked by linear interpolation on the first
' order's nADV value. Low Score and High Score (parameters 0 and 2) mark the ends of the score
' range. Low % Equity and High % Equity (parameters 1 and 3) give the percentages at those ends.
' CalculateInvestment needs aoEquityOrder to hold at least one element, and returns a dollar
' amount as PositionUnit states.
Option Strict On
Imports CallaRo

Public Class CSimulationNNPercentOfEquity
    Inherits CSimulationMethodBase

    ''' <summary>Copy of its self</summary>
    Overrides Function Clone(bWithDefaultParams As Boolean) As CSimulationMethodBase
        Dim oReturn As CSimulationMethodBase
        oReturn = New CSimulationNNPercentOfEquity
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
        Const NUM_PARAMS As Int32 = 4
        ReDim aszParamNames(NUM_PARAMS - 1)
        ReDim anParameter(NUM_PARAMS - 1)
        ReDim afMaxValue(NUM_PARAMS - 1)
        ReDim afMinValue(NUM_PARAMS - 1)
        ReDim afIncrementStep(NUM_PARAMS - 1)
        ReDim afOptimizeStep(NUM_PARAMS - 1)
        ReDim abOptimize(NUM_PARAMS - 1)
        aszParamNames(0) = "Low Score"
        aszParamNames(1) = "Low % Equity"
        aszParamNames(2) = "High Score"
        aszParamNames(3) = "High % Equity"
        ' Each slot sits at the same index that CalculateInvestment reads, so reordering these
        ' lines changes the formula's meaning.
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

        szDescription = modLocalize.TL("NN % of Equity")
        InitializeDescription(0, szDescription, szDescription, szDescription)
        InitializeParameters(NUM_PARAMS, aszParamNames, anParameter, afMaxValue)
        InitializeOptimization(afMinValue, afOptimizeStep, afIncrementStep, abOptimize)
    End Sub

    Overrides Function CalculateInvestment(oDP As CNSDPBase, oParameters As CEquityParameters, oEquityRunDetails As CEquityRunDetails, aoEquityOrder() As CEquityOrder, dMargin As Double, aoAllEquityOrder() As CEquityOrder) As Double

        ' Equal scores would make the interpolation divide by zero, so that case returns the High
        ' % Equity share directly.
        If MyBase.ParameterValue(2) = MyBase.ParameterValue(0) Then
            Return oEquityRunDetails.dCurrentEquity / 100 * MyBase.ParameterValue(3) 'return high Trade size %
        Else
            ' Example: scores 0 and 100, percentages 2 and 10, and nADV 50 give 2 + 0.5 x 8 = 6%,
            ' so equity 20000 yields 1200. nADV is not clamped, so 150 extrapolates to 14%.
            Return oEquityRunDetails.dCurrentEquity / 100 * (MyBase.ParameterValue(1) + (aoEquityOrder(0).nADV - MyBase.ParameterValue(0)) / (MyBase.ParameterValue(2) - MyBase.ParameterValue(0)) * (MyBase.ParameterValue(3) - MyBase.ParameterValue(1)))    ' = return size %

        End If


    End Function
End Class
