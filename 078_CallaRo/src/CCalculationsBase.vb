Option Strict Off
Option Explicit On

''' <summary>
''' Base of the calculations that a data profile holds for its bars (pivot points, zig-zags,
''' trend lines, volatility, point and figure, moving averages ...). A calculation is set up by
''' Term and ParameterValue, filled by Calculate(oDP, nStartRec), and read back through its arrays:
''' NumArrays arrays, each ArrayNumRec long, of the kind ArrayType gives (Single, Integer, Date or
''' trend lines), or through the special readers PointAndFigureData, WildersPivotData and the option
''' curves. UniqueID names the calculation and its parameters, so a data profile keeps one copy of
''' each and finds it again by that name. A profile recalculates its calculations in rising
''' UpdateOrder, because some read the output of others.
''' A member that a calculation does not support raises E_NOTIMPL.
''' </summary>
Public MustInherit Class CCalculationsBase
    Implements INSCalculations

    ''' <summary>
    ''' The kind of data that an output array holds, and so the reader that returns it. The names
    ''' below the first five are other names the calculations use for the same kinds.
    ''' </summary>
    Public Enum enumCalculationArrayType
        ''' <summary>Single values per bar: ArraySingleData, SingleData.</summary>
        CalcArray_Single = 0
        ''' <summary>Integer values per bar: ArrayIntegerData, IntegerData.</summary>
        CalcArray_Integer = 1
        ''' <summary>Dates: ArrayDateData, DateData.</summary>
        DATE_DATA = 2
        ''' <summary>Trend lines: TrendLineData, TrendLineDataByRecord.</summary>
        tTrendLine = 3
        ''' <summary>
        ''' Option profit/loss curves: price values over the days to expiration, read through
        ''' ArraySingleData, with each curve's TBO array at the index NumArrays higher.
        ''' </summary>
        ACATOptionPriceTime = 4

        CalculationArraySingle = CalcArray_Single
        DataSingle = CalcArray_Single
        SINGLE_DATA = CalcArray_Single
        catSingle = CalcArray_Single
        enuSingle = CalcArray_Single
        DataInteger = CalcArray_Integer
        tInt = CalcArray_Integer
        ''' <summary>An output array of Integer values (the zig-zag peaks and valleys).</summary>
        eOutput = CalcArray_Integer
    End Enum

    ''' <summary>
    ''' Named UpdateOrder values. Lower values are calculated first: 1 for data read from outside
    ''' (COT, support levels, option curves), 2 median, 3 trend lines, 4 volatility, 5 zig-zags,
    ''' 6 point and figure, 7 moving average, 8 equity curve, 9 Wilder's pivots, 10 and up for
    ''' calculations that use the output of others.
    ''' </summary>
    Public Enum enuUpdateOrder
        Volatility = 4
    End Enum

#Region "Description and parameters"

    ''' <summary>The calculation's name.</summary>
    Public MustOverride ReadOnly Property Name() As String Implements INSCalculations.Name

    ''' <summary>
    ''' The name of this calculation with its settings; a data profile holds one calculation per
    ''' UniqueID and finds it by that identifier.
    ''' </summary>
    Public MustOverride ReadOnly Property UniqueID() As String Implements INSCalculations.UniqueID

    Public MustOverride Property Term() As enuTerm Implements INSCalculations.Term

    Public MustOverride ReadOnly Property NumParameters() As Short Implements INSCalculations.NumParameters

    Public MustOverride ReadOnly Property ParameterName(ByVal nIndex As Integer) As String

    Public MustOverride Property ParameterValue(ByVal nIndex As Integer) As Single Implements INSCalculations.ParameterValue

    Public MustOverride ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single

    ''' <summary>Parameters of other types, by parameter index.</summary>
    Public MustOverride Property StringValue(ByVal nParam As Integer) As String
    Public MustOverride Property BooleanValue(ByVal nParam As Integer) As Boolean
    Public MustOverride Property DateValue(ByVal nParam As Integer) As Date
    Public MustOverride Property DoubleValue(ByVal nParam As Integer) As Double

