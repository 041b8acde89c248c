''' <summary>
''' Computes Chaikin Money Flow from high, low, close and volume over a Periods window and plots it
''' in a separate, auto-scaled window. The constructor registers one series with an explicit width
''' and one period parameter with editing and optimization limits, and ParameterValue later returns
''' the current period. Plot and GetEntryFilterData each fetch the price arrays and run the same
''' library call over all records. Plot then draws the result, while GetEntryFilterData hands back
''' independent copies for entry filtering. Neither method checks the period itself; that check
''' lives in ValidParameters.
''' </summary>
Public NotInheritable Class CChaikinMoneyFlow
    Inherits CallaRo.CIndicatorBase

    ''' <summary>
    ''' Equals the lowest finite Single value, the negative of Single.MaxValue.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -3.4028235E+38

    Public Sub New()

        Dim sLongDescription As String = "Chaikin Money Flow"
        Dim asIO() As String = {"Indicator"} 'Series Names
        Dim aColors() As System.Drawing.Color = {Color.Green}     'Series Colors
        Dim aLineStyle(0) As CallaRo.enuLineStyle                   'Series Styles -shorter array results in 
        '                                                           'remaining series being filled with the
        '                                                           'first item within the array.
        Dim aLineWidth() As Short = {1}
        Dim asParamNames() As String = {"Periods"}
        Dim anParamTypes() As CallaRo.enuParamType = {CallaRo.enuParamType.Period}
        Dim afParamValues() As Single = {21.0} 'Default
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
        InitializeDescription("Chaikin Money Flow", "CHMF", sLongDescription)
        InitializeDisplaySettings(1, asIO, aColors, aLineStyle, aLineWidth)
        InitializeParameters(1, asParamNames, anParamTypes, afParamValues)
        InitializeParameterDisplaySettings(afParamAmendStep, afParamMaximumAmend)
        InitializeOptimization(afParamMinimum, afParamMaximum, afParamStepSize, abOptimize)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' A period of exactly 2 passes, while 1.9 or anything lower fails with the message set.
        If ParameterValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two."
            Return (False)
        End If
        Return (True)

    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        ' CType to Integer rounds half to even, so 20.5 becomes 20 and 21.5 becomes 22.
        Dim nPeriods As Integer = CType(ParameterValue(0), Integer)
        Dim arrHigh() As Single = oDP.ArrHigh()
        Dim arrLow() As Single = oDP.ArrLow()
        Dim arrClose() As Single = oDP.ArrClose()
        Dim arrVolume() As Single = oDP.ArrVolume()
        Dim afIndicator() As Single

        With oDP

            If oIndicators.indChaikinMoneyFlow(0, .NumRec, nPeriods, arrHigh, arrLow, arrClose, arrVolume, afIndicator) Then

                ' Drawing starts at index nPeriods, so with the default of 21 the first 21 bars,
                ' indexes 0 to 20, are left out of the line.
                oPlot.PlotFullIndicator(nStart:=nPeriods, _
                                        nEnd:=.NumRec - 1, _
                                        ref:=afIndicator, _
                                        nColor:=(manLineColor(0)), _
                                        style:=(LineStyle(0)), _
                                        Width:=(LineWidth(0)), _
                                        arrHigh:=afIndicator, _
                                        arrLow:=afIndicator)

                ' The scale comes from the indicator values themselves, which are passed as both
                ' the high and the low series.
                oPlot.PlotFullScaleAuto(arrHigh:=afIndicator, _
                                        arrLow:=afIndicator)

            End If

        End With

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim ArrHigh() As Single = oDP.ArrHigh()
        Dim ArrLow() As Single = oDP.ArrLow()
        Dim ArrClose() As Single = oDP.ArrClose()
        Dim ArrVolume() As Single = oDP.ArrVolume()
        Dim afIndicator() As Single
        Dim Result As Boolean
        Dim nPeriods As Integer = CType(ParameterValue(0), Integer)

        With oDP

            Result = oIndicators.indChaikinMoneyFlow(0, .NumRec, nPeriods, ArrHigh, ArrLow, ArrClose, ArrVolume, afIndicator)

        End With

        ' On failure the output arrays and bSeperateArrays are left untouched.
        If Not Result Then Return False

        ' Separate clones give the long and short series their own storage, so a change to one
        ' shows neither in the other nor in afIndicator.
        afLongIndicator = CType(afIndicator.Clone, Single())
        afShortIndicator = CType(afIndicator.Clone, Single())
        bSeperateArrays = False
        Return Result

    End Function

End Class
