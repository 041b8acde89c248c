Imports Xunit

' 021_FulcrumSystem: a signal where the close comes within Cushion x ATR of a confirmed swing
' pivot, once more bars than Lookback have passed.
Public Class FulcrumSystemTests

    ' A rise to a top on bar 8 (high 31), confirmed when the close falls more than one ATR below
    ' its close; a fall to a bottom on bar 12 and a climb back to within one ATR of the top
    Private Shared ReadOnly mafSwing() As Single = {10, 10, 10, 10, 14, 18, 22, 26, 30, 28, 26, 24, 22, 25, 29, 30}

    ' The bars of the signals (a fulcrum signal has no direction)
    Private Shared Function SignalBars(ByVal ParamArray asParams() As String) As String()
        Return StartTests.RunOn("FulcrumSystem.CSystemFulcrumSR", mafSwing, asParams).Select(Function(s) s.Split(" "c)(0)).ToArray()
    End Function

    <Fact>
    Public Sub SignalsWhereTheCloseComesBackToAPivot()
        ' Pivot Sense 1, Cushion 1, Lookback 4, ATR over 2 bars: closes 29 and 30 lie within the
        ' ATR (about 3) of the top at 31
        Assert.Equal({"14", "15"}, SignalBars("1", "1", "4", "2"))
        Assert.EndsWith(" Fulcrum", StartTests.RunOn("FulcrumSystem.CSystemFulcrumSR", mafSwing, "1", "1", "4", "2")(0))
        ' A Lookback of 14 holds back the signal on bar 14
        Assert.Equal({"15"}, SignalBars("1", "1", "14", "2"))
    End Sub

End Class
