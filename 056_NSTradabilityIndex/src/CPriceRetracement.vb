''' <summary>
''' Custom indicator that, for every bar, expresses the price change over one bar as a percentage of
''' the size of the change just before it, for a chosen price series and lag. The constructor
''' registers two parameters with the host base class: Point, the lag from 1 to 5, and Price Type,
''' with 0 to 3 meaning Open, Close, High and Low. Plot and GetEntryFilterData both call
''' indPriceRetracement, which fills one value per bar. Bars that cannot be computed get FLT_FLOOR.
''' </summary>
Public Class CPriceRetracement
    Inherits CallaRo.CIndicatorBase

    ''' <summary>
    ''' Single's most negative value, written to bars that have no retracement value.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.4028235E+38F
    Private Const POINT_MIN = 1
    Private Const POINT_MAX = 5

    Private Const PRICETYPE_MIN = 0
    Private Const PRICETYPE_MAX = 3
    Public Sub New()
        Dim sParamNames(1) As String
        Dim anParamTypes(1) As CallaRo.enuParamType
        Dim nMin(1) As Single
        Dim nMax(1) As Single
        Dim nDefaults(1) As Single
        Dim nStep(1) As Single
        Dim bShowDefault(1) As Boolean
        Dim nDisplayMin(1) As Single
        Dim nDisplayMax(1) As Single
        Dim bDisplayAsPercent(1) As Boolean
        Dim anDecimalPlaces(1) As Integer
        ' Only the second parameter's option lists are filled; Point is entered as a plain number.
        Dim anOptionValues()() As Integer = {New Integer(3) {}, New Integer(3) {}}
        Dim asOptionNames()() As String = {New String(3) {}, New String(3) {}}


        sParamNames(0) = "Point"
        sParamNames(1) = "Price Type"

        anParamTypes(1) = CallaRo.enuParamType.ePTOptionList

        nMin(0) = POINT_MIN
        nDefaults(0) = POINT_MIN
        nMax(0) = POINT_MAX
        nStep(0) = 1

        nMin(1) = PRICETYPE_MIN
        ' Default Price Type 1 selects Close.
        nDefaults(1) = 1
        nMax(1) = PRICETYPE_MAX
        nStep(1) = 1

        nDisplayMin(0) = POINT_MIN
        nDisplayMax(0) = POINT_MAX
        nDisplayMin(1) = PRICETYPE_MIN
        nDisplayMax(1) = PRICETYPE_MAX


        bDisplayAsPercent(0) = False
        bDisplayAsPercent(1) = False

        bShowDefault(0) = False
        bShowDefault(1) = True


        anDecimalPlaces(0) = 0
        anDecimalPlaces(1) = 4


        ' Option values are the Price Type codes tested in indPriceRetracement: 0 Open, 1 Close, 2
        ' High, 3 Low.
        anOptionValues(1)(0) = 0
        anOptionValues(1)(1) = 1
        anOptionValues(1)(2) = 2
        anOptionValues(1)(3) = 3

        asOptionNames(1)(0) = "Open"
        asOptionNames(1)(1) = "Close"
        asOptionNames(1)(2) = "High"
        asOptionNames(1)(3) = "Low"

        ' The base-class initializers run after all arrays are filled; the parameter values
        ' registered here are read later through mafParamValue.
        Me.InitializeIndicator(CallaRo.enuIndicatorType.eINDCustomIndicator)
        InitializeDescription("Price Retracement", "PRT", "")
        InitializeDisplaySettings(1)
        InitializeParameters(2, sParamNames, anParamTypes, nDefaults)
        InitializeParameterDisplaySettings(nDisplayMin, nDisplayMax, bShowDefault, anDecimalPlaces, anOptionValues, asOptionNames)
        InitializeOptimization(nMin, nMax, nStep, bDisplayAsPercent)
    End Sub
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase,
                              ByVal oIndicators As CallaRo.CIndicatorLibBase,
                              ByVal oPlot As CallaRo.CSystemPlotExBase,
                              ByVal oSignals As CallaRo.CVoteLineBase)

        Dim arr As Single()

        'if there is no data, then exit
        If oDP.NumRec <= 0 Then
            Exit Sub
        End If

        ' The same array serves as both the data and the scale arguments; nothing is drawn when
        ' the computation returns False.
        If indPriceRetracement(oDP, arr) = True Then

            oPlot.PlotFullScaleAuto(arr, arr)
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, arr, manLineColor(0), manLineStyle(0), manLineWidth(0), arr, arr)

        End If

    End Sub
    ''' <summary>
    ''' Applies the same ranges that indPriceRetracement checks and reports the first violation
    ''' through sErrorDescription.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean


        If mafParamValue(0) < POINT_MIN Or mafParamValue(0) > POINT_MAX Then
            sErrorDescription = "Point must be between " + Format(POINT_MIN, "") + " and " + Format(POINT_MAX, "") + "."
            Return False
        End If

        If mafParamValue(1) < PRICETYPE_MIN Or mafParamValue(1) > PRICETYPE_MAX Then
            sErrorDescription = "Price Type must be between " + Format(PRICETYPE_MIN, "") + " and " + Format(PRICETYPE_MAX, "") + "."
            Return False
        End If
        Return True

    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase,
                                                 ByVal oIndicators As CallaRo.CIndicatorLibBase,
                                                 ByRef afLongIndicator() As Single,
                                                 ByRef afShortIndicator() As Single,
                                                 ByRef bSeperateArrays As Boolean) As Boolean

        'if there is no data, then exit
        If oDP.NumRec <= 0 Then
            GetEntryFilterData = False
            Exit Function
        End If


        ' Long and short filters get identical values; the short array is a clone, and
        ' bSeperateArrays False marks them as not distinct.
        GetEntryFilterData = indPriceRetracement(oDP, afLongIndicator)
        If (GetEntryFilterData = True) Then
            afShortIndicator = afLongIndicator.Clone
        End If

        bSeperateArrays = False

    End Function

    ''' <summary>
    ''' Sizes afIndicator to one value per bar and fills it. It returns False without allocating
    ''' when there is no data or a parameter is out of range.
    ''' </summary>
    Private Function indPriceRetracement(ByVal oDP As CallaRo.CNSDPBase,
                              ByRef afIndicator() As Single) As Boolean

        Dim oPivotPoint As New ARM2_PivotPoint
        Dim nToday As Integer
        Dim fRetracement As Single
        Dim nIndex1, nIndex2, nIndex3 As Integer

        If oDP.NumRec <= 0 Then
            indPriceRetracement = False
            Exit Function
        End If

        If mafParamValue(0) < POINT_MIN Or
           mafParamValue(0) > POINT_MAX Or
           mafParamValue(1) < PRICETYPE_MIN Or
           mafParamValue(1) > PRICETYPE_MAX Then
            indPriceRetracement = False
            Exit Function
        End If

        Dim afOpen() As Single = oDP.ArrOpen
        Dim afClose() As Single = oDP.ArrClose
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        With oDP

            ReDim afIndicator(.NumRec - 1)
            For nToday = 0 To .NumRec - 1

                ' With Point p, index2 = today - p is the reference bar, index1 the bar after it
                ' and index3 the bar before it. Example: p 1 and today 10 give bars 10, 9 and 8.
                ' Closes of 100, 110 and 105 on bars 8, 9 and 10 give 100 * (105 - 110) / |100 -
                ' 110| = -50.
                nIndex1 = nToday - CInt(mafParamValue(0)) + 1
                nIndex2 = nToday - CInt(mafParamValue(0))
                nIndex3 = nToday - CInt(mafParamValue(0)) - 1

                ' index3 is the smallest of the three, so the first p+1 bars get FLT_FLOOR.
                If nIndex1 < 0 Or nIndex2 < 0 Or nIndex3 < 0 Then
                    afIndicator(nToday) = FLT_FLOOR
                ElseIf mafParamValue(1) = 1 And afClose(nIndex3) <> afClose(nIndex2) Then

                    ' The earlier move is taken as an absolute size, so the sign comes only from
                    ' the newer move: positive when price rose from index2 to index1.
                    fRetracement = afClose(nIndex3) - afClose(nIndex2)
                    fRetracement = Math.Abs(fRetracement)
                    afIndicator(nToday) = 100 * (afClose(nIndex1) - afClose(nIndex2)) / fRetracement
                ElseIf mafParamValue(1) = 2 And afHigh(nIndex3) <> afHigh(nIndex2) Then

                    fRetracement = afHigh(nIndex3) - afHigh(nIndex2)
                    fRetracement = Math.Abs(fRetracement)

                    afIndicator(nToday) = 100 * (afHigh(nIndex1) - afHigh(nIndex2)) / fRetracement

                ElseIf mafParamValue(1) = 3 And afLow(nIndex3) <> afLow(nIndex2) Then

                    fRetracement = afLow(nIndex3) - afLow(nIndex2)
                    fRetracement = Math.Abs(fRetracement)

                    afIndicator(nToday) = 100 * (afLow(nIndex1) - afLow(nIndex2)) / fRetracement
                ElseIf mafParamValue(1) = 0 And afOpen(nIndex3) <> afOpen(nIndex2) Then

                    fRetracement = afOpen(nIndex3) - afOpen(nIndex2)
                    fRetracement = Math.Abs(fRetracement)

                    afIndicator(nToday) = 100 * (afOpen(nIndex1) - afOpen(nIndex2)) / fRetracement
                Else
                    ' Reached when the selected series is equal at index3 and index2, which avoids
                    ' dividing by zero, or when Price Type is not a whole number from 0 to 3.
                    afIndicator(nToday) = FLT_FLOOR
                End If


            Next
        End With
        indPriceRetracement = True

    End Function

    Public Enum enuPivotType As Short
        enuPivotTypePeak = 0
        enuPivotTypeValley = 1
    End Enum

End Class
