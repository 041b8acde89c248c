Imports Xunit

' 001_NSXSuite: each X-Suite system gives Long at or below its low level and Short at or above its
' high level, from the first bar its oscillator is worked out.
Public Class NSXSuiteTests

    ' Flat at 100, then a rise of 10 on bar 8 and a fall back on bar 14
    Private Shared ReadOnly mafStep() As Single = {100, 100, 100, 100, 100, 100, 100, 100, 110, 110, 110, 110, 110, 110, 100, 100, 100, 100, 100, 100}

    <Fact>
    Public Sub PriceRateOfChangeSystem()
        ' ROC over 4 bars, levels -5 and 5: +10% on bars 8 to 11, -9.1% on bars 14 to 17
        Dim asLines() As String = StartTests.RunOn("NSXSuite.CSystemPRCX", mafStep)
        Assert.Equal({"8 2024-01-09 Short", "9 2024-01-10 Short", "10 2024-01-11 Short", "11 2024-01-12 Short",
                      "14 2024-01-15 Long", "15 2024-01-16 Long", "16 2024-01-17 Long", "17 2024-01-18 Long"}, asLines)
    End Sub

End Class
