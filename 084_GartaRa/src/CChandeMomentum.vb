''' <summary>
''' Computes the Chande Momentum Oscillator from close prices over a Periods window and shows it in
''' a separate, auto-scaled window. Unlike its sibling indicators the class is not NotInheritable,
''' so it can be subclassed. The constructor registers one series with an explicit width and one
''' period parameter. Plot and GetEntryFilterData each fetch the price arrays and run the same
''' library call with the current period. Plot draws the result, while GetEntryFilterData copies it
''' into independent long and short series. Neither method validates the period; ValidParameters
''' does that.
''' </summary>
Public Class CChandeMomentum
    Inherits CallaRo.CIndicatorBase

    ''' <summary>
    ''' Holds the lowest finite Single value, the negative of Single.MaxValue.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -3.4028235E+38

    Public Sub New()

        Dim sLongDescription As String = "Chande Momentum Oscillator"
        Dim asIO() As String = {"Indicator"} 'Series Names
        Dim aColors() As System.Drawing.Color = {Color.Green}     'Series Colors
        Dim aLineStyle(0) As CallaRo.enuLineStyle                   'Series Styles -shorter array results in 
        '                                                           'remaining series being filled with the
        '                                                           'first item within the array.
        Dim aLineWidth() As Short = {1}
        Dim asParamNames() As String = {"Periods"}
        Dim anParamTypes() As CallaRo.enuParamType = {CallaRo.enuParamType.Period}
        Dim afParamValues() As Single = {20.0} 'Default
        Dim afParamAmendStep() As Single = {2.0}
        Dim afParamMaximumAmend() As Single = {100.0}
        ' The optimization sweep from 2 to 20 in steps of 1 covers 19 values, and its lower end
        ' matches the validation floor of two.
        Dim afParamMinimum() As Single = {2.0} 'Minimum
        Dim afParamMaximum() As Single = {20.0} 'Maximum
        Dim afParamStepSize() As Single = {1.0} 'Optimization Step Size
        Dim abOptimize() As Boolean = {True} 'Optimization Use

        'Initialization
        InitializeIndicator(CallaRo.enuIndicatorType.SeparateWindow)
        InitializeDescription("ChandeMomentumOscillator", "CMO", sLongDescription)
        InitializeDisplaySettings(1, asIO, aColors, aLineStyle, aLineWidth)
        InitializeParameters(1, asParamNames, anParamTypes, afParamValues)
        InitializeParameterDisplaySettings(afParamAmendStep, afParamMaximumAmend)
        InitializeOptimization(afParamMinimum, afParamMaximum, afParamStepSize, abOptimize)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If ParameterValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two."
            Return (False)
        End If
        Return (True)

    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        Dim arrOpen() As Single, arrHigh() As Single, arrLow() As Single, arrClose() As Single
        ' CType to Integer rounds half to even, so 20.5 becomes 20.
        Dim nPeriods As Integer = CType(ParameterValue(0), Integer)
        Dim afIndicator() As Single

        arrHigh = oDP.ArrHigh()
        arrLow = oDP.ArrLow()
        arrClose = oDP.ArrClose()
        arrOpen = oDP.ArrOpen()

        With oDP

            If oIndicators.indChandeMomentumOscillator(0, .NumRec - 1, nPeriods, arrClose, afIndicator) Then

                ' Drawing starts at index nPeriods, so with the default of 20 the first 20 bars,
                ' indexes 0 to 19, are not drawn.
                oPlot.PlotFullIndicator(nStart:=nPeriods, _
                                        nEnd:=.NumRec - 1, _
                                        ref:=afIndicator, _
                                        nColor:=(manLineColor(0)), _
                                        style:=(LineStyle(0)), _
                                        Width:=(LineWidth(0)), _
                                        arrHigh:=afIndicator, _
                                        arrLow:=afIndicator)
                oPlot.PlotFullScaleAuto(arrHigh:=afIndicator, _
                                        arrLow:=afIndicator)

            End If

        End With

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim arrOpen() As Single, arrHigh() As Single, arrLow() As Single, arrClose() As Single
        Dim afIndicator() As Single
        Dim Result As Boolean
        Dim nPeriods As Integer = CType(ParameterValue(0), Integer)

        arrHigh = oDP.ArrHigh()
        arrLow = oDP.ArrLow()
        arrClose = oDP.ArrClose()
        arrOpen = oDP.ArrOpen()

        With oDP

            Result = oIndicators.indChandeMomentumOscillator(0, .NumRec - 1, nPeriods, arrClose, afIndicator)

        End With

        ' The copy depends only on the array existing, not on Result. If the call fails but still
        ' leaves an array, the outputs are filled while the function returns False. If no array
        ' exists, the outputs keep what the caller passed.
        If afIndicator IsNot Nothing Then
            afLongIndicator = CType(afIndicator.Clone, Single())
            afShortIndicator = CType(afIndicator.Clone, Single())
        End If
        bSeperateArrays = False
        Return Result

    End Function

End Class
