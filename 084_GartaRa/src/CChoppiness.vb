''' <summary>
''' Computes the Choppiness index from high, low and close over one period and shows it in a
''' separate 0 to 100 window. Plot and GetEntryFilterData both route through the private
''' PlotIndicator, which checks the period and record count, runs the library call and draws only
''' when asked. Plot passes no output array and asks for drawing, while GetEntryFilterData passes no
''' plot object and only collects the values. Any change to the guards or the call therefore affects
''' both paths.
''' </summary>
Public NotInheritable Class CChoppiness
    Inherits CallaRo.CIndicatorBase

    Public Sub New()

        Dim asIO() As String = {"Indicator"} 'Series Names
        Dim aColors() As System.Drawing.Color = {Color.Orange}     'Series Colors
        Dim aLineStyle(0) As CallaRo.enuLineStyle                    'Series Styles -shorter array results in 
        '                                                           'remaining series being filled with the
        '                                                           'first item within the array.
        'Parameter Names
        Dim asParamNames() As String = {"Period"}
        'Parameter Types
        Dim anParamTypes() As CallaRo.enuParamType = {CallaRo.enuParamType.Period}
        'Default, Minimum, Maximum & Step size for optimization
        Dim afParam_Default() As Single = {14.0} 'Default
        Dim afParam_Min() As Single = {6.0} 'Minimum
        Dim afParam_Max() As Single = {22.0} 'Maximum
        Dim afParam_Step() As Single = {4.0} 'Optimization Step Size
        Dim abParam_Optimize() As Boolean = {True}
        Dim afParam_AmendStep() As Single = {1.0}
        Dim afParam_AmendMax() As Single = {100.0}

        'Initializations
        'Indicator type, description etc
        InitializeIndicator(CallaRo.enuIndicatorType.Separate0to100Window)
        InitializeDescription("Choppiness", "CHP")
        'Output & parameters
        InitializeDisplaySettings(1, asIO, aColors, aLineStyle)
        InitializeParameters(1, asParamNames, anParamTypes, afParam_Default)
        InitializeParameterDisplaySettings(afParam_AmendStep, afParam_AmendMax, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afParam_Min, afParam_Max, afParam_Step, abParam_Optimize)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Periods of one or more pass. The error branch has no Return, so the function ends with
        ' Boolean's default False after setting the message.
        If mafParamValue(0) < 1 Then
            sErrorDescription = "Period must be greater than zero."
        Else
            Return True
        End If

    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        Call PlotIndicator(oDP, Nothing, oIndicators, oPlot, True)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' This is set before the calculation, so it is False even when PlotIndicator fails and the
        ' function returns early.
        bSeperateArrays = False

        If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then Return False

        ' Both outputs refer to the same array rather than to copies.
        afShortIndicator = afLongIndicator
        Return True

    End Function


    ''' <summary>
    ''' Returns False when any guard or the library call fails, and True otherwise. oPlot is touched
    ''' only when bShouldPlot is True, so callers can pass Nothing for it when they only want
    ''' values. The record check needs nPeriods + 1 records: with 14 periods, 15 records pass, but
    ''' 14 fail because 15 &gt; 14.
    ''' </summary>
    Private Function PlotIndicator(ByVal oDP As CallaRo.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

        Dim nPeriods As Integer
        Dim bResult As Boolean

        ' CType rounds half to even, so 14.5 becomes 14, and a period that rounds below 1 stops
        ' here.
        nPeriods = CType(mafParamValue(0), Integer)
        If nPeriods < 1 Then
            Return False
        End If

        'Valid Periods

        If oDP.NumRec < 1 Then Return False

        'Enough Records

        If (nPeriods + 1) > oDP.NumRec Then Return False

        'Enough Records to Calculate the Indicator

        bResult = oIndicators.indChoppiness(0, oDP.NumRec, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), nPeriods, afIndicator)

        ' A failed library call returns False before any drawing happens.
        If bResult = False Then Return False

        If bShouldPlot = True Then

            'Plot price indicator as a simple line
            '(see CSystemPlotBase for more indicator plotting options)
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
            oPlot.PlotFullScaleAuto(arrHigh:=afIndicator, arrLow:=afIndicator)

        End If

        Return True

    End Function


End Class