#End Region

#Region "Calculation"

    ''' <summary>
    ''' Calculates from bar nStartRec to the last bar of oDP (0 calculates all the bars).
    ''' </summary>
    Public MustOverride Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)

    ''' <summary>
    ''' The rank in which a data profile recalculates its calculations: lower first.
    ''' </summary>
    Public MustOverride ReadOnly Property UpdateOrder() As Integer Implements INSCalculations.UpdateOrder

    ''' <summary>A new calculation of the same kind with the same settings.</summary>
    Public MustOverride Function Clone() As CCalculationsBase

#End Region

#Region "Output arrays"

    Public MustOverride ReadOnly Property NumArrays() As Short Implements INSCalculations.NumArrays

    Public MustOverride ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String Implements INSCalculations.ArrayName

    Public MustOverride ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer Implements INSCalculations.ArrayNumRec

    Public MustOverride Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType

    Public MustOverride Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
    Public MustOverride Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single) Implements INSCalculations.SetArraySingleData
    Public MustOverride Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single Implements INSCalculations.SingleData

    Public MustOverride Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
    Public MustOverride Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer) Implements INSCalculations.SetArrayIntegerData
    Public MustOverride Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer Implements INSCalculations.IntegerData

    Public MustOverride Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
    Public MustOverride Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date) Implements INSCalculations.SetArrayDateData
    Public MustOverride Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date Implements INSCalculations.DateData

    ''' <summary>Trend line number lTrendLineRec of the upper (bUpper) or lower lines.</summary>
    Public MustOverride Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine Implements INSCalculations.TrendLineData
    Public MustOverride Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine) Implements INSCalculations.SetTrendLineData
    ''' <summary>The upper or lower trend line in force at bar lRec.</summary>
    Public MustOverride ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine Implements INSCalculations.TrendLineDataByRecord

#End Region

#Region "Special outputs"

    ''' <summary>
    ''' The point and figure chart: its columns and boxes with their counts, and the price series
    ''' it was built from (afData(0) low side, afData(1) high side).
    ''' </summary>
    Public MustOverride Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single) Implements INSCalculations.PointAndFigureData

    ''' <summary>Wilder's pivot state at bar nRec; False where there is none.</summary>
    Public MustOverride Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean

    ''' <summary>The settings of an option profit/loss curve calculation.</summary>
    Public Overridable Property OptionCurveSettings() As TypeOptionCurvesInfo
        Get
            Throw New NotImplementedException()
        End Get
        Set(ByVal Value As TypeOptionCurvesInfo)
            Throw New NotImplementedException()
        End Set
    End Property

    ''' <summary>The value of each option profit/loss curve.</summary>
    Public Overridable ReadOnly Property OptionCurvesValues() As Single()
        Get
            Throw New NotImplementedException()
        End Get
    End Property

#End Region

#Region "INSCalculations members whose types differ from the class members"

    Private Sub INSCalculations_Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer) Implements INSCalculations.Calculate
        Calculate(CType(oDP, COTDPBase), lStartRec)
    End Sub

    Private Function INSCalculations_Clone() As INSCalculations Implements INSCalculations.Clone
        Return Clone()
    End Function

    Private Function INSCalculations_ArraySingleData(ByVal nArrayIndex As Short) As Single() Implements INSCalculations.ArraySingleData
        Return ArraySingleData(nArrayIndex)
    End Function

    Private Function INSCalculations_ArrayIntegerData(ByVal nArrayIndex As Short) As Integer() Implements INSCalculations.ArrayIntegerData
        Return ArrayIntegerData(nArrayIndex)
    End Function

    Private Function INSCalculations_ArrayDateData(ByVal nArrayIndex As Short) As Date() Implements INSCalculations.ArrayDateData
        Return ArrayDateData(nArrayIndex)
    End Function

#End Region

End Class
