' Sizes each simulated order as a percentage of current equity, while limiting how many orders one
' bar can fund. The constructor registers the two parameters, CalculateInvestment reads them
' through ParameterValue, and Clone rebuilds an instance. Clone copies the parameter settings
' unless defaults are requested.
Imports CallaRo
Public Class CSimulationMaxPositionsPerBar
    Inherits CallaRo.CSimulationMethodBase

    Public Sub New()
        MyBase.New()

        Const nNumParameters As Int32 = 2

        '#Region "Name"
        Dim sNames(nNumParameters - 1) As String
        '#End Region
        '#Region "Type"
        Dim nTypes(nNumParameters - 1) As enuParamType
        '#End Region
        '#Region "Default"
        Dim fDefault(nNumParameters - 1) As Single
        '#End Region
        '#Region "Minimum"
        Dim fMin(nNumParameters - 1) As Single
        '#End Region
        '#Region "Maximum"
        Dim fMax(nNumParameters - 1) As Single
        '#End Region
        '#Region "Increment"
        Dim fInc(nNumParameters - 1) As Single
        '#End Region
        '#Region "Optimized"
        Dim bOptimize(nNumParameters - 1) As Boolean
        '#End Region

        sNames(0) = "Percentage per Trade"
        nTypes(0) = enuParamType.PERCENT
        fDefault(0) = 10
        fMin(0) = 0
        fMax(0) = 200
        fInc(0) = 1
        bOptimize(0) = False

        sNames(1) = "Positions per Bar"
        nTypes(1) = enuParamType.POSITIONS_PER_BAR
        fDefault(1) = 4
        fMin(1) = 0
        fMax(1) = 200
        fInc(1) = 1
        bOptimize(1) = False

        Const sSHORT_DESC As String = "NSP-35 Method"

        Const sLONG_DESC As String = "Allocates a percentage per trade for a number of trades per bar."

        MakeProperietary()

        InitializeDescription(225, sSHORT_DESC, "NSP-35", sLONG_DESC)
        InitializeParameters(nNumParameters, sNames, nTypes, fDefault)
        InitializeOptimization(fMin, fMax, fInc, bOptimize)
    End Sub

    Public Overrides Function CalculateInvestment(ByVal oDP As CallaRo.CNSDPBase, ByVal oParameters As CallaRo.CEquityParameters, ByVal oEquityRunDetails As CallaRo.CEquityRunDetails, ByVal aoEquityOrder() As CallaRo.CEquityOrder, ByVal dMargin As Double, ByVal aoAllEquityOrder As CallaRo.CEquityOrder()) As Double

        Dim dInvestment As Double
        ' CInt rounds ParameterValue(1) to a whole count N; when nEquityIndex is below N there is
        ' no order to look back at, so the Else branch invests.
        If oEquityRunDetails.nEquityIndex - CInt(ParameterValue(1)) >= 0 Then
            ' If the order N positions back already has the current date, this order gets 0. With
            ' the default N of 4, order 6 checks order 2; if the orders for a date sit together,
            ' that caps each date at 4 funded orders.
            If aoAllEquityOrder(oEquityRunDetails.nEquityIndex - CInt(ParameterValue(1))).dDate <> oEquityRunDetails.dCurrentDate Then
                ' Default 10 percent of 50,000 current equity gives 5,000.
                dInvestment = ParameterValue(0) * oEquityRunDetails.dCurrentEquity / 100
            Else
                ' do not want all bars investment
                dInvestment = 0
            End If
        Else
            dInvestment = ParameterValue(0) * oEquityRunDetails.dCurrentEquity / 100
        End If

        Return dInvestment
    End Function

    Public Overrides Function Clone(ByVal bWithDefaultParams As Boolean) As CallaRo.CSimulationMethodBase
        Dim oMethod As CallaRo.CSimulationMethodBase

        oMethod = New CSimulationMaxPositionsPerBar

        ' With bWithDefaultParams True the new instance keeps the constructor's defaults;
        ' otherwise each parameter's range, step, fixed value and optimization flag are copied.
        If bWithDefaultParams = False Then
            For i As Int32 = 0 To NumParameters - 1
                oMethod.SetParameterMinValue(i, ParameterMinValue(i))
                oMethod.SetParameterMaxValue(i, ParameterMaxValue(i))
                oMethod.SetParameterIncrementValue(i, ParameterIncrementValue(i))
                oMethod.SetParameterFixedValue(i, ParameterFixedValue(i))
                oMethod.SetParameterOptimized(i, ParameterOptimized(i))
            Next i
        End If
        Return oMethod
    End Function

    Public Overrides ReadOnly Property PositionUnit As CallaRo.enuPositionUnit
        Get
            ' CalculateInvestment returns an amount of equity, consistent with this DOLLARS unit.
            Return enuPositionUnit.DOLLARS
        End Get
    End Property
End Class
