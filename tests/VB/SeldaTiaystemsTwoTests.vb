Imports Xunit

' 036_SeldaTiaystemsTwo: the tops and bottoms (DM, TBM), head and shoulders and cup and handle
' systems, each from the start on bars made to hold its pattern (SeldaTiaTests.Wave, TorveRoTests'
' shapes). A signal prints as: bar, date, signal; 091's patterns end on the bar that confirms the
' break, the direction that of the break.
Public Class SeldaTiaystemsTwoTests

    ' Tops at 100 and 100.2 over a low of 94, then a fall through it (confirmed at bar 44); upside
    ' down (200 - each close), a double bottom
    Private Const DOUBLE_TOP As String = "0:90,15:100,25:94,35:100.2,45:93,50:92"
    Private Const DOUBLE_BOTTOM As String = "0:110,15:100,25:106,35:99.8,45:107,50:108"

    <Theory>
    <InlineData("CSystemPATDM")>
    <InlineData("CSystemPATTBM")>
    Public Sub ATopSystemIsShortAtTheBreakOfADoubleTopAndLongAtADoubleBottom(ByVal sClass As String)
        Assert.Equal({"44 2024-03-01 Short"}, RunOnBars("SeldaTiaystemsTwo." & sClass, SeldaTiaTests.Wave(DOUBLE_TOP)))
        Assert.Equal({"44 2024-03-01 Long"}, RunOnBars("SeldaTiaystemsTwo." & sClass, SeldaTiaTests.Wave(DOUBLE_BOTTOM)))
    End Sub

    <Fact>
    Public Sub TheSystemHandsItsParametersToThePatternAndFiltersByStrength()
        ' Confirm Bars 3 (the pattern's eighth parameter): the break is confirmed two bars later
        Assert.Equal({"46 2024-03-05 Short"}, RunOnBars("SeldaTiaystemsTwo.CSystemPATTBM", SeldaTiaTests.Wave(DOUBLE_TOP), "0", "2", "3", "2", "1", "14", "0", "3"))
        ' Strength 2: the engine does not run 091's patterns (CPRM4), so each is of strength 1
        Assert.Empty(RunOnBars("SeldaTiaystemsTwo.CSystemPATTBM", SeldaTiaTests.Wave(DOUBLE_TOP), "0", "2", "3", "2", "1", "14", "0", "1", "2"))
    End Sub

    <Fact>
    Public Sub TheHeadAndShouldersSystemIsShortAtTheNecklineBreakAndLongAtTheInverse()
        Assert.Equal({"59 2024-03-22 Short"}, RunOnBars("SeldaTiaystemsTwo.CSystemPATHNS", SeldaTiaTests.Wave("0:90,10:97,20:94,30:102,40:94.3,50:97.2,70:90")))
        Assert.Equal({"59 2024-03-22 Long"}, RunOnBars("SeldaTiaystemsTwo.CSystemPATHNS", SeldaTiaTests.Wave("0:110,10:103,20:106,30:98,40:105.7,50:102.8,70:110")))
    End Sub

    <Fact>
    Public Sub TheCupSystemIsLongWhenTheCloseBreaksTheRimAfterAHandle()
        ' Rims at 110 (bar 5) and 109.8 (bar 55), a round bottom at 97, a handle down to 106, then a
        ' rise whose close passes the rim's high (109.9) at bar 67
        Assert.Equal({"67 2024-04-03 Long"}, RunOnBars("SeldaTiaystemsTwo.CSystemPATCup", SeldaTiaTests.Wave("0:95,5:110,15:100,20:97,40:97,45:100,55:109.8,62:106,70:113")))
        ' A handle down to 101, below two fifths of the cup's depth, is no handle
        Assert.Empty(RunOnBars("SeldaTiaystemsTwo.CSystemPATCup", SeldaTiaTests.Wave("0:95,5:110,15:100,20:97,40:97,45:100,55:109.8,62:101,70:113")))
    End Sub

End Class
