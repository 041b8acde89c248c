' Draws the Darvas box bottom as a one-line price indicator. When a warning percent is set, it
' also draws a red line that sits that share of the box height above the bottom. Boxes come from
' indDarvas over every bar, using closes for both breakout tests and the default confirm count.
' GetEntryFilterData hands back the same box top and bottom as separate long and short arrays.
Imports CallaRo


Public Class CDSRIndSupport
    Inherits CIndicatorBase




    Public Sub New()


        ' Box levels are prices, so the indicator is registered as a price indicator.
        Call MyBase.InitializeIndicator(enuIndicatorType.PriceIndicator)

        Call MyBase.InitializeDescription("Darvas Box Classic Support", "DBCS", "")
        Call MyBase.InitializeDisplaySettings(1, Nothing, _
                                              New System.Drawing.Color() {System.Drawing.Color.DarkGoldenrod}, _
                                              New enuLineStyle() {0}, Nothing)


        ' The single parameter defaults to 0, which leaves the warning line off in Plot.
        Call MyBase.InitializeParameters(1, New String() {"Warning Line Percent"}, _
                                         New enuParamType() {0}, New Single() {0})


        Call MyBase.InitializeParameterDisplaySettings(New Single() {0}, New Single() {100}, Nothing, Nothing, Nothing, Nothing)


        ' The optimization range of 0 to 100 in steps of 1 matches the range that ValidParameters
        ' enforces.
        Call MyBase.InitializeOptimization(New Single() {0}, New Single() {100}, New Single() {1}, New Boolean() {0})

    End Sub


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Both ends pass this check, but Plot only draws the warning line for values strictly
        ' between 0 and 100.
        If mafParamValue(0) < 0 Or mafParamValue(0) > 100 Then
            sErrorDescription = "The warning line percentage must be a value from 0 to 100"
            Return False
        End If
        Return True
    End Function


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim lRec As Integer, anBoxIndexes() As Integer, abBoxIsComplete() As Boolean, afTop() As Single, afBottom() As Single
        Dim afTmp() As Single

        'get the darvas boxes and then squeeze the price bars
        If indDarvas(oDP, 0, oDP.NumRec, True, True, modGeneral.CONFIRM_DEFAULT, afTop, afBottom, anBoxIndexes, abBoxIsComplete) Then
            ' Only the bottom array is drawn, and afTop is used just for the warning line. Bars
            ' before the first confirmed box have a bottom of 0.
            Call oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afBottom, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))

            If mafParamValue(0) > 0 And mafParamValue(0) < 100 Then
                'The squeezed price box bottoms
                ReDim afTmp(oDP.NumRec - 1)
                For lRec = 0 To oDP.NumRec - 1
                    ' Example: bottom 10, top 20 and percent 25 give 10 + 10 * 0.25 = 12.5.
                    afTmp(lRec) = afBottom(lRec) + ((afTop(lRec) - afBottom(lRec)) * (mafParamValue(0) / 100))
                Next

                ' Red is converted to an OLE colour value here, while the main line uses the
                ' stored colour setting.
                Call oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afTmp, System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red), 1, 1)
            End If

        End If

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim anBoxIndexes() As Integer, abBoxIsComplete() As Boolean

        ' indDarvas writes box tops into the long array and box bottoms into the short one, so
        ' they are reported as separate arrays. The result is False when there are no bars.
        bSeperateArrays = True

        'get the darvas boxes and then squeeze the price bars
        Return indDarvas(oDP, 0, oDP.NumRec, True, True, modGeneral.CONFIRM_DEFAULT, afLongIndicator, afShortIndicator, anBoxIndexes, abBoxIsComplete)

    End Function

    ''' <summary>
    ''' Timeframe, MarketVision and heatmap modes are all switched off for this indicator.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
