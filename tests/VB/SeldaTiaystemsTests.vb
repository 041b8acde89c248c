Imports Xunit

' 025_SeldaTiaystems: the gap, saucer and support/resistance systems, each from the start on bars
' made to hold its pattern (SeldaTiaTests' and BrataNexTests' bars). A signal prints as: bar, date,
' signal, at the bar where the pattern ends (is confirmed), in its direction. The engine (089)
' knows no hits for these patterns, so each is of strength 1.
Public Class SeldaTiaystemsTests

    <Fact>
    Public Sub TheGapSystemSignalsAtTheBarThatConfirmsTheGapInItsDirection()
        ' A breakaway gap up after a rise (bars 94 to 96): long; down after a fall: short
        Dim asUp() As String = SeldaTiaTests.GapBars(True, "102.4,102.9,102.3,102.8").ToArray()
        Assert.Equal({"96 2024-05-14 Long"}, RunOnBars("SeldaTiaystems.CSystemPATGAP", asUp))
        Assert.Equal({"96 2024-05-14 Short"}, RunOnBars("SeldaTiaystems.CSystemPATGAP", SeldaTiaTests.AfterTrend(False, 95, 0.1, "98,98.1,97.5,97.6", "97.6,97.7,97.1,97.2")))
        ' The system's third parameter is the pattern's Type (its ninth): 2, measured gaps only
        Assert.Empty(RunOnBars("SeldaTiaystems.CSystemPATGAP", asUp, "1", "90", "2"))
        ' Strength 2 asks for more than the gap's strength
        Assert.Empty(RunOnBars("SeldaTiaystems.CSystemPATGAP", asUp, "1", "90", "0", "1", "10", "2"))
    End Sub

    <Fact>
    Public Sub TheSaucerSystemIsLongWhereTheSaucerIsBrokenUpward()
        Assert.Equal({"95 2024-05-13 Long"}, RunOnBars("SeldaTiaystems.CSystemPATSAU",
            SeldaTiaTests.Wave("0:140,20:120,40:140,60:100,64:104,68:97,72:101,76:96,80:100,84:98,88:102,92:101,96:105,104:112")))
    End Sub

    <Fact>
    Public Sub TheSupportSystemIsLongWhereSupportTurnsPriceAndShortWhereItBreaks()
        ' Support at 100 turned from at bars 32 and 52 (patterns from bar 10), closed through at 65
        Dim asBars() As String = SeldaTiaTests.Wave("0:110,10:100,20:108,30:100,40:107,50:100,60:106,70:92,80:95").ToArray()
        Assert.Equal({"32 2024-02-14 Long", "52 2024-03-13 Long", "65 2024-04-01 Short"}, RunOnBars("SeldaTiaystems.CSystemPATSAR", asBars))
        ' Min Length 30: the pattern of 22 bars gives none
        Assert.Equal({"52 2024-03-13 Long", "65 2024-04-01 Short"}, RunOnBars("SeldaTiaystems.CSystemPATSAR", asBars, "7", "1", "0.9", "30"))
    End Sub

End Class
