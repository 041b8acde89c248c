Option Strict Off
Option Explicit On

Imports CallaRo

''' <summary>
''' The trade period that the start's data-profile manager hands out (the platform's exchange
''' manager is not rebuilt): a plain calendar of one periodicity and compression, Monday to Friday,
''' no sessions, holidays or time zones. A date's trade date is the first day of its period, counted
''' by CallaRo.CDP's own calendar (ConvertDateToTBO / ConvertTBOToDate); the bars carry no time of
''' day, so a bar opens and closes on its date.
''' </summary>
Public Class CBarTradePeriod
    Implements INSTradePeriodPC

    Private Shared ReadOnly moCalendar As New CDP
    Private ReadOnly mnPeriodicity As enuPeriodicity
    Private ReadOnly mnCompression As Short

    Public Sub New(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        mnPeriodicity = nPeriodicity
        mnCompression = Math.Max(nCompression, 1S)
    End Sub

    Public Function ConvertDateToTBO(ByVal dDate As Date) As Integer Implements INSTradePeriodPC.ConvertDateToTBO
        Return moCalendar.ConvertDateToTBO(dDate, mnPeriodicity, mnCompression)
    End Function

    Public Function ConvertTBOToDate(ByVal lTBO As Integer) As Date Implements INSTradePeriodPC.ConvertTBOToDate
        Return moCalendar.ConvertTBOToDate(lTBO, mnPeriodicity, mnCompression)
    End Function

    Public Function MakeTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeTradeDate
        Return ConvertTBOToDate(ConvertDateToTBO(dDate))
    End Function

    Public Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date Implements INSTradePeriodPC.DateBarsAfter
        Return ConvertTBOToDate(ConvertDateToTBO(dDate) + lNumBars)
    End Function

    Public Function PrevTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.PrevTradeDate
        Return DateBarsAfter(dDate, -1)
    End Function

    ' The first trade date after dDate: a weekend's is the Monday that its number already stands for
    Public Function NextTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.NextTradeDate
        Return DateBarsAfter(dDate, If(MakeTradeDate(dDate) > dDate, 0, 1))
    End Function

    Public Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer Implements INSTradePeriodPC.NumTradeBarsBetween
        Return ConvertDateToTBO(dDate2) - ConvertDateToTBO(dDate1)
    End Function

    Public Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean Implements INSTradePeriodPC.ValidateDate
        lTBO = ConvertDateToTBO(dDate)
        dValidDate = ConvertTBOToDate(lTBO)
        Return True
    End Function

    Public Function InSession(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.InSession
        Return dDate.DayOfWeek <> DayOfWeek.Saturday AndAlso dDate.DayOfWeek <> DayOfWeek.Sunday
    End Function

    Public Function IsValidDate(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsValidDate
        Return InSession(dDate)
    End Function

    Public Function MakeOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeOpenDate
        Return MakeTradeDate(dDate)
    End Function

    Public Function MakeCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeCloseDate
        Return MakeTradeDate(dDate)
    End Function

    Public Function MakeBarOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarOpenDate
        Return dDate
    End Function

    Public Function MakeBarCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarCloseDate
        Return dDate
    End Function

    Public Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZLocalToExchange
        Return dDate
    End Function

    Public Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZExchangeToLocal
        Return dDate
    End Function

    Public Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date Implements INSTradePeriodPC.AdjustDateDST
        Return dDate
    End Function

    Public Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean Implements INSTradePeriodPC.AdjustDailyDate
        dAdjustDate = dDate
        Return True
    End Function

    Public Function IsDuringDST(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsDuringDST
        Return False
    End Function

    Public Function IsHoliday(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsHoliday
        Return False
    End Function

    Public Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer Implements INSTradePeriodPC.GetHolidays
        adHolidayStart = New Date() {}
        adHolidayEnd = New Date() {}
        Return 0
    End Function

    Public Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date) Implements INSTradePeriodPC.GetDateBounds
        pdMinDate = #1/1/1900#
        pdMaxDate = Date.MaxValue.Date
    End Sub

    Public Sub SetDP(ByVal oDP As COTDPBase) Implements INSTradePeriodPC.SetDP
    End Sub

    Public ReadOnly Property Periodicity() As enuPeriodicity Implements INSTradePeriodPC.Periodicity, INSTradePeriodPC.BasePeriodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Public ReadOnly Property Compression() As Short Implements INSTradePeriodPC.Compression, INSTradePeriodPC.BaseCompression
        Get
            Return mnCompression
        End Get
    End Property

    Public ReadOnly Property NumBarsPerYear() As Integer Implements INSTradePeriodPC.NumBarsPerYear
        Get
            Return ConvertDateToTBO(#1/1/2001#) - ConvertDateToTBO(#1/1/2000#)
        End Get
    End Property

    Public ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionOpen
        Get
            Return dWeekDate.Date
        End Get
    End Property

    Public ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionClose
        Get
            Return dWeekDate.Date.AddDays(1).AddSeconds(-1)
        End Get
    End Property

    Public ReadOnly Property SessionNumber(ByVal dDate As Date) As Short Implements INSTradePeriodPC.SessionNumber
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property NumSessions() As Short Implements INSTradePeriodPC.NumSessions, INSTradePeriodPC.NumDailySessions
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property AllSessions() As Boolean Implements INSTradePeriodPC.AllSessions
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property HasOvernightSessions() As Boolean Implements INSTradePeriodPC.HasOvernightSessions
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Offset() As Integer Implements INSTradePeriodPC.Offset
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property TickSize() As Double Implements INSTradePeriodPC.TickSize
        Get
            Return 0.01
        End Get
    End Property

    Public ReadOnly Property PriceModifier() As Double Implements INSTradePeriodPC.PriceModifier
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property TimeZone() As enuNSTimeZone Implements INSTradePeriodPC.TimeZone
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Country() As String Implements INSTradePeriodPC.Country, INSTradePeriodPC.Symbol, INSTradePeriodPC.Exchange
        Get
            Return ""
        End Get
    End Property

End Class
