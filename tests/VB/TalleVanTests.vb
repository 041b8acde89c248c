Imports System.IO
Imports CallaRo
Imports PelviLix
Imports Xunit

' 033_TalleVan: the program's trade-period manager as the start joins it (the trade periods of the
' bar files' exchange, US / BARS, on the database that ships with the start), and on a copy of that
' database with rows a test adds. Times are the machine's, which the tests take to be UTC.
Public Class TalleVanTests

    ' New York's exchange: 9:30 to 16:00 Eastern time (14:30 to 21:00 UTC), Monday to Friday
    Private Shared ReadOnly masNewYork() As String = {
        "INSERT INTO [ExchangeInfo] ([Country], [Name], [NumberOfSessions], [IndexOfTradeSession], [TickSize], [PriceModifier], [TimeZoneId]) VALUES ('US', 'NYSE', 5, 2, 0.01, 1, 12)",
        "INSERT INTO [Exchanges] VALUES ('US', 'NYSE', 2, '', #1998-01-05 14:30#, #1998-01-05 21:00#)",
        "INSERT INTO [Exchanges] VALUES ('US', 'NYSE', 2, '', #1998-01-06 14:30#, #1998-01-06 21:00#)",
        "INSERT INTO [Exchanges] VALUES ('US', 'NYSE', 2, '', #1998-01-07 14:30#, #1998-01-07 21:00#)",
        "INSERT INTO [Exchanges] VALUES ('US', 'NYSE', 2, '', #1998-01-08 14:30#, #1998-01-08 21:00#)",
        "INSERT INTO [Exchanges] VALUES ('US', 'NYSE', 2, '', #1998-01-09 14:30#, #1998-01-09 21:00#)"}

    ' A manager on a copy of the shipped exchange database with the rows added. It takes over the
    ' part's shared state, so the start makes its own manager again when it next needs one.
    Private Shared Function ManagerWith(ByVal ParamArray asSQL() As String) As ITradePeriodMgr
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "TalleVan" & Guid.NewGuid().ToString("N") & ".otd")
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(Start.CBarFileDPMgr).Assembly.Location), "Database", "ExchangeInfo.otd"), sFile)
        Using oConn As New CADOConnection(CADOConnection.FormatDSNJET(sFile))
            oConn.Open()
            For Each sSQL As String In asSQL
                oConn.ExecuteNonQuery(sSQL)
            Next
            oConn.Close()
        End Using
        Dim oMgr As New TalleVan.CTradePeriodMgr With {.DefaultCountry = "US", .DefaultExchange = "BARS"}
        oMgr.InitializeADO(sFile)
        modUtilityMain.goTradePeriodMgr = Nothing
        Return oMgr
    End Function

    <Fact>
    Public Sub NextTradeDateSkipsTheWeekendAndHolidays()
        ' The start's daily calendar: after Sunday 2023-04-30 comes Monday May 1
        StartTests.FindPlugins()
        Dim oBars As INSTradePeriodPC = New Start.CBarFileDPMgr(Path.GetTempPath()).GetTradePeriod("T", "US", "BARS", enuPeriodicity.Daily, 1)
        Assert.Equal(#5/1/2023#, oBars.NextTradeDate(#4/30/2023 11:59:59 PM#))
        ' A tick series with no bars yet takes its dates from its daily base: Friday, then Monday
        Dim oTicks As INSTradePeriodPC = Start.CBarFileDPMgr.TradePeriodMgr().GetReferenceEx("T", "US", "BARS", enuPeriodicity.rigT, 1, enuPeriodicity.Daily, 1, enuNSTimeZone.cnsTZSystemTime, 0, enuPeriodicity.enuPeriodInvalid, False, Nothing)
        Assert.Equal(#1/15/2024#, oTicks.NextTradeDate(#1/12/2024#))
        Assert.Equal(#1/12/2024#, oTicks.PrevTradeDate(#1/15/2024#))
        ' With Monday 2024-01-15 a holiday, Friday's next trade date is Tuesday, and Tuesday's previous is Friday
        Dim oDaily As INSTradePeriodPC = ManagerWith("INSERT INTO [Holidays] ([Country], [Exchange], [Start Time], [End Time], [Fenvelio]) VALUES ('US', 'BARS', #2024-01-15 00:00#, #2024-01-15 23:59#, 0)").
            GetReference("T", "US", "BARS", enuPeriodicity.Daily, 1, enuNSTimeZone.cnsTZSystemTime, Nothing)
        Assert.Equal(#1/16/2024#, oDaily.NextTradeDate(#1/12/2024#))
        Assert.Equal(#1/12/2024#, oDaily.PrevTradeDate(#1/16/2024#))
        Assert.False(oDaily.InSession(#1/15/2024 10:00:00 AM#))
        ' An exchange known by its prefix ("BARS-X" trades as BARS), freed and asked for again
        Dim oMgr As ITradePeriodMgr = ManagerWith()
        oMgr.FreeReference(oMgr.GetReference("T", "US", "BARS-X", enuPeriodicity.Daily, 1, enuNSTimeZone.cnsTZSystemTime, Nothing), Nothing)
        Assert.Equal(#1/15/2024#, oMgr.GetReference("T", "US", "BARS-X", enuPeriodicity.Daily, 1, enuNSTimeZone.cnsTZSystemTime, Nothing).NextTradeDate(#1/12/2024#))
    End Sub

    <Fact>
    Public Sub SessionsOpenAndCloseAtTheExchangesHours()
        Dim oNYSE As INSTradePeriodPC = ManagerWith(masNewYork).GetReference("T", "US", "NYSE", enuPeriodicity.Daily, 1, enuNSTimeZone.cnsTZSystemTime, Nothing)
        ' Wednesday, the week's third session: 14:30 to 21:00 UTC in winter, an hour earlier in summer
        Assert.Equal(#1/3/2024 2:30:00 PM#, oNYSE.SessionOpen(#1/3/2024#, 2))
        Assert.Equal(#1/3/2024 9:00:00 PM#, oNYSE.SessionClose(#1/3/2024#, 2))
        Assert.Equal(#7/3/2024 1:30:00 PM#, oNYSE.SessionOpen(#7/3/2024#, 2))
        Assert.Equal(2S, oNYSE.SessionNumber(#1/3/2024 3:00:00 PM#))
    End Sub

    <Fact>
    Public Sub ExchangeTimeConvertsToTheMachinesTime()
        Dim oNYSE As INSTradePeriodPC = ManagerWith(masNewYork).GetReference("T", "US", "NYSE", enuPeriodicity.Daily, 1, enuNSTimeZone.cnsTZSystemTime, Nothing)
        Assert.Equal(enuNSTimeZone.cnsTZEasternTime, oNYSE.TimeZone)
        Assert.Equal(#1/2/2024 2:30:00 PM#, oNYSE.DateTZExchangeToLocal(#1/2/2024 9:30:00 AM#, True))
        Assert.Equal(#7/1/2024 1:30:00 PM#, oNYSE.DateTZExchangeToLocal(#7/1/2024 9:30:00 AM#, True))
        Assert.Equal(#7/1/2024 9:30:00 AM#, oNYSE.DateTZLocalToExchange(#7/1/2024 1:30:00 PM#, True))
    End Sub

    <Fact>
    Public Sub LegacyHourOffsetGivesAZoneOfThatOffset()
        ' The zone that a row of the old layout (an hour offset, no zone id) is given: 9:00 in January
        ' at +2, +4 and +8 is 7:00, 5:00 and 1:00 UTC
        Dim oMgr As ITradePeriodMgr = ManagerWith()
        For Each nOffset As Short In {2S, 4S, 8S}
            Assert.Equal(#1/2/2024 9:00:00 AM#.AddHours(-nOffset), oMgr.ConvertDate(#1/2/2024 9:00:00 AM#, oMgr.DefaultTimeZoneId(nOffset), enuNSTimeZone.enuTZGreenwich, True))
        Next
    End Sub

    <Fact>
    Public Sub WeeklyAndMonthlyProfilesGroupByTheTradePeriod()
        ' Friday 2023-03-31, Saturday April 1 (a day of March's last trading week), Monday April 3
        StartTests.FindPlugins()
        Dim sSymbol As String = "T" & Guid.NewGuid().ToString("N")
        File.WriteAllLines(Path.Combine(Path.GetTempPath(), sSymbol & ".csv"), {"2023-03-31,1,2,0,1,100", "2023-04-01,1,3,0,2,100", "2023-04-03,2,4,1,3,100"})
        Dim oMgr As New Start.CBarFileDPMgr(Path.GetTempPath())
        For Each nPeriodicity As enuPeriodicity In {enuPeriodicity.Weekly, enuPeriodicity.Monthly}
            Dim oDP As CDP = CType(oMgr.GetDPEx(sSymbol, "US", "BARS", enuSymbolType.enuSymbolTypeStock, Nothing, nPeriodicity, 1, False), CDP)
            Assert.Equal(2, oDP.NumRec)
            Assert.Equal({3.0F, 2.0F}, {oDP.High(0), oDP.Close(0)})
            ' Each bar's offset is its bar of the trade period: the week of Monday March 27 or the
            ' month from March 1, then April's first trading week or day, Monday April 3
            Assert.Equal(If(nPeriodicity = enuPeriodicity.Weekly, #3/27/2023#, #3/1/2023#), oDP.TradePeriodPC.ConvertTBOToDate(oDP.TBO(0)))
            Assert.Equal(#4/3/2023#, oDP.TradePeriodPC.ConvertTBOToDate(oDP.TBO(1)))
        Next
        File.Delete(Path.Combine(Path.GetTempPath(), sSymbol & ".csv"))
    End Sub

End Class
