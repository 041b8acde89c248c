Imports CallaRo
Imports Xunit

' 062_NSSwing13: the Swing-13 system (6-bar rate of change against -9 and 9) and its exit stop
' (the first close across the 5-bar average).
Public Class NSSwing13Tests

    ' The start creates the stop; the platform asks it for the exit of a position taken at bar
    ' nEntry (closes as daily bars, High = Close + 1, Low = Close - 1), up to the last bar
    Friend Shared Function ExitOf(ByVal sProgID As String, ByVal afClose() As Single, ByVal bLong As Boolean, ByVal nEntry As Integer, ByVal ParamArray afParams() As Single) As INorriVo.TypeExitInfo
        Dim oDP As CDP = StartTests.LoadBars(afClose)
        Dim oStop As CStopBase = CType(Start.modStart.CreateObject(sProgID), CStopBase)
        For n As Integer = 0 To afParams.Length - 1
            oStop.ParameterValue(n) = afParams(n)
        Next
        Dim tExit As New INorriVo.TypeExitInfo With {.nExitBar = oDP.NumRec - 1}
        oStop.CalculateExit(bLong, oDP, New GartaRa.CIndicatorLib, nEntry, oDP.Close(nEntry), False, Nothing, Nothing, tExit)
        Return tExit
    End Function

    <Fact>
    Public Sub SystemSignalsTheTurnBeyondEachLevel()
        ' ROC(6): 10 on bar 8 (crosses above 9: the short rule armed), 12, then 11 on bar 10 (turns
        ' down above 9: Short, the long rule armed); -9.5, -18.2, -21.4, then -17.1 on bar 16 (turns
        ' up below -9: Long)
        Dim afClose() As Single = {100, 100, 100, 100, 100, 100, 100, 105, 110, 112, 111, 111, 100, 95, 90, 88, 92, 95, 97}
        Assert.Equal({"10 2024-01-11 Short", "16 2024-01-17 Long"}, StartTests.RunOn("NSSwing13.CSystemSwing13", afClose))
    End Sub

    <Fact>
    Public Sub StopExitsOnTheFirstCloseAcrossTheFiveBarAverage()
        ' 5-bar averages 97, 96, 95.4, 95.4, 95.4, 95.2 on bars 5 to 10
        Dim afClose() As Single = {100, 99, 98, 97, 96, 95, 94, 95, 97, 96, 93}
        ' A long taken at bar 2 is scanned from bar 5: 97 > 95.4 on bar 8
        Dim tLong As INorriVo.TypeExitInfo = ExitOf("NSSwing13.CStopSwing13", afClose, True, 2)
        Assert.True(tLong.bActive)
        Assert.Equal(8, tLong.nExitBar)
        Assert.Equal(enuStops.enuStopUserDefined, tLong.nSigExit)
        ' A short taken at bar 8: 93 < 95.2 on bar 10
        Assert.Equal(10, ExitOf("NSSwing13.CStopSwing13", afClose, False, 8).nExitBar)
        ' No position (entry at bar 0): no exit
        Assert.False(ExitOf("NSSwing13.CStopSwing13", afClose, True, 0).bActive)
    End Sub

End Class
