' Sizes each position as a share quantity that steps up or down with account equity. It starts
' from the Initial Quantity parameter. Once an earlier order exists, it adds one
' Increment\Decrement Quantity for every whole Trigger Amount of equity gained, or subtracts one
' for every whole Trigger Amount lost, measured from the starting balance. The constructor sets up
' the three parameter slots in index order 0 to 2. CalculateInvestment, GetIncrementThreshold and
' GetPositionIncrement read those slots by index, so the order has to be kept.
Option Strict On
Imports CallaRo

Public Class CSimulationSizeToEquity
    Inherits CSimulationMethodBase

    ''' <summary>Copy of its self</summary>
    Overrides Function Clone(bWithDefaultParams As Boolean) As CSimulationMethodBase
        Dim oReturn As CSimulationMethodBase

        oReturn = New CSimulationSizeToEquity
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

    ''' <summary>
    ''' Index 1 is the Trigger Amount slot set up in the constructor.
    ''' </summary>
    Overrides ReadOnly Property GetIncrementThreshold As Single
        Get
            Return mafParamValue(1)
        End Get
    End Property

    ''' <summary>
    ''' Index 2 is the Increment\Decrement Quantity slot set up in the constructor.
    ''' </summary>
    Overrides ReadOnly Property GetPositionIncrement As Single
        Get
            Return mafParamValue(2)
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
        aszParamNames(0) = "Initial Quantity"
        aszParamNames(1) = "Trigger Amount"
        aszParamNames(2) = "Increment\Decrement Quantity"
        anParameter(0) = enuParamType.enuShare
        anParameter(1) = enuParamType.enuDollar
        anParameter(2) = enuParamType.enuShare
        afMaxValue(0) = 100
        afMaxValue(1) = 1000
        afMaxValue(2) = 100
        afMinValue(0) = 10
        afMinValue(1) = 100
        afMinValue(2) = 10
        afOptimizeStep(0) = 1000
        afOptimizeStep(1) = 5000
        afOptimizeStep(2) = 1000
        afIncrementStep(0) = 100
        afIncrementStep(1) = 1000
        afIncrementStep(2) = 100


        szDescription = modLocalize.TL("Size to Equity")
        InitializeDescription(0, szDescription, szDescription, szDescription)
        InitializeParameters(NUM_PARAMS, aszParamNames, anParameter, afMaxValue)
        InitializeOptimization(afMinValue, afOptimizeStep, afIncrementStep, abOptimize)
    End Sub

    Overrides Function CalculateInvestment(oDP As CNSDPBase, oParameters As CEquityParameters, oEquityRunDetails As CEquityRunDetails, aoEquityOrder() As CEquityOrder, dMargin As Double, aoAllEquityOrder() As CEquityOrder) As Double

        Dim dInvestment As Double
        Dim dStartAmount As Double = MyBase.ParameterValue(0)
        Dim dTriggerAmount As Double = MyBase.ParameterValue(1)
        Dim dIncrement As Double = MyBase.ParameterValue(2)
        Dim dNewInvestment As Double
        Dim dcEquityDiff As Double
        Dim dTriggerIncreases As Double

        ' A positive equity at the last order means trading has already started; otherwise the
        ' Initial Quantity is returned unchanged.
        If oEquityRunDetails.dEquityAtLastOrder > 0 Then
            'number of times trade resizing has been triggered
            If dTriggerAmount <> 0 Then
                dcEquityDiff = oEquityRunDetails.dCurrentEquity - oParameters.dblStartingBalance
                ' Fix truncates toward zero, so a 2500 gain with a 1000 trigger counts as 2 and a
                ' 2500 loss as -2. A zero trigger leaves the count at 0.
                dTriggerIncreases = Fix(dcEquityDiff / dTriggerAmount) 'keep a whole number
            End If

            ' Example: start 100, increment 10, trigger 1000, starting balance 10000. Equity 13000
            ' gives 3 triggers and 130 shares.
            dNewInvestment = (dTriggerIncreases * dIncrement) + dStartAmount 'new investment amount based on number of triggers crossed (up or down)


            ' Nothing clamps this value, so equity 2000 in the example gives -8 triggers and 20
            ' shares, and a deeper loss can give zero or fewer.
            dInvestment = dNewInvestment 'amount of shares

            Return dInvestment

        Else

            Return dStartAmount 'the initial investment
        End If


    End Function
End Class
