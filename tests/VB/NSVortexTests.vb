Imports Xunit

' 018_NSVortex: Vortex Plus and Minus (sums over Periods bars of |High - previous Low| and of
' |Low - previous High|, each divided by the sum of true ranges), their spread and the two systems.
Public Class NSVortexTests

    ' Up, up, down, down, up, up (High = Close + 1, Low = Close - 1): each bar's moves are 3 and 1
    ' and its true range 2, so over 3 bars Plus and Minus are 7/6 and 5/6 on bar 3, swap on bar 4
    ' (a bearish cross), stay on bar 5 and swap back on bar 6 (a bullish cross)
    Private Shared ReadOnly mafZigZag() As Single = {10, 11, 12, 11, 10, 11, 12}

    ' The values that the indicator plots on its line nLine (1 for the first) by bar
    Friend Shared Function LineValues(ByVal asLines() As String, ByVal nLine As Integer) As Dictionary(Of Integer, Single)
        Dim oValues As New Dictionary(Of Integer, Single)
        Dim nFound As Integer = 0
        For Each sLine As String In asLines
            If sLine.StartsWith("Plot") Then
                nFound += 1
            ElseIf nFound = nLine Then
                Dim asParts() As String = sLine.Split(" "c)
                ' Marks ("0 PlotFullScaleAuto scale") follow the lines
                If asParts(1).StartsWith("Plot") Then Exit For
                oValues(CInt(asParts(0))) = Single.Parse(asParts(2), Globalization.CultureInfo.InvariantCulture)
            End If
        Next
        Return oValues
    End Function

    <Fact>
    Public Sub VortexPlotsPlusAndMinus()
        Dim asLines() As String = StartTests.RunOn("NSVortex.CVortex", mafZigZag, "3")
        Assert.Equal(7 / 6, LineValues(asLines, 1)(3), 4)
        Assert.Equal(5 / 6, LineValues(asLines, 2)(3), 4)
        Assert.Equal(5 / 6, LineValues(asLines, 1)(4), 4)
        Assert.Equal(7 / 6, LineValues(asLines, 2)(4), 4)
        ' Before the first 3-bar window (bar 2) the lines are 0
        Assert.Equal(0, LineValues(asLines, 1)(1))
        Assert.Equal(0, LineValues(asLines, 2)(1))
    End Sub

    <Fact>
    Public Sub VortexSpreadPlotsPlusLessMinus()
        Dim oSpread As Dictionary(Of Integer, Single) = LineValues(StartTests.RunOn("NSVortex.CVortexSpread", mafZigZag, "3"), 1)
        Assert.Equal(1, oSpread(2), 4)
        Assert.Equal(1 / 3, oSpread(3), 4)
        Assert.Equal(-1 / 3, oSpread(4), 4)
        Assert.Equal(1 / 3, oSpread(6), 4)
    End Sub

    <Fact>
    Public Sub CrossoverSystemSignalsWherePlusCrossesMinus()
        Assert.Equal({"4 2024-01-05 Short", "6 2024-01-07 Long"}, StartTests.RunOn("NSVortex.CSystemVortexX", mafZigZag, "3"))
        ' No more bars than Periods: no signals
        Assert.Empty(StartTests.RunOn("NSVortex.CSystemVortexX", mafZigZag, "7"))
    End Sub

    <Fact>
    Public Sub SpreadSystemSignalsWhereTheSpreadCrossesItsLevels()
        ' The spread falls from 1 through 0.5 on bar 3 and rises from -1/3 through -0.2 on bar 6
        Assert.Equal({"3 2024-01-04 Short", "6 2024-01-07 Long"}, StartTests.RunOn("NSVortex.CSystemVortexSpread", mafZigZag, "3", "-0.2", "0.5"))
        ' Periods 1, its minimum: the spread of each bar alone (1 up, -1 down), from bar 0
        Assert.Equal({"3 2024-01-04 Short", "5 2024-01-06 Long"}, StartTests.RunOn("NSVortex.CSystemVortexSpread", mafZigZag, "1", "-0.2", "0.5"))
    End Sub

End Class
