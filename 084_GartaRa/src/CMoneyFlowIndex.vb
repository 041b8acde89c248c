' Computes the library's money flow index over a Periods lookback from high, low, close and
' volume. It plots the result in its own panel against fixed reference levels at 0, 20, 80 and
' 100. There is no private helper: Plot and GetEntryFilterData each make the same library call,
' the first drawing on success and the second returning the series. ValidParameters requires a
' period of at least 2, and neither of the other two methods checks it.
Imports CallaRo

Public NotInheritable Class CMoneyFlowIndex
    Inherits CIndicatorBase

    Public Sub New()

        '//Initialize the Indicator
        Dim sParamName() As String = {"Periods"}
        Dim anParamType() As enuParamType = {enuParamType.ptLookbackPeriods}
        ' Defaults to 14 periods. Optimization runs 6, 10, 14, 18, 22, with the stop reached
        ' exactly by steps of 4, within display limits of 2 to 100.
        Dim anParamDefault() As Single = {14}

        Dim anParamOptStart() As Single = {6}
        Dim anParamOptStop() As Single = {22}
        Dim anParamOptStep() As Single = {4}
        Dim abParamOptimize() As Boolean = {True}
        Dim anParamDisplayMin() As Single = {2}
        Dim anParamDisplayMax() As Single = {100}

        Dim sLineDesc() As String = {"Indicator"}
        Dim anLineColor() As System.Drawing.Color = _
            New System.Drawing.Color() {System.Drawing.Color.Green}

        ' Registered with the volume indicator type.
        Me.InitializeIndicator(enuIndicatorType.volume)
        Me.InitializeDescription("Money Flow Index", "MFI", "")
        ' Uses the three-argument display setup, so no line-style array is supplied.
        Me.InitializeDisplaySettings(1, sLineDesc, anLineColor)
        Me.InitializeParameters(sParamName.Length, _
                                 sParamName, _
                                 anParamType, _
                                 anParamDefault)
        Me.InitializeParameterDisplaySettings( _
                                 anParamDisplayMin, _
                                 anParamDisplayMax, _
                                 Nothing, _
                                 Nothing, _
                                 Nothing, _
                                 Nothing)
        Me.InitializeOptimization( _
                                 anParamOptStart, _
                                 anParamOptStop, _
                                 anParamOptStep, _
                                 abParamOptimize)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, _
                            ByVal oIndicators As CIndicatorLibBase, _
                            ByVal oPlot As CallaRo.CSystemPlotExBase, _
                            ByVal oSignals As CallaRo.CVoteLineBase)

        Dim afMoneyFlow() As Single
        ' An upper bound of 3 gives four elements, indices 0 to 3, matching the count 4 passed to
        ' PlotFullScaleCustom.
        Dim afMaxScale(3) As Single
        Dim asMaxScale(3) As String

        With oDP

            ' The period is rounded with CInt using ties to even, so 13.5 and 14.5 both become 14.
            If oIndicators.indMoneyFlowIndex(0, _
                                                           .NumRec, _
                                                           .ArrHigh(), _
                                                           .ArrLow(), _
                                                           .ArrClose(), _
                                                           .ArrVolume(), _
                                                           CInt(mafParamValue(0)), _
                                                           afMoneyFlow) Then
                oPlot.PlotFullIndicator(0, _
                                       .NumRec - 1, _
                                       afMoneyFlow, _
                                       manLineColor(0), manLineStyle(0), manLineWidth(0), _
                                       afMoneyFlow, _
                                       afMoneyFlow)

                ' Levels fill indices 0 to 3 in ascending order as 0, 20, 80, 100. Each label
                ' holds the same number as text at the same index.
                afMaxScale(3) = 100
                afMaxScale(2) = 80
                afMaxScale(1) = 20
                afMaxScale(0) = 0

                asMaxScale(3) = "100"
                asMaxScale(2) = "80"
                asMaxScale(1) = "20"
                asMaxScale(0) = "0"

                ' The series serves as its own lower and upper bound under the four fixed levels.
                oPlot.PlotFullScaleCustom(4, _
                                           afMaxScale, _
                                           asMaxScale, _
                                           afMoneyFlow, _
                                           afMoneyFlow, _
                                           False, _
                                           oPlot.Palette(enuPCDPalette.Default))
            End If


        End With

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Rejects periods below 2, such as 1 or 1.5, by setting the message and returning False.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two (2)."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, _
                                                    ByVal oIndicators As CIndicatorLibBase, _
                                                    ByRef afLongIndicator() As Single, _
                                                    ByRef afShortIndicator() As Single, _
                                                    ByRef bSeperateArrays As Boolean) As Boolean
        Dim bReturnCode As Boolean

        With oDP

            ' Makes the same library call as Plot. On failure the short output stays unassigned;
            ' on success it is the same array as the long output.
            bReturnCode = oIndicators.indMoneyFlowIndex(0, _
                                                               .NumRec, _
                                                               .ArrHigh(), _
                                                               .ArrLow(), _
                                                               .ArrClose(), _
                                                               .ArrVolume(), _
                                                               CInt(mafParamValue(0)), _
                                                               afLongIndicator)
            If bReturnCode Then
                afShortIndicator = afLongIndicator
            End If

            bSeperateArrays = False

            Return bReturnCode

        End With

    End Function

End Class
