' Describes one tradable symbol, keyed by symbol, country, exchange, symbol type and a client
' string. It exposes fixed attributes such as tick size, lot size, margin and currency rate, plus
' a field store read and written by name through typed Get and Set pairs. An instance can hand out
' other LandeBex objects for different keys or for confirming symbols, and can manage focus-list
' membership.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
<System.Runtime.InteropServices.Guid("587E7A84-1B40-49E4-8D09-C0230FFF2D09")> _
Public Interface LandeBex

    ''' <summary>
    ''' Takes the same five key arguments as GetSymbol, so an object is either initialised directly
    ''' or obtained from another instance.
    ''' </summary>
    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String)
    ''' <summary>
    ''' Returns another LandeBex for the given key, so one instance can hand out others.
    ''' </summary>
    Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String) As LandeBex
    ''' <summary>
    ''' This is a plain member, not IDisposable, so a Using block cannot call it and callers must
    ''' invoke it explicitly.
    ''' </summary>
    Sub Dispose()
    Sub BeginUpdate()
    Sub EndUpdate()
    ReadOnly Property Symbol() As String
    ReadOnly Property DisplaySymbol() As String
    ReadOnly Property Name() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String 'Exchange selected in design. Used in database table definition
    ReadOnly Property MainExchange() As String
    ReadOnly Property ExchangeAll() As String
    ReadOnly Property EarningsDate() As Date
    ReadOnly Property ConsensusEstimate() As Single
    ReadOnly Property BrokerRoute() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property TickSize() As Double
    ReadOnly Property Commodity() As String
    ReadOnly Property PriceFactor() As Double
    ReadOnly Property LotSize() As Double
    ReadOnly Property Margin() As Double
    ReadOnly Property TypicalPrice() As Single
    ReadOnly Property FirstNoticeDate() As Date
    ReadOnly Property Pip() As Double
    ReadOnly Property Spread() As Double
    ReadOnly Property Leverage() As Double
    ReadOnly Property GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator
    ReadOnly Property CurrencyRate() As Double
    ReadOnly Property InFocusList() As Boolean

    ''' <summary>
    ''' The enuFieldType argument lets a caller check both a field's presence and its type before
    ''' choosing the matching Get or Set call.
    ''' </summary>
    Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean
    Function GetString(ByVal sField As String) As String
    Sub SetString(ByVal sField As String, ByVal sValue As String)
    Function GetLong(ByVal sField As String) As Integer
    Sub SetLong(ByVal sField As String, ByVal lValue As Integer)
    Function GetDouble(ByVal sField As String) As Double
    Sub SetDouble(ByVal sField As String, ByVal dValue As Double)
    ''' <summary>
    ''' Only the Date accessors take bConfirm, and they take it in both Get and Set.
    ''' </summary>
    Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
    Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)
    Function GetBoolean(ByVal sField As String) As Boolean
    Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)
    Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean
    ''' <summary>
    ''' ReleaseFocusList and AcquireFocusList sit beside InFocusList and SymbolExistsInFL, the last
    ''' of which takes a bAdd flag.
    ''' </summary>
    Sub ReleaseFocusList()
    Sub AcquireFocusList()
    ''' <summary>
    ''' Also passes tDPSymbol ByRef, as IOTDPMgr.GetDPEx does with its tSymbol argument.
    ''' </summary>
    Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean, ByVal sClient As String) As LandeBex
End Interface
