Imports System.IO
Imports Xunit

' 041_NSCandlePatternSystems: one system a candle pattern of 090, each from the start on the bars of
' its pattern after a trend (SeldaTiaTests' candles). A signal prints as: bar, date, signal, at the
' pattern's last bar, long for the bullish pattern and short for the bearish one.
Public Class NSCandlePatternSystemsTests

    <Theory>
    <InlineData("BH", "beltbull", "20 2024-01-29", "beltbear", "20 2024-01-29")>
    <InlineData("CA", "counterbull", "21 2024-01-30", "counterbear", "21 2024-01-30")>
    <InlineData("DS", "dojibull", "21 2024-01-30", "dojibear", "21 2024-01-30")>
    <InlineData("EL", "engulfbull", "21 2024-01-30", "engulfbear", "21 2024-01-30")>
    <InlineData("HAM", "haramibull", "21 2024-01-30", "haramibear", "21 2024-01-30")>
    <InlineData("HMR", "hammer", "20 2024-01-29", "hangingman", "20 2024-01-29")>
    <InlineData("IHM", "invhammer", "21 2024-01-30", "shootingstar", "21 2024-01-30")>
    <InlineData("KCK", "kickbull", "21 2024-01-30", "kickbear", "21 2024-01-30")>
    <InlineData("MES", "morningstar", "22 2024-01-31", "eveningstar", "22 2024-01-31")>
    <InlineData("PL", "piercing", "21 2024-01-30", "darkcloud", "21 2024-01-30")>
    <InlineData("SSS", "sandwich", "22 2024-01-31", "sidebyside", "23 2024-02-01")>
    <InlineData("TAS", "tasukibull", "22 2024-01-31", "tasukibear", "22 2024-01-31")>
    <InlineData("TI", "insideup", "22 2024-01-31", "insidedown", "22 2024-01-31")>
    <InlineData("TM", "methodsbull", "24 2024-02-02", "methodsbear", "24 2024-02-02")>
    <InlineData("TO", "outsideup", "22 2024-01-31", "outsidedown", "22 2024-01-31")>
    <InlineData("TSC", "soldiers", "22 2024-01-31", "crows", "22 2024-01-31")>
    Public Sub EachCandleSystemIsLongAtTheEndOfItsBullishPatternAndShortAtItsBearish(ByVal sCode As String, ByVal sBull As String, ByVal sLong As String, ByVal sBear As String, ByVal sShort As String)
        Assert.Equal({sLong & " Long"}, RunOnBars("NSCandlePatternSystems.CSystemPATCN" & sCode, SeldaTiaTests.CandleBars(sBull)))
        Assert.Equal({sShort & " Short"}, RunOnBars("NSCandlePatternSystems.CSystemPATCN" & sCode, SeldaTiaTests.CandleBars(sBear)))
    End Sub

    <Fact>
    Public Sub APatternSignalsOnlyWhereTheEnginesClassificationsGiveItTheStrengthAskedFor()
        ' The engine's classifications (its Assistants database, in a user folder of the test's own):
        ' the morning star's key with 7 hits and an average profit of 3, strength 3 by the pattern's
        ' defaults (hits 1, 3, 6, 8, 10 and profits 0, 1, 2, 4, 5); the evening star has none, strength 1
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "C" & Guid.NewGuid().ToString("N"))
        StartTests.FindPlugins()
        Directory.CreateDirectory(Path.Combine(sFolder, "Database"))
        For Each sFile As String In {"PatternSettings.otd", "Assistants.otd"}
            File.Copy(Path.Combine(StartTests.AppFolder(), "Database", sFile), Path.Combine(sFolder, "Database", sFile))
        Next
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(Path.Combine(sFolder, "Database", "Assistants.otd"))
        oDB.Execute("INSERT INTO [Classifications] VALUES ('CPatternCandle', 'M-ML3-111110-932', 7, 3)")
        oDB.Close()
        Try
            PelviLix.modAppUtils.AppPath = StartTests.AppFolder()
            PelviLix.modAppUtils.UserAppPath = sFolder
            If JalmeRo.modMain.goPatternMgr IsNot Nothing Then JalmeRo.modMain.goPatternMgr.Dispose()

            Assert.Equal({"22 2024-01-31 Long"}, RunOnBars("NSCandlePatternSystems.CSystemPATCNMES", SeldaTiaTests.CandleBars("morningstar"), "3"))
            Assert.Empty(RunOnBars("NSCandlePatternSystems.CSystemPATCNMES", SeldaTiaTests.CandleBars("morningstar"), "4"))
            Assert.Empty(RunOnBars("NSCandlePatternSystems.CSystemPATCNMES", SeldaTiaTests.CandleBars("eveningstar"), "3"))
        Finally
            If JalmeRo.modMain.goPatternMgr IsNot Nothing Then JalmeRo.modMain.goPatternMgr.Dispose()
            PelviLix.modAppUtils.UserAppPath = StartTests.AppFolder()
        End Try
    End Sub

End Class
