' Builds a breakout trading system on the Darvas boxes from indDarvas, and both CreateSignals and
' CreatePlot route into RunSignals. RunSignals computes boxes for the requested bar range. It then
' adds a buy when price crosses up through the box top and a sell-short when it crosses down
' through the bottom, comparing each bar with the one before. Only the plot path draws the box and
' the optional warning lines, starting at the first bar that has a nonzero box.
Imports CallaRo

Public Class CDSRSystem
    Inherits CSystemBase

    Public Sub New()

        Dim strDescription As String

        strDescription = "The Darvas breakout system generates signals when the price closes above " & _
                         "the top of the box or below the bottom of the box. The high first method is used to " & _
                         "calculate the box."

        Call MyBase.InitializeSystem(CallaRo.enuSystemClass.SystemWBounds)

        Call MyBase.InitializeDescription("Darvas Support/Resistance Breakout System", "DSR-B", strDescription)

        Call MyBase.InitializeDisplaySettings(3, New String() {"Darvas", "Warning Line Top", "Warning Line Bottom"}, _
                                                    New System.Drawing.Color() {System.Drawing.Color.DarkGoldenrod, _
                                                                                System.Drawing.Color.Green, System.Drawing.Color.Red}, _
                                                    New enuLineStyle() {enuLineStyle.Solid, enuLineStyle.Dashed, enuLineStyle.Dashed}, _
                                                    Nothing)

        ' Close Above and Close Below pick closes (nonzero) or highs and lows (zero) for both the
        ' box breakouts and the signals. The confirm count goes to indDarvas, and the warning
        ' percent only affects the plot.
        Call MyBase.InitializeParameters(4, New String() {"Close Above", "Close Below", "Top Based Box Confirms", "Warning Line Percent"}, _
             New enuParamType() {CallaRo.enuParamType.Boolean, CallaRo.enuParamType.Boolean, CallaRo.enuParamType.Number, CallaRo.enuParamType.Number}, _
             New Single() {1, 1, 3, 0})

        ' Optimization ranges, each in steps of 1: the two switches 0 to 1, confirms 3 to 10,
        ' warning percent 0 to 100.
        Call MyBase.InitializeOptimization(New Single() {0, 0, 3, 0}, New Single() {1, 1, 10, 100}, New Single() {1, 1, 1, 1}, New Boolean() {True, True, True, False})

    End Sub
    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Return "Darvas Breakout (Classic)"
        End Get
    End Property
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' RunSignals reads the bar before each tested bar, and one bar of history supplies it.
        Return 1
    End Function

    Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)
        ' This path adds signals only; oPlot is Nothing and is never touched because bPlot is
        ' False.
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        ' Runs over every bar so the plot covers the whole series; signals are added on this path
        ' too.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)
    End Sub

    Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As IOTSignals, oPlot As IOTSystemPlot, bPlot As Boolean)

        Dim lRec As Integer, lRecs As Integer, anBoxIndexes() As Integer, abBoxIsComplete() As Boolean, afTop() As Single, afBottom() As Single
        Dim blnCloseAbove As Boolean, blnCloseBelow As Boolean
        Dim afHigh() As Single, afLow() As Single, afClose() As Single
        Dim afWarningLineTop() As Single, afWarningLineBottom() As Single


        ' Any nonzero value turns a switch on, so the optimized values 0 and 1 map to off and on.
        blnCloseAbove = (mafParamValue(0) <> 0)
        blnCloseBelow = (mafParamValue(1) <> 0)

        ' An end index of 1 or less, or an invalid range, gives no signals and no plot.
        If lEndRec <= 1 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lEndRec < lStartRec Then Exit Sub

        ' lRecs is a count, so indDarvas sizes its arrays to lEndRec + 1 and leaves the entries
        ' before lStartRec at 0.
        lRecs = lEndRec - lStartRec + 1

        'get the darvas boxes and then squeeze the price bars
        If Not indDarvas(oDP, lStartRec, lRecs, blnCloseAbove, blnCloseBelow, CShort(mafParamValue(2)), afTop, afBottom, anBoxIndexes, abBoxIsComplete) Then Exit Sub

        ' Starting one bar later keeps lRec - 1 inside the computed range for the cross tests. As
        ' a result, the first requested bar never carries a signal.
        lStartRec = lStartRec + 1

        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        For lRec = lStartRec To lEndRec
            ' A buy needs the previous bar at or below the previous top and this bar above the
            ' current top. Example: closes of 19.8 then 20.3 with a top of 20 on both bars give a
            ' buy. Because of the ElseIf, a bar that qualifies both ways yields only the buy.
            If (blnCloseAbove AndAlso afClose(lRec - 1) <= afTop(lRec - 1) AndAlso afClose(lRec) > afTop(lRec)) OrElse (Not blnCloseAbove AndAlso afHigh(lRec - 1) <= afTop(lRec - 1) AndAlso afHigh(lRec) > afTop(lRec)) Then
                'Close Crosses Above the Top of the Box
                oSignals.AddSignal(enuSignals.BuyAtMarket, lRec)
            ElseIf (blnCloseBelow AndAlso afClose(lRec - 1) >= afBottom(lRec - 1) AndAlso afClose(lRec) < afBottom(lRec)) OrElse (Not blnCloseBelow AndAlso afLow(lRec - 1) >= afBottom(lRec - 1) AndAlso afLow(lRec) < afBottom(lRec)) Then
                'Close Crosses Below the Bottom of the Box
                oSignals.AddSignal(enuSignals.SellShortAtMarket, lRec)
            End If
        Next

        If bPlot = True Then

            'get the first day of valid box data
            For lRec = lStartRec To lEndRec
                ' The first bar with both levels above 0 is where a confirmed box exists. If no
                ' such bar is found, the plot starts at the shifted start bar.
                If afTop(lRec) > 0 And afBottom(lRec) > 0 Then
                    lStartRec = lRec
                    Exit For
                End If
            Next

            ' Top and bottom share the first line's colour, style and width.
            Call oPlot.PlotPriceIndicator(lStartRec, lEndRec, afTop, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))
            Call oPlot.PlotPriceIndicator(lStartRec, lEndRec, afBottom, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))


            If mafParamValue(3) > 0 And mafParamValue(3) < 100 Then
                ' The warning arrays are sized like the box arrays so the same bar indices apply.
                ' Entries before lStartRec stay 0 and fall outside the plotted range.
                ReDim afWarningLineTop(afTop.GetUpperBound(0))
                ReDim afWarningLineBottom(afBottom.GetUpperBound(0))
                'The squeezed price box bottoms
                For lRec = lStartRec To lEndRec
                    ' Example: top 20, bottom 10 and percent 25 give a top warning line of 20 -
                    ' 2.5 = 17.5 and a bottom warning line of 10 + 2.5 = 12.5.
                    afWarningLineTop(lRec) = (afTop(lRec) - ((afTop(lRec) - afBottom(lRec)) * (mafParamValue(3) / 100)))
                    afWarningLineBottom(lRec) = (afBottom(lRec) + ((afTop(lRec) - afBottom(lRec)) * (mafParamValue(3) / 100)))
                Next

                Call oPlot.PlotPriceIndicator(lStartRec, lEndRec, afWarningLineTop, Me.manLineColor(1), Me.manLineStyle(1), Me.manLineWidth(1))
                Call oPlot.PlotPriceIndicator(lStartRec, lEndRec, afWarningLineBottom, Me.manLineColor(2), Me.manLineStyle(2), Me.manLineWidth(2))
            End If
        End If

    End Sub

End Class
