Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CallaRo

''' <summary>
''' The days of the week as the session forms number them (Weekday's numbers, Sunday = 1).
''' </summary>
Friend Enum eWDay
    wdSunday = 1
    wdMonday
    wdTuesday
    wdWednesday
    wdThursday
    wdFriday
    wdSaturday
End Enum

''' <summary>
''' One exchange of the exchange database as the exchange forms edit it (written for this project
''' from frmEditExchange and frmSessionEdit): its ExchangeInfo row and its sessions (Exchanges rows).
''' A session is a week day and a time, in the exchange's time zone while it is edited; the database
''' holds it in UTC on a day of the week of TP_RootDate, as LoadTradingPeriods reads it. Edits stay
''' in memory until Save; PurgeChanges drops them.
''' </summary>
Friend Class CExchange

    Private Class CSession
        Public sName As String = ""
        Public dStart As Date
        Public dEnd As Date
    End Class

    Private moDb As PelviLix.CADOConnection
    Private mbNew As Boolean
    Private mnIndex As Short
    Private msSavedCountry As String = ""
    Private msSavedName As String = ""
    Private ReadOnly mcolSessions As New List(Of CSession)

    Public Property Country As String = ""
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Property ExchangeType As String = ""
    Public Property ItemsTraded As String = ""
    Public Property SymbolSuffix As String = ""
    Public Property TickSize As Double = 0.01
    Public Property PriceModifier As Double = 1
    Public Property TimeZoneId As enuNSTimeZone = enuNSTimeZone.cnsTZEasternTime
    Public Property DailyBarsInWeekend As enuDailyBarsInWeekend = enuDailyBarsInWeekend.enuNoDailyBarsInWeekend

    Public Sub Initialize(ByVal oDb As PelviLix.CADOConnection)
        moDb = oDb
    End Sub

    ' Reads the exchange that Country and Name name
    Public Sub SetNewExchange()
        mbNew = False
        msSavedCountry = Country
        msSavedName = Name
        PurgeChanges()
    End Sub

    ' A new exchange, saved under the next IndexOfTradeSession
    Public Sub AddExchange()
        mbNew = True
        mnIndex = CShort(PelviLix.modDBUtils.ScreenForNull(moDb.ExecuteScalar("SELECT MAX([IndexOfTradeSession]) FROM [ExchangeInfo]"), 0)) + 1S
        mcolSessions.Clear()
    End Sub

    ' Drops the edits: the exchange as the database holds it
    Public Sub PurgeChanges()
        mcolSessions.Clear()
        If mbNew Then Exit Sub
        Country = msSavedCountry
        Name = msSavedName
        Using oRS As OleDbDataReader = Command("SELECT * FROM [ExchangeInfo] WHERE [Country]=? AND [Name]=?", Country, Name).ExecuteReader()
            If oRS.Read() Then
                mnIndex = PelviLix.modDBUtils.Int16ScreenForNull(oRS, "IndexOfTradeSession", 0S)
                Description = PelviLix.modDBUtils.StringScreenForNull(oRS, "Description", "")
                ExchangeType = PelviLix.modDBUtils.StringScreenForNull(oRS, "Type", "")
                ItemsTraded = PelviLix.modDBUtils.StringScreenForNull(oRS, "Items Traded", "")
                SymbolSuffix = PelviLix.modDBUtils.StringScreenForNull(oRS, "SymbolSuffix", "")
                TickSize = PelviLix.modDBUtils.DoubleScreenForNull(oRS, "TickSize", 0)
                PriceModifier = PelviLix.modDBUtils.DoubleScreenForNull(oRS, "PriceModifier", 1)
                TimeZoneId = PelviLix.modDBUtils.Int16ScreenForNull(oRS, "TimeZoneId", CShort(enuNSTimeZone.cnsTZEasternTime))
                DailyBarsInWeekend = PelviLix.modDBUtils.Int16ScreenForNull(oRS, "DailyBarsInWeekend", 0S)
            End If
        End Using
        Using oRS As OleDbDataReader = Command("SELECT * FROM [Exchanges] WHERE [Country]=? AND [Name]=? ORDER BY [Start Time]", Country, Name).ExecuteReader()
            While oRS.Read()
                mcolSessions.Add(New CSession With {.sName = PelviLix.modDBUtils.StringScreenForNull(oRS, "Session Name", ""),
                                                   .dStart = goTZManager.ConvertDate(oRS("Start Time"), enuNSTimeZone.enuTimeZoneUTC, TimeZoneId),
                                                   .dEnd = goTZManager.ConvertDate(oRS("End Time"), enuNSTimeZone.enuTimeZoneUTC, TimeZoneId)})
            End While
        End Using
    End Sub

    ' Writes the exchange and its sessions (in UTC) in place of what the database held for it
    Public Sub Save()
        Dim sWhere As String = " WHERE [Country]=? AND [Name]=?"
        Command("DELETE FROM [Exchanges]" & sWhere, msSavedCountry, msSavedName).ExecuteNonQuery()
        Command("DELETE FROM [ExchangeInfo]" & sWhere, msSavedCountry, msSavedName).ExecuteNonQuery()
        Command("INSERT INTO [ExchangeInfo] ([Country],[Name],[Description],[Type],[Items Traded],[SymbolSuffix],[NumberOfSessions],[IndexOfTradeSession],[TickSize],[PriceModifier],[TimeZoneId],[DailyBarsInWeekend]) VALUES (?,?,?,?,?,?,?,?,?,?,?,?)",
                Country, Name, Description, ExchangeType, ItemsTraded, SymbolSuffix, CShort(SessionCount), mnIndex, TickSize, PriceModifier, CShort(TimeZoneId), CShort(DailyBarsInWeekend)).ExecuteNonQuery()
        For Each oSession As CSession In mcolSessions
            Command("INSERT INTO [Exchanges] ([Country],[Name],[IndexOfTradeSession],[Session Name],[Start Time],[End Time]) VALUES (?,?,?,?,?,?)",
                    Country, Name, mnIndex, oSession.sName,
                    goTZManager.ConvertDate(oSession.dStart, TimeZoneId, enuNSTimeZone.enuTimeZoneUTC),
                    goTZManager.ConvertDate(oSession.dEnd, TimeZoneId, enuNSTimeZone.enuTimeZoneUTC)).ExecuteNonQuery()
        Next
        mbNew = False
        msSavedCountry = Country
        msSavedName = Name
    End Sub

    Public Function IsValidPriceModifier(ByVal dValue As Double) As Boolean
        Return dValue > 0 AndAlso dValue <= 1000000
    End Function

    Public ReadOnly Property SessionCount As Integer
        Get
            Return mcolSessions.Count
        End Get
    End Property

    ' A session from the week day and time of its open to those of its close
    Public Sub AddSession(ByVal nStartWDay As Integer, ByVal nStartHour As Integer, ByVal nStartMinute As Integer, ByVal nEndWDay As Integer, ByVal nEndHour As Integer, ByVal nEndMinute As Integer)
        Dim oSession As New CSession
        mcolSessions.Add(oSession)
        SetSessionStartWDay(mcolSessions.Count - 1, nStartWDay)
        SetSessionStartTime(mcolSessions.Count - 1, TimeSerial(nStartHour, nStartMinute, 0))
        SetSessionEndWDay(mcolSessions.Count - 1, nEndWDay)
        SetSessionEndTime(mcolSessions.Count - 1, TimeSerial(nEndHour, nEndMinute, 0))
    End Sub

    Public Sub DeleteSession(ByVal nSession As Integer)
        mcolSessions.RemoveAt(nSession)
    End Sub

    Public Function GetSessionName(ByVal nSession As Integer) As String
        Return mcolSessions(nSession).sName
    End Function

    Public Sub SetSessionName(ByVal nSession As Integer, ByVal sName As String)
        mcolSessions(nSession).sName = sName
    End Sub

    Public Function GetSessionStartWDay(ByVal nSession As Integer) As Integer
        Return Weekday(mcolSessions(nSession).dStart)
    End Function

    Public Function GetSessionEndWDay(ByVal nSession As Integer) As Integer
        Return Weekday(mcolSessions(nSession).dEnd)
    End Function

    Public Function GetSessionStartTime(ByVal nSession As Integer) As Date
        Return TimeValueEx(mcolSessions(nSession).dStart)
    End Function

    Public Function GetSessionEndTime(ByVal nSession As Integer) As Date
        Return TimeValueEx(mcolSessions(nSession).dEnd)
    End Function

    Public Sub SetSessionStartWDay(ByVal nSession As Integer, ByVal nWDay As Integer)
        mcolSessions(nSession).dStart = WeekDate(nWDay, mcolSessions(nSession).dStart)
        SetSessionEndWDay(nSession, GetSessionEndWDay(nSession))
    End Sub

    Public Sub SetSessionStartTime(ByVal nSession As Integer, ByVal dTime As Date)
        mcolSessions(nSession).dStart = mcolSessions(nSession).dStart.Date.Add(dTime.TimeOfDay)
        SetSessionEndWDay(nSession, GetSessionEndWDay(nSession))
    End Sub

    ' A close on or before the open's day and time falls in the following week
    Public Sub SetSessionEndWDay(ByVal nSession As Integer, ByVal nWDay As Integer)
        With mcolSessions(nSession)
            .dEnd = WeekDate(nWDay, .dEnd)
            If .dEnd <= .dStart Then .dEnd = .dEnd.AddDays(7)
        End With
    End Sub

    Public Sub SetSessionEndTime(ByVal nSession As Integer, ByVal dTime As Date)
        mcolSessions(nSession).dEnd = mcolSessions(nSession).dEnd.Date.Add(dTime.TimeOfDay)
        SetSessionEndWDay(nSession, GetSessionEndWDay(nSession))
    End Sub

    ' That week day of the week of TP_RootDate, at dDate's time
    Private Function WeekDate(ByVal nWDay As Integer, ByVal dDate As Date) As Date
        Return TP_RootDate.AddDays(nWDay - 1).Add(dDate.TimeOfDay)
    End Function

    ' A command on the exchange database, its ? marks taking the values in order
    Private Function Command(ByVal sSQL As String, ByVal ParamArray aoValues() As Object) As OleDbCommand
        Dim oCommand As New OleDbCommand(sSQL, moDb.Connection)
        For Each oValue As Object In aoValues
            oCommand.Parameters.AddWithValue("?", oValue)
        Next
        Return oCommand
    End Function

End Class
