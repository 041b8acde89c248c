' Draws only the Darvas box tops as a resistance line, computed with indDarvas on each plot. It
' can add a dashed green warning line below the top at a percentage of the box height. Unlike the
' support and resistance variant, it supplies entry-filter data: box tops for shorts and bottoms
' for longs, in separate arrays.
Imports CallaRo

Public Class CDSRIndResistance
    Inherits CIndicatorBase

    Public Sub New()
        InitializeIndicator(enuIndicatorType.mcIndicator)
        InitializeDescription("Darvas Box Classic Resistance", "DBCR", "")
        InitializeDisplaySettings(1, Nothing, New System.Drawing.Color() {System.Drawing.Color.DarkGoldenrod}, New enuLineStyle() {enuLineStyle.mcSolid}, Nothing)
        ' The single parameter is the warning-line percentage; its default of 0 draws no warning
        ' line.
        InitializeParameters(1, New String() {"Warning Line Percent"}, New enuParamType() {enuParamType.mcFloat}, New Single() {0})
        InitializeParameterDisplaySettings(New Single() {0}, New Single() {100}, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(New Single() {0}, New Single() {100}, New Single() {1}, New Boolean() {False})
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Both 0 and 100 are accepted, but the warning line is drawn only for values strictly
        ' between them.
        If mafParamValue(0) < 0.0! Or mafParamValue(0) > 100.0! Then
            sErrorDescription = "The warning line percentage must be a value from 0 to 100"
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides Sub Plot( _
           ByVal oDP As CNSDPBase, _
           ByVal oIndicators As CIndicatorLibBase, _
           ByVal oPlot As CSystemPlotExBase, _
           ByVal oSignals As CVoteLineBase)

        Dim abCompleteBox() As Boolean
        Dim lBar As Integer
        Dim afTops() As Single
        Dim afBottoms() As Single
        Dim afHalfway() As Single
        Dim na() As Integer

        ' If the box calculation fails, nothing is drawn.
        If Not indDarvas(oDP, 0, oDP.NumRec, True, True, 3, _
            afTops, afBottoms, na, abCompleteBox) Then Exit Sub

        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afTops, manLineColor(0), manLineStyle(0), manLineWidth(0))


        If mafParamValue(0) > 0.0! And mafParamValue(0) < 100.0! Then

            ReDim afHalfway(oDP.NumRec - 1)

            For lBar = 0 To oDP.NumRec - 1
                ' Example: top 110, bottom 100 and 30 percent put the line at 107.
                afHalfway(lBar) = afTops(lBar) - ((afTops(lBar) - afBottoms(lBar)) * (mafParamValue(0) / 100.0!))
            Next

            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afHalfway, Drawing.ColorTranslator.ToOle(Drawing.Color.Green), enuLineStyle.mcDashed, 1)
        End If

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Long and short values come back in separate arrays.
        bSeperateArrays = True

        ' By the argument order used in Plot, tops fill the short array and bottoms the long
        ' array. The result is indDarvas's success flag, and the other two outputs are not
        ' requested.
        Return indDarvas(oDP, 0, oDP.NumRec, True, True, 3, _
           afShortIndicator, afLongIndicator, Nothing, Nothing)
    End Function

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
