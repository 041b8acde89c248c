Option Strict Off
Option Explicit On

Imports CallaRo

''' <summary>
''' The trade period manager (goTradePeriodMgr): trading calendars per exchange, time-bar offsets
''' (TBO) and time zones. Trade periods are handed out by reference; a client that passes an
''' ITradePeriodNotify is told of changes to the period until it frees its reference.
''' </summary>
Public Interface ITradePeriodMgr
    Property FixedMarketDate() As Boolean
    Property MarketDate() As Date
    ReadOnly Property TimeZoneMgr() As INSTimeZoneMgr
    Property SymbolsDBCountry() As String
    Property DefaultCountry() As String
    Property DefaultExchange() As String
    Function GetExchangeCountry(ByVal sExchange As String) As String
    ReadOnly Property SystemTimeZone() As enuNSTimeZone
    Property UseExchangeTimeZone() As Boolean
    Default ReadOnly Property DefaultTP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
    ReadOnly Property CurrencySymbols() As INSCollection
    Sub InitializeADO(ByVal sExcInfoDb As String)
    Sub InitializeADO(ByVal sSettingsFile As String, ByVal sExcInfoDb As String)
    Sub Terminate()
    Function CheckDatabaseVersion(ByVal sUserDb As String, ByVal sInstallDb As String) As Boolean
    Sub Reset()
    Function GetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nTimeZone As enuNSTimeZone, ByVal oNotify As ITradePeriodNotify) As INSTradePeriodPC
    Function GetReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, ByVal nTimeZone As enuNSTimeZone, ByVal nOffset As Integer, ByVal nOffsetPeriodicity As enuPeriodicity, ByVal bIgnoreHolidays As Boolean, ByVal oNotify As ITradePeriodNotify) As INSTradePeriodPC
    Sub FreeReference(ByVal oTradePeriodPC As INSTradePeriodPC, ByVal oNotify As ITradePeriodNotify)
    Function MakeTradeDate(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
    Function ConvertTBOToDate(ByVal sCountry As String, ByVal sExchange As String, ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
    Function ConvertDateToTBO(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function DateBarsAfter(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate As Date, ByVal lNumBars As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
    Function NumTradeBarsBetween(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate1 As Date, ByVal dDate2 As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function IsValidDate(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
    Sub FillControl(ByVal oControl As Object, ByVal eTZSelect As enuNSTimeZone)
    Function DefaultTimeZoneId(ByVal nDiffGmt As Short) As enuNSTimeZone
    Sub DoExchangeSettings(ByVal bEditSymbolsDBCountry As Boolean)
    Sub DoHolidaySettings()
    Function MaxTBOSize(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ReadOnly Property ExchangesList() As INSCollection
    ReadOnly Property CountriesList() As INSCollection
End Interface

''' <summary>
''' A client of a trade period, told when the period is made, destroyed or changed.
''' </summary>
Public Interface ITradePeriodNotify
    Enum enuTradePeriodChangedType
        nsTPNTypeInitial
        nsTPNTypeTerminate
        ttNewTradePeriodPC
        ttDestroyTradePeriodPC
    End Enum
    Sub NotifyChange(ByVal oTradePeriod As INSTradePeriodPC, ByVal nMessage As enuTradePeriodChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
