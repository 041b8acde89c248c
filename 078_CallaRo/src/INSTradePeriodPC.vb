Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

''' <summary>
''' The GUID fixes this interface's COM identity. Keep it, and the member order, stable for COM
''' clients.
''' </summary>
<System.Runtime.InteropServices.Guid("F9ED3DF4-489D-49D2-BB35-28F556A3642B")> _
Public Interface INSTradePeriodPC
  ''' <summary>
  ''' SetDP takes the concrete COTDPBase class, not an interface, so only that class or its
  ''' subclasses can be passed.
  ''' </summary>
  Sub SetDP(ByVal oDP As COTDPBase)
 
  'Properties
  ReadOnly Property Country() As String
  ReadOnly Property Symbol() As String
  ReadOnly Property Exchange() As String
  ReadOnly Property Periodicity() As enuPeriodicity
  ReadOnly Property Compression() As Short
  ReadOnly Property BasePeriodicity() As enuPeriodicity
  ReadOnly Property BaseCompression() As Short
  ReadOnly Property Offset() As Integer
  ReadOnly Property TickSize() As Double
  ReadOnly Property PriceModifier() As Double
  ReadOnly Property NumSessions() As Short
  ReadOnly Property NumDailySessions() As Short
  ''' <summary>
  ''' SessionOpen is the default property, so oPeriod(dWeekDate, nSession) reads a session's opening
  ''' date directly.
  ''' </summary>
  Default ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
  ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
  ReadOnly Property SessionNumber(ByVal dDate As Date) As Short
  ReadOnly Property AllSessions() As Boolean
  ReadOnly Property NumBarsPerYear() As Integer

  'Timezone properties
  ReadOnly Property TimeZone() As enuNSTimeZone

  'Dates managment
  Function MakeTradeDate(ByVal dDate As Date) As Date

  ''' <summary>
  ''' ConvertTBOToDate and ConvertDateToTBO map between a date and its Integer TBO in opposite
  ''' directions.
  ''' </summary>
  Function ConvertTBOToDate(ByVal lTBO As Integer) As Date
  Function ConvertDateToTBO(ByVal dDate As Date) As Integer
  Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date
  Function PrevTradeDate(ByVal dDate As Date) As Date
  Function NextTradeDate(ByVal dDate As Date) As Date
  Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
  ''' <summary>
  ''' The corrected date and its TBO come back through the ByRef arguments. The Boolean result is
  ''' separate from them.
  ''' </summary>
  Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean

  'Does the date fall on a trade session?
  Function InSession(ByVal dDate As Date) As Boolean

  'Returns the opening date of the trade date.
  ' NOTE: This could return date intraday. To make sure a daily date is returned,
  '       always use MakeTradeDate() first.
  Function MakeOpenDate(ByVal dDate As Date) As Date

  'Returns the closing date of the trade date.
  ' NOTE: This could return date intraday. To make sure a daily date is returned,
  '       always use MakeTradeDate() first.
  Function MakeCloseDate(ByVal dDate As Date) As Date

  'Returns the opening date for the BAR the date falls under.
  ' NOTE: Always returns an intraday date.
  Function MakeBarOpenDate(ByVal dDate As Date) As Date

  'Returns the closing date for the BAR the date falls under.
  ' NOTE: Always returns an intraday date.
  Function MakeBarCloseDate(ByVal dDate As Date) As Date

  'Converts a date from Local To Exchange time
  Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
  Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date

  Function IsDuringDST(ByVal dDate As Date) As Boolean
  ''' <summary>
  ''' The adjusted date is returned through dAdjustDate, not as the function result.
  ''' </summary>
  Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean
  Function IsValidDate(ByVal dDate As Date) As Boolean
  Function IsHoliday(ByVal dDate As Date) As Boolean
  ''' <summary>
  ''' Both bounds come back through the ByRef arguments.
  ''' </summary>
  Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date)
  Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date
  ReadOnly Property HasOvernightSessions() As Boolean
  'Interop does not like arrays to be passed in this way. Currently not being used though.
	Function GetHolidays(ByRef adHolidayStart() As Date, ByRef adHolidayEnd() As Date) As Integer ' Get market holidays when available
End Interface
