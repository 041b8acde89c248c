Option Explicit On
Option Strict Off

Imports VB = Microsoft.VisualBasic
Imports VBA = Microsoft.VisualBasic.DateAndTime
Imports PelviLix

''' <summary>
''' Calculator for a trade period that has no time basis of its own. Once SetDP supplies price data,
''' dates and bar offsets are converted using that data. Sessions, time zones and date bounds go to
''' a base calculator held from goTradePeriodMgr.
''' </summary>
Public Class CTradePeriodPCNT
    Inherits CTradePeriodPCBase
    Implements CallaRo.INSTradePeriodPC


    Private moBasePC As CallaRo.INSTradePeriodPC
    Private moTradePeriod As CTradePeriod
    Private moDP As CallaRo.COTDPBase

    'Initialize is called when an NSTradePeriodPC is created or refreshed.
    Friend Overrides Sub Initialize(oTradePeriod As CTradePeriod, nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short, nBasePeriodicity As CallaRo.enuPeriodicity, nBaseCompression As Short)

        moTradePeriod = oTradePeriod
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression

        mnBasePeriodicity = nBasePeriodicity
        mnBaseCompression = nBaseCompression

        'objTradePeriodPC always carries calculated holidays
        If moBasePC Is Nothing Then
            If nBasePeriodicity = CallaRo.enuPeriodicity.ptInvalid Then
                Throw New ApplicationException("Invalid base PC: " & nBasePeriodicity.ToString)
            End If
            ' This reference is released in Terminate. The calculator is not subscribed to it.
            moBasePC = goTradePeriodMgr.GetReference(Nothing, oTradePeriod.Country, oTradePeriod.Exchange, nBasePeriodicity, nBaseCompression, moTradePeriod.CalculatedTimeZone, Nothing)
        End If

        'Terminate tells the world that I am terminating
        'and then nulls out my notify collection.  So the
        'order here is critical.
        NotifyClients(PelviLix.ITradePeriodNotify.enuTradePeriodChangedType.ttNewTradePeriodPC)

    End Sub

    'Terminate is called when an NSTradePeriodPC is done being used.
    'Note that this doesn't mean the NSTradePeriodPC should be unloaded.
    'This function should just close whatever data structures can be
    '  closed outside of Destroy.
    Friend Overrides Sub Terminate()

        'Reverse the order from Initialize
        NotifyClients(PelviLix.ITradePeriodNotify.enuTradePeriodChangedType.ttDestroyTradePeriodPC)
        ' The base reference is released only after subscribers have been told, so calls they make
        ' back into this object while being notified can still reach it.
        If Not moBasePC Is Nothing Then
            CType(goTradePeriodMgr, CTradePeriodMgr).FreeReference(moBasePC, Nothing)
        End If
        moBasePC = Nothing
        ' Until Initialize runs again, every member that goes through moTradePeriod or moBasePC
        ' fails.
        moTradePeriod = Nothing

    End Sub

    Friend Overrides Sub Destroy()
        Terminate()
        ' After this the subscriber list is gone. AddReference, FreeReference and NotifyClients
        ' must not be called again.
        mcolNotify = Nothing
        mlRefCount = 0

    End Sub

    Friend Overrides Sub Reset()
        ' This runs Initialize with the stored settings, so subscribers receive ttNewTradePeriodPC
        ' again.
        Refresh(moTradePeriod)
    End Sub

    Friend Overrides Sub Refresh(oTradePeriod As CTradePeriod)

        moTradePeriod = oTradePeriod
        Initialize(moTradePeriod, mnPeriodicity, mnCompression, mnBasePeriodicity, mnBaseCompression)

    End Sub

    'Friend Properties

    Friend Overrides ReadOnly Property Country() As String
        Get
            Country = moTradePeriod.Country
        End Get
    End Property

    Friend Overrides ReadOnly Property Exchange() As String
        Get
            Exchange = moTradePeriod.Exchange
        End Get
    End Property

    Friend Overrides ReadOnly Property CalculatedTimeZone() As CallaRo.enuNSTimeZone
        Get
            CalculatedTimeZone = moTradePeriod.CalculatedTimeZone
        End Get
    End Property

    Friend Sub NotifyClients(nMessage As PelviLix.ITradePeriodNotify.enuTradePeriodChangedType)

        Dim oNotify As PelviLix.ITradePeriodNotify
        ' Subscribers are called in the order they were added.
        For Each oNotify In mcolNotify
            If oNotify Is Nothing Then
                'Maybe the party holding a reference didn't call free reference.
            Else
                oNotify.NotifyChange(Me, nMessage, mnPeriodicity, mnCompression)
            End If
        Next


    End Sub

    'INSTradePeriodPC Interface
    Private ReadOnly Property Symbol() As String Implements CallaRo.INSTradePeriodPC.Symbol
        Get
            Symbol = moTradePeriod.Symbol
        End Get
    End Property
    ' Property Equivalent to Region/Exchange
    Private ReadOnly Property INSTradePeriodPC_Country() As String Implements CallaRo.INSTradePeriodPC.Country
        Get
            INSTradePeriodPC_Country = moTradePeriod.Country
        End Get
    End Property
    Private ReadOnly Property INSTradePeriodPC_Exchange() As String Implements CallaRo.INSTradePeriodPC.Exchange
        Get
            INSTradePeriodPC_Exchange = moTradePeriod.Exchange
        End Get
    End Property
    Private ReadOnly Property Periodicity() As CallaRo.enuPeriodicity Implements CallaRo.INSTradePeriodPC.Periodicity
        Get
            Periodicity = mnPeriodicity
        End Get
    End Property
    Private ReadOnly Property Compression() As Short Implements CallaRo.INSTradePeriodPC.Compression
        Get
            Compression = mnCompression
        End Get
    End Property
    ReadOnly Property BasePeriodicity() As CallaRo.enuPeriodicity Implements CallaRo.INSTradePeriodPC.BasePeriodicity
        Get
            BasePeriodicity = mnBasePeriodicity
        End Get
    End Property
    ReadOnly Property BaseCompression() As Short Implements CallaRo.INSTradePeriodPC.BaseCompression
        Get
            BaseCompression = mnBaseCompression
        End Get
    End Property
    Private ReadOnly Property INSTradePeriodPC_Offset() As Integer Implements CallaRo.INSTradePeriodPC.Offset
        Get
            INSTradePeriodPC_Offset = mnOffset
        End Get
    End Property
    ReadOnly Property TickSize() As Double Implements CallaRo.INSTradePeriodPC.TickSize
        Get
            TickSize = moTradePeriod.TickSize
        End Get
    End Property

    ReadOnly Property PriceModifier() As Double Implements CallaRo.INSTradePeriodPC.PriceModifier
        Get
            PriceModifier = moTradePeriod.PriceModifier
        End Get
    End Property
    Private ReadOnly Property AllSessions() As Boolean Implements CallaRo.INSTradePeriodPC.AllSessions
        Get
            AllSessions = moTradePeriod.AllSessions
        End Get
    End Property
    Private ReadOnly Property NumSessions() As Short Implements CallaRo.INSTradePeriodPC.NumSessions
        Get
            NumSessions = (moTradePeriod.NumSessions)
        End Get
    End Property
    Private ReadOnly Property NumDailySessions() As Short Implements CallaRo.INSTradePeriodPC.NumDailySessions
        Get
            NumDailySessions = (moTradePeriod.NumDailySessions)
        End Get
    End Property
    Private ReadOnly Property TimeZone() As CallaRo.enuNSTimeZone Implements CallaRo.INSTradePeriodPC.TimeZone
        Get
            TimeZone = moTradePeriod.TimeZone.Id
        End Get
    End Property
    Private Function DateTZExchangeToLocal(dDate As Date, bUseDST As Boolean) As Date Implements CallaRo.INSTradePeriodPC.DateTZExchangeToLocal
        DateTZExchangeToLocal = moBasePC.DateTZExchangeToLocal(dDate, bUseDST)
    End Function
    Private Function DateTZLocalToExchange(dDate As Date, bUseDST As Boolean) As Date Implements CallaRo.INSTradePeriodPC.DateTZLocalToExchange
        DateTZLocalToExchange = moBasePC.DateTZLocalToExchange(dDate, bUseDST)
    End Function
    ReadOnly Property HasOvernightSessions() As Boolean Implements CallaRo.INSTradePeriodPC.HasOvernightSessions
        Get
            HasOvernightSessions = moTradePeriod.HasOvernightSessions
        End Get
    End Property
    Private Sub SetDP(oDP As CallaRo.COTDPBase) Implements CallaRo.INSTradePeriodPC.SetDP
        ' Until this is called, or after Nothing is passed, date and bar conversions fall back to
        ' the behaviour for when no data is loaded.
        moDP = oDP
    End Sub
    Private Function IsDuringDST(dDate As Date) As Boolean Implements CallaRo.INSTradePeriodPC.IsDuringDST
        IsDuringDST = moBasePC.IsDuringDST(dDate)
    End Function
    Function IsHoliday(dDate As Date) As Boolean Implements CallaRo.INSTradePeriodPC.IsHoliday
        ' Holidays come from the trade period itself. Session and time-zone questions go to the
        ' base calculator.
        IsHoliday = moTradePeriod.IsHoliday(dDate)
    End Function
    Function InSession(dDate As Date) As Boolean Implements CallaRo.INSTradePeriodPC.InSession
        InSession = moBasePC.InSession(dDate)
    End Function
    Function AdjustDailyDate(dDate As Date, bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean Implements CallaRo.INSTradePeriodPC.AdjustDailyDate
        AdjustDailyDate = moBasePC.AdjustDailyDate(dDate, bLocalTime, dAdjustDate)
    End Function
    Function AdjustDateDST(dDate As Date, bReverse As Boolean) As Date Implements CallaRo.INSTradePeriodPC.AdjustDateDST
        AdjustDateDST = moBasePC.AdjustDateDST(dDate, bReverse)
    End Function
    Private ReadOnly Property SessionOpen(dWeekDate As Date, nSession As Short) As Date Implements CallaRo.INSTradePeriodPC.SessionOpen
        Get
            SessionOpen = moBasePC.SessionOpen(dWeekDate, nSession)
        End Get
    End Property
    Private ReadOnly Property SessionClose(dWeekDate As Date, nSession As Short) As Date Implements CallaRo.INSTradePeriodPC.SessionClose
        Get
            SessionClose = moBasePC.SessionClose(dWeekDate, nSession)
        End Get
    End Property
    Private ReadOnly Property SessionNumber(dDate As Date) As Short Implements CallaRo.INSTradePeriodPC.SessionNumber
        Get
            SessionNumber = moBasePC.SessionNumber(dDate)
        End Get
    End Property
    ReadOnly Property NumBarsPerYear() As Integer Implements CallaRo.INSTradePeriodPC.NumBarsPerYear
        Get
            NumBarsPerYear = moBasePC.NumBarsPerYear
        End Get
    End Property
    ''' <summary>
    ''' Returns 0 when no data is loaded. A date outside the data becomes one bar beyond the nearest
    ''' end, however far away it is. For example, with TBOs 100 to 149, any date before the first
    ''' record gives 99 and any date after the last gives 150.
    ''' </summary>
    Function ConvertDateToTBO(dDate As Date) As Integer Implements CallaRo.INSTradePeriodPC.ConvertDateToTBO
        Dim nRec As Integer

        If moDP Is Nothing Then
            ConvertDateToTBO = 0
            Exit Function
        End If

        'These are common checks which could also be made in COTDPBase.
        If moDP.NumRec = 0 Then
            ConvertDateToTBO = 0
            Exit Function
        End If

        'Get the exact date if it exists
        nRec = moDP.FindRecordByDate(dDate)
        ' No record matches, so the date is placed just outside the data on the side where it
        ' falls.
        If nRec < 0 Then
            'Date doesn't exist.  See if it goes
            'before the start of the data or past
            'the end of the data.
            'Modified on 20050331 to fix dr12943:
            ' Problem was that intraday data is stored as unique dates, but
            ' in fact represents a period and not a point, so dates that
            ' occur later in the day aren't in the data until it rolls over
            ' to the next calendar day.  The old code tried to assign a lTBO
            ' to the time from 12am to whenever trading opened in the morning,
            ' which clearly overlaps the tbo for the first bar of the day.
            ' The new code in this case treats these dates as having fallen
            ' after the last bar of the previous day, not before the first
            ' bar of the next day.
            If DateTime.Compare(dDate, moDP.Date(0)) < 0 Then
                ConvertDateToTBO = moDP.TBO(0) - 1
            Else
                ConvertDateToTBO = moDP.TBO(moDP.NumRec - 1) + 1
            End If
        Else
            'The exact date or a date with an earlier time exists.
            'Since we're going from Date to TBO, and
            'a DP can't have an unique overlapping date, return
            'the TBO that includes this date or comes just before it
            'if an exact match cannot be found.
            'But see the note at the top of this function in
            'regard to intraday dates that occur later in the day.
            'Modified on 20050331 to fix dr12943:  eliminate the first check.
            If nRec = 0 And DateTime.Compare(dDate, moDP.Date(0)) < 0 Then
                'June 17, 2002:  This case generates an
                'error within frmEditTradePeriodInfo.GetValidDate.  It could be
                'fixed either by checking for ConvertDateToTdo = -1 in
                'frmEditTradePeriodInfo.GetValidDate, or doing this.
                'If you decided to handle this is GetValidDate, you would
                'possibly throw a PriviNix like what is done in
                'ConvertTdoToDate below.
                ConvertDateToTBO = moDP.TBO(0) - 1
            ElseIf nRec = moDP.NumRec - 1 And DateTime.Compare(dDate, moDP.Date(moDP.NumRec - 1)) > 0 Then
                ' A time later on the final record's day falls after the data. It gets the bar
                ' after the last one, not the last bar.
                ConvertDateToTBO = moDP.TBO(moDP.NumRec - 1) + 1
            Else
                ' A record at or before the date was found, so the date belongs to that record's
                ' bar.
                ConvertDateToTBO = moDP.TBO(nRec)
            End If
        End If

    End Function
    ''' <summary>
    ''' With no data this returns the current trade date, whatever lTBO is. A TBO outside the data
    ''' maps to the trade date just before or just after the data, so TBOs 10 and 99 both give
    ''' PrevTradeDate(Date(0)) when the data starts at 100.
    ''' </summary>
    Function ConvertTBOToDate(lTBO As Integer) As Date Implements CallaRo.INSTradePeriodPC.ConvertTBOToDate
        Dim nRec As Integer

        If moDP Is Nothing Then
            ' VBA.Now is the local machine clock.
            ConvertTBOToDate = moBasePC.MakeTradeDate(VBA.Now)
            Exit Function
        End If

        ''This is a common check that is also in COTDPBase.
        'Modified on 20030224:  Protected me from the case when I
        'receive one of these error.errNumber: 3021
        'errDescription: No current record.
        'I received it when I was in DIS, with a date that translated
        'to -1 TBO.  When GroupEndScale = 1, for some reason this left
        'me with no record loaded.  (GroupEndScale = 0 fixed it)
        If moDP.NumRec = 0 Then
            ConvertTBOToDate = moBasePC.MakeTradeDate(VBA.Now)
            Exit Function
        End If

        'Get the exact date if it exists
        nRec = moDP.FindRecordByTBO(lTBO)
        If nRec < 0 Then
            'TBO doesn't exist.  See if it goes
            'before the start of the data or past
            'the end of the data.
            If lTBO < moDP.TBO(0) Then
                ConvertTBOToDate = moBasePC.PrevTradeDate(moDP.Date(0))
            Else
                ConvertTBOToDate = moBasePC.NextTradeDate(moDP.Date(moDP.NumRec - 1))
            End If
        Else
            'The exact TBO or a TBO with an earlier time exists.
            'Since we're going from TBO to Date, see if there
            'are any earlier or later dates with the same TBO.
            'Return the Date with the matching TBO that is
            'closest to its session's midpoint.
            If nRec = 0 And lTBO < moDP.TBO(0) Then
                'These dates occur before the start of the data.
                ConvertTBOToDate = moBasePC.PrevTradeDate(moDP.Date(0))
            ElseIf nRec = moDP.NumRec - 1 And lTBO > moDP.TBO(moDP.NumRec - 1) Then
                'These dates occur after the end of the data.
                ConvertTBOToDate = moBasePC.NextTradeDate(moDP.Date(moDP.NumRec - 1))
            Else
                ' This returns the stored date of the found record.
                ConvertTBOToDate = moDP.Date(nRec)
            End If
        End If

    End Function

    ''' <summary>
    ''' The round trip snaps a date to the date of the record whose bar contains it.
    ''' </summary>
    Public Function MakeTradeDate(dDate As Date) As Date Implements CallaRo.INSTradePeriodPC.MakeTradeDate

        If moDP Is Nothing Then
            MakeTradeDate = dDate
        Else
            MakeTradeDate = ConvertTBOToDate(ConvertDateToTBO(dDate))
        End If

    End Function

    Public Function DateBarsAfter(dDate As Date, lNumBars As Integer) As Date Implements CallaRo.INSTradePeriodPC.DateBarsAfter

        If moDP Is Nothing Then
            DateBarsAfter = moBasePC.DateBarsAfter(dDate, lNumBars)
        Else
            ' Results are capped one bar past the data. With the last TBO at 149, a date at 148
            ' plus 5 bars gives 153, which maps to NextTradeDate of the last date.
            DateBarsAfter = ConvertTBOToDate(ConvertDateToTBO(dDate) + lNumBars)
        End If

    End Function

    Public Function NextTradeDate(dDate As Date) As Date Implements CallaRo.INSTradePeriodPC.NextTradeDate

        ' With no data loaded, the base calculator answers.
        If moDP Is Nothing Then
            NextTradeDate = moBasePC.NextTradeDate(dDate)
        Else
            NextTradeDate = ConvertTBOToDate(ConvertDateToTBO(dDate) + 1)
        End If

    End Function

    Public Function PrevTradeDate(dDate As Date) As Date Implements CallaRo.INSTradePeriodPC.PrevTradeDate

        If moDP Is Nothing Then
            PrevTradeDate = moBasePC.PrevTradeDate(dDate)
        Else
            PrevTradeDate = ConvertTBOToDate(ConvertDateToTBO(dDate) - 1)
        End If

    End Function

    Public Function NumTradeBarsBetween(dDate1 As Date, dDate2 As Date) As Integer Implements CallaRo.INSTradePeriodPC.NumTradeBarsBetween
        Dim lTBO1 As Integer
        Dim lTBO2 As Integer

        lTBO1 = ConvertDateToTBO(dDate1)
        lTBO2 = ConvertDateToTBO(dDate2)
        ' The result is negative when dDate2 is before dDate1. Two dates on the same side outside
        ' the data give 0, and so does any pair when no data is loaded.
        NumTradeBarsBetween = lTBO2 - lTBO1

    End Function

    Public Function MakeOpenDate(dDate As Date) As Date Implements CallaRo.INSTradePeriodPC.MakeOpenDate

        MakeOpenDate = moBasePC.MakeOpenDate(dDate)

    End Function

    Public Function MakeCloseDate(dDate As Date) As Date Implements CallaRo.INSTradePeriodPC.MakeCloseDate

        MakeCloseDate = moBasePC.MakeCloseDate(dDate)

    End Function
    Private Function MakeBarOpenDate(dDate As Date) As Date Implements CallaRo.INSTradePeriodPC.MakeBarOpenDate

        MakeBarOpenDate = moBasePC.MakeBarOpenDate(dDate)

    End Function

    Private Function MakeBarCloseDate(dDate As Date) As Date Implements CallaRo.INSTradePeriodPC.MakeBarCloseDate

        MakeBarCloseDate = moBasePC.MakeBarCloseDate(dDate)

    End Function
    Public Sub GetDateBounds(ByRef dMinDate As Date, ByRef dMaxDate As Date) Implements CallaRo.INSTradePeriodPC.GetDateBounds

        moBasePC.GetDateBounds(dMinDate, dMaxDate)

    End Sub

    Function IsValidDate(dDate As Date) As Boolean Implements CallaRo.INSTradePeriodPC.IsValidDate

        If Not moDP Is Nothing AndAlso moDP.NumRec > 0 Then
            ' The last record's date is excluded here, so it is checked by the base calculator
            ' instead.
            If DateTime.Compare(dDate, moDP.Date(0)) >= 0 AndAlso DateTime.Compare(dDate, moDP.Date(moDP.NumRec - 1)) < 0 Then
                IsValidDate = True
                Exit Function
            End If
        End If

        IsValidDate = moBasePC.IsValidDate(dDate)

    End Function

    ''' <summary>
    ''' Every date is accepted unchanged. lTBO is advanced by one, so the caller must set it first.
    ''' </summary>
    Function ValidateDate(dDate As Date, nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean Implements CallaRo.INSTradePeriodPC.ValidateDate

        dValidDate = dDate
        lTBO += 1
        ValidateDate = True

    End Function

    Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer Implements CallaRo.INSTradePeriodPC.GetHolidays

        GetHolidays = moTradePeriod.GetHolidays(adHolidayStart, adHolidayEnd)

    End Function

End Class
