Imports Xunit

' 001_NSXSuite: each X-Suite system goes Long when its oscillator crosses above its low level, Short
' when it crosses below it, and exits a long when it crosses below its high level, from the bar
' after the first that its oscillator is worked out.
Public Class NSXSuiteTests

    ' Flat at 100, then a rise of 10 on bar 8 and a fall back on bar 14
    Private Shared ReadOnly mafStep() As Single = {100, 100, 100, 100, 100, 100, 100, 100, 110, 110, 110, 110, 110, 110, 100, 100, 100, 100, 100, 100}

    <Fact>
    Public Sub PriceRateOfChangeSystem()
        ' ROC over 4 bars, levels -5 and 5: +10% on bars 8 to 11, -9.1% on bars 14 to 17, else 0
        Dim asLines() As String = StartTests.RunOn("NSXSuite.CSystemPRCX", mafStep)
        Assert.Equal({"14 2024-01-15 Short", "18 2024-01-19 Long"}, asLines)
    End Sub

    ' Up by 2 a bar from 100 to 108, down to 96, up to 108, down to 102 (High = Close + 1, Low = Close - 1)
    Private Shared ReadOnly mafZigZag() As Single = {100, 102, 104, 106, 108, 106, 104, 102, 100, 98, 96, 98, 100, 102, 104, 106, 108, 106, 104, 102}

    <Fact>
    Public Sub AroonOscillatorSystem()
        ' Period 6: +100 on the bar of the new high (8), with no long to exit, -100 on the bar of the
        ' new low (14), back over -99 on the next bar
        Assert.Equal({"14 2024-01-15 Short", "15 2024-01-16 Long"}, StartTests.RunOn("NSXSuite.CSystemAROSCX", mafStep))
    End Sub

    <Fact>
    Public Sub MoneyFlowIndexSystem()
        ' Period 4: 100 after four rises (bars 4, 14 to 16), 0 after four falls (bars 8 to 10)
        Assert.Equal({"8 2024-01-09 Short", "11 2024-01-12 Long", "17 2024-01-18 Exit"}, StartTests.RunOn("NSXSuite.CSystemMFIX", mafZigZag, "4"))
    End Sub

    <Fact>
    Public Sub SlowStochasticSystem()
        ' K 5, D 2: slow %D 12.9, 10.6, 10.0, 16.9 on bars 8 to 11; 87.1, 89.4, 90.0, 83.1 on bars 14 to 17
        Assert.Equal({"8 2024-01-09 Short", "12 2024-01-13 Long", "18 2024-01-19 Exit"}, StartTests.RunOn("NSXSuite.CSystemSTOX", mafZigZag, "5", "2"))
    End Sub

    <Fact>
    Public Sub UltimateOscillatorSystem()
        ' Periods 2, 4, 8, levels 40 and 60: 35.7, 35.1, 34.5 on bars 8 (the first, which crosses
        ' nothing) to 10, 61.3 to 65.5 on bars 13 to 16, 38.7 on bar 19
        Assert.Equal({"11 2024-01-12 Long", "17 2024-01-18 Exit", "19 2024-01-20 Short"}, StartTests.RunOn("NSXSuite.CSystemULTX", mafZigZag, "2", "4", "8", "40", "60"))
    End Sub

End Class
