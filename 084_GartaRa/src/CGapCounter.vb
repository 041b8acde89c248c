' Produces a gap-count series through the library's indGapCounter, plots it as an oscillator and
' exposes it as entry-filter data. Five parameters set the window, the minimum gap size, the unit
' that size is measured in, the ATR window and which gap directions count. Plot and
' GetEntryFilterData both turn the direction setting into two flags and pass everything to
' indGapCounter, which fills the output array.
Imports CallaRo
Public NotInheritable Class CGapCounter
    Inherits CIndicatorBase

#Region "Enums"

    ''' <summary>
    ''' Values run 0, 1, 2 in declaration order, matching the list values and the 0 to 2 range
    ''' checked for parameter 4. Reordering members would change what a stored setting means.
    ''' </summary>
    Public Enum enuGapMethod
        enuGapUp
        enuGapDown
        enuGapEither
    End Enum

#End Region

    Public Sub New()
        MyBase.New()

        ' Parameter 2 is an enuPriceUnit (ATR, Percent, Points), parameter 4 an enuGapMethod.
        ' Periods, gap size, unit and ATR periods default as the script language's GAP function
        ' gives them (50, 2, 3, 14); gaps either way are counted.
        Dim asParamName() As String = {"Periods", "Gap Size", "Price Unit", "ATR Periods", "Gap Method"}
        ' These arrays are parallel: index i of each describes parameter i, so they must stay the
        ' same length and in the same order as asParamName.
        Dim anParamType() As enuParamType = {enuParamType.Period, enuParamType.Def, enuParamType.List, enuParamType.Period, enuParamType.List}
        Dim afDefault() As Single = {50, 2, enuPriceUnit.enuPriceUnitPoints, 14, enuGapMethod.enuGapEither}
        Dim afMin() As Single = {1, 0, 1, 1, 0}
        Dim afMax() As Single = {250, 100, 3, 100, 2}
        ' Only parameters 2 and 4 are lists; the other slots hold 0 and Nothing.
        Dim anListCount() As Integer = {0, 0, 3, 0, 3}
        Dim anListValues()() As Integer = {Nothing, Nothing, New Integer() {1, 2, 3}, Nothing, New Integer() {0, 1, 2}}
        Dim asListNames()() As String = {Nothing, Nothing, New String() {"ATR", "Percent", "Points"}, Nothing, New String() {"Up", "Down", "Either"}}

        InitializeIndicator(enuIndicatorType.Oscillator)
        InitializeDescription("Gap Counter", "GAP", "")
        InitializeDisplaySettings(1, New String() {"Indicator"}, New Color() {Color.Blue})
        InitializeParameters(asParamName.Length, asParamName, anParamType, afDefault)
        InitializeParameterDisplaySettings(afMin, afMax, Nothing, anListCount, anListValues, asListNames)
    End Sub


    ''' <summary>
    ''' Checks run in order, and the first failure sets the message. Gap size is not checked here
    ''' and is bounded only by its 0 to 100 display limits.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If (ParameterValue(0) < 1 Or ParameterValue(3) < 1) Then
            sErrorDescription = "Periods cannot be less than one (1)."
            Return False
        ElseIf (ParameterValue(4) < 0 Or ParameterValue(4) > 2) Then
            sErrorDescription = "Invalid Gap method value!"
            Return False
        ElseIf (ParameterValue(2) < 1 Or ParameterValue(2) > 3) Then
            sErrorDescription = "Invalid Price Unit value!"
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim enGapMethod As enuGapMethod = CInt(ParameterValue(4))
        Dim enPriceUnit As enuPriceUnit = CInt(ParameterValue(2))
        ' Either sets both flags, so method 2 counts up and down gaps. Method 0 sets only
        ' bCheckUp, and method 1 sets only bCheckDown.
        Dim bCheckUp As Boolean = (enGapMethod = enuGapMethod.enuGapEither Or enGapMethod = enuGapMethod.enuGapUp)
        Dim bCheckDown As Boolean = (enGapMethod = enuGapMethod.enuGapEither Or enGapMethod = enuGapMethod.enuGapDown)

        With oDP
            Dim afValues() As Single
            Dim afDummy() As Single
            ' Stops before the library call when there are no records or either window is not
            ' positive, leaving the chart untouched.
            If (.NumRec <= 0 Or ParameterValue(0) <= 0 Or ParameterValue(3) <= 0) Then Exit Sub
            ' Gap size is passed as a Single without rounding, so a size such as 0.5 reaches the
            ' library as is. Both windows are rounded by CInt.
            If (oIndicators.indGapCounter(0, .NumRec, .ArrOpen, .ArrHigh, .ArrLow, .ArrClose, _
                                          CInt(ParameterValue(0)), ParameterValue(1), enPriceUnit, CInt(ParameterValue(3)), bCheckUp, bCheckDown, _
                                          afValues) = True) Then

                'Plot value scale
                ReDim afDummy(afValues.Length - 1)
                ' afDummy comes from ReDim, so it holds zeros and has the same length as the
                ' result. It goes alongside the counts to both the scale call and the indicator
                ' call.
                oPlot.PlotFullScaleAuto(afDummy, afValues)

                'Plot indicator
                oPlot.PlotFullIndicator(0, .NumRec - 1, afValues, manLineColor(0), manLineStyle(0), manLineWidth(0), afDummy, afValues)

            End If
        End With
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim bCheckUp As Boolean
        Dim bCheckDown As Boolean
        Dim bSuccess As Boolean

        Dim enGapMethod As enuGapMethod = CInt(ParameterValue(4))
        Dim enPriceUnit As enuPriceUnit = CInt(ParameterValue(2))
        bCheckUp = (enGapMethod = enuGapMethod.enuGapEither Or enGapMethod = enuGapMethod.enuGapUp)
        bCheckDown = (enGapMethod = enuGapMethod.enuGapEither Or enGapMethod = enuGapMethod.enuGapDown)

        With oDP
            ' Unlike Plot, this guard does not test the ATR window. When it fails, neither output
            ' array nor bSeperateArrays is assigned.
            If (.NumRec <= 0 Or ParameterValue(0) <= 0) Then
                bSuccess = False
            Else
                bSuccess = oIndicators.indGapCounter(0, .NumRec, .ArrOpen, .ArrHigh, .ArrLow, .ArrClose, _
                                              CInt(ParameterValue(0)), ParameterValue(1), enPriceUnit, CInt(ParameterValue(3)), bCheckUp, bCheckDown, _
                                              afLongIndicator)
                ' Clone gives the short side its own copy, so changing one array leaves the other
                ' intact.
                If (bSuccess = True) Then afShortIndicator = afLongIndicator.Clone
                bSeperateArrays = False
            End If
            Return bSuccess
        End With
    End Function

End Class
