' Sizes each new position as a dollar amount that steps up or down with account equity.
' CalculateInvestment starts from the Initial Amount parameter. Once an earlier order exists, it
' adds one Increment\Decrement Amount for every whole Trigger Amount of equity gained, or
' subtracts one for every whole Trigger Amount lost, measured from the starting balance. The
' constructor sets up the three parameter slots in index order 0 to 2. CalculateInvestment,
' GetIncrementThreshold and GetPositionIncrement all read those slots by index, so the order has
' to be kept.
Option Strict On
Imports CallaRo

Public Class CSimulationDollarToEquity
    Inherits CSimulationMethodBase

    ''' <summary>Copy of its self</summary>
    Overrides Function Clone(bWithDefaultParams As Boolean) As CSimulationMethodBase
        Dim oReturn As CSimulationMethodBase

        oReturn = New CSimulationDollarToEquity
        ' When bWithDefaultParams is False, each parameter's min, max, increment, fixed value and
        ' optimized flag is copied by index onto the new instance. The new instance has the same
        ' slot count because it runs the same constructor; when bWithDefaultParams is True, the
        ' constructor defaults stay.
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
    ''' <summary>
    ''' Marks the figure from CalculateInvestment as a dollar amount.
    ''' </summary>
    Overrides ReadOnly Property PositionUnit As enuPositionUnit
        Get
            PositionUnit = enuPositionUnit.Dollar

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
    ''' Index 2 is the Increment\Decrement Amount slot set up in the constructor.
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
        ' Every array below is sized from this count, and each index lines up across names, types
        ' and ranges.
        Const NUM_PARAMS As Int32 = 3
        ReDim aszParamNames(NUM_PARAMS - 1)
        ReDim anParameter(NUM_PARAMS - 1)
        ReDim afMaxValue(NUM_PARAMS - 1)
        ReDim afMinValue(NUM_PARAMS - 1)
        ReDim afIncrementStep(NUM_PARAMS - 1)
        ReDim afOptimizeStep(NUM_PARAMS - 1)
        ReDim abOptimize(NUM_PARAMS - 1)
        aszParamNames(0) = "Initial Amount"
        aszParamNames(1) = "Trigger Amount"
        aszParamNames(2) = "Increment\Decrement Amount"
        anParameter(0) = enuParamType.enuShare
        anParameter(1) = enuParamType.enuDollar
        anParameter(2) = enuParamType.enuShare
        afMaxValue(0) = 1000
        afMaxValue(1) = 1000
        afMaxValue(2) = 1000
        afMinValue(0) = 100
        afMinValue(1) = 100
        afMinValue(2) = 100
        afOptimizeStep(0) = 5000
        afOptimizeStep(1) = 5000
        afOptimizeStep(2) = 5000
        afIncrementStep(0) = 1000
        afIncrementStep(1) = 1000
        afIncrementStep(2) = 1000


        szDescription = modLocalize.TL("$ to Equity")
        InitializeDescription(0, szDescription, szDescription, szDescription)
        InitializeParameters(NUM_PARAMS, aszParamNames, anParameter, afMaxValue)
        InitializeOptimization(afMinValue, afOptimizeStep, afIncrementStep, abOptimize)
    End Sub

    Overrides Function CalculateInvestment(oDP As CNSDPBase, oParameters As CEquityParameters, oEquityRunDetails As CEquityRunDetails, aoEquityOrder() As CEquityOrder, dMargin As Double, aoAllEquityOrder As CEquityOrder()) As Double

        Dim dInvestment As Double
        Dim dStartAmount As Double = MyBase.ParameterValue(0)
        Dim dTriggerAmount As Double = MyBase.ParameterValue(1)
        Dim dIncrement As Double = MyBase.ParameterValue(2)
        Dim dNewInvestment As Double
        Dim dcEquityDiff As Double
        Dim dTriggerIncreases As Double

        ' A positive equity at the last order means trading has already started; otherwise the
        ' Initial Amount is returned unchanged.
        If oEquityRunDetails.dEquityAtLastOrder > 0 Then
            'number of times trade resizing has been triggered
            If dTriggerAmount <> 0 Then
                dcEquityDiff = oEquityRunDetails.dCurrentEquity - oParameters.dblStartingBalance
                ' Fix truncates toward zero, so with a 1000 trigger a 2500 gain counts as 2 and a
                ' 2500 loss as -2. A zero trigger skips this block, the count stays 0 and the size
                ' stays at the Initial Amount.
                dTriggerIncreases = Fix(dcEquityDiff / dTriggerAmount) 'keep a whole number
            End If

            ' Example: start 500, increment 200, starting balance 10000. Equity 12500 gives 2
            ' triggers and 900; equity 7500 gives -2 triggers and 100.
            dNewInvestment = (dTriggerIncreases * dIncrement) + dStartAmount 'new investment amount based on number of triggers crossed (up or down)

            ' A result of zero or less leaves dInvestment at its default 0, so the method returns
            ' 0. In the example above, equity 6000 gives -4 triggers and -300, and therefore 0.
            If dNewInvestment > 0 Then

                dInvestment = dNewInvestment

            Else
                'don't allow a negative trade size.  quit trading.
            End If
        Else

            dInvestment = dStartAmount 'the initial investment
        End If

        Return dInvestment

    End Function
End Class
