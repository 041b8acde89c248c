' Declares a fulcrum: a price level tied to a broker, account, symbol and timeframe. It is built
' from two dates and two prices, surrounded by optional trading and fulcrum cushion zones, and
' governed by separate rules for arming and for firing, with its progress tracked in
' enuFulcrumState. Initialize and Clone each return an IFulcrum, and CopyProperties takes another
' fulcrum as its source. Because it inherits IComparable, fulcrums can be compared and sorted.
Imports System.Runtime.InteropServices

<Guid("DB320FEF-3F8B-4095-85E3-861A53F49AB5")> _
Public Interface IFulcrum
  Inherits System.IComparable

  Function Initialize() As IFulcrum

  Function Clone() As IFulcrum
  Sub CopyProperties(ByVal oFulcrum As IFulcrum)

  Property FulcrumID() As Integer
  Property State() As enuFulcrumState
  Property AdjustPosition() As Boolean
  Property ATRPeriods() As Integer
  Property ArmedCondition() As enuFulcrumTradeCondition
  Property Broker() As String
  Property Symbol() As String
  Property Country() As String
  Property Exchange() As String
  Property SymbolType() As enuSymbolType

  Property Periodicity() As enuPeriodicity
  Property Compression() As Short

  ''' <summary>
  ''' Date1 and Price1, and Date2 and Price2, are stored as separate pairs; the fulcrum level itself
  ''' is held apart in FulcrumLevel.
  ''' </summary>
  Property Date1() As Date
  Property Date2() As Date
  Property DateActivated() As Date
  Property DateExpired() As Date
  Property DateLastAnalyzed() As Date
  Property Price1() As Single
  Property Price2() As Single

  Property TradingCushionActive() As Boolean
  Property TradingCushion() As Single                 'Indent distance for Trading Zone
  Property TradingCushionUnit() As IOrder.enuOffsetUnit '% or $Value
  Property TradingUpperCushionLevel() As Single       'Precalculated trading zone bottom level
  Property TradingLowerCushionLevel() As Single       'Precalculated trading zone top level

  Property FulcrumCushionActive() As Boolean
  Property FulcrumCushion() As Single                 'Indent distance for Fulcrum
  Property FulcrumCushionUnit() As IOrder.enuOffsetUnit ' % or $Value
  Property FulcrumUpperCushionLevel() As Single       'In % - Going Up - For Chevrons
  Property FulcrumLowerCushionLevel() As Single       'In % - Going Down - For Chevrons
  Property FulcrumLevel() As Single

  Property RespectSignalDirection() As Boolean
  Property AlwaysActive() As Boolean
  Property PeriodsActive() As Integer

  Property PeriodsRemaining() As Integer
  Property AccountName() As String
  Property InitialQuantity() As Single
  Property TradePlan() As String

  Property ArmedRule() As enuFulcrumArmedRule           'Trading rule for Fulcrum TO arm
  Property TradeRule() As enuFulcrumTradeRule           'Trading rule for Fulcrum TO fire
  Property TradeCondition() As enuFulcrumTradeCondition 'Go long only, short only or long and short
  Property ReActivateCount() As Integer
  ReadOnly Property Active() As Boolean
  Property ArmWithinZone() As Boolean

  ''' <summary>
  ''' The numbers are fixed: enuInactive 0, enuActive 1, enuArmed 2, enuFired 3, enuInTrade 4 and
  ''' enuExpired 5. The short names and enuIsActive are aliases with the same values, so a stored 2
  ''' reads back as either enuArmed or Armed. In a Select Case, only the first of two aliased cases
  ''' is ever reached.
  ''' </summary>
  <Guid("7289F61C-DBA0-4B27-9302-6F5A8248290B")> _
  Enum enuFulcrumState As Integer
    enuActive = 1
    enuArmed = 2
    enuFired = 3
    enuInTrade = 4
    enuExpired = 5
    ''' <summary>
    ''' Because enums default to zero, a new or unset state field starts as enuInactive.
    ''' </summary>
    enuInactive = 0
    Active = enuActive
    Armed = enuArmed
    enuIsActive = enuActive
    Expired = enuExpired
    Fired = enuFired
    InTrade = enuInTrade
  End Enum

  ''' <summary>
  ''' enuLong is 0, enuShort 1, enuBoth 2 and Undeterminded 3. DirectWeight, enuBuy and [Long] all
  ''' equal 0, while InverseWeight, enuSell and [Short] all equal 1.
  ''' </summary>
  <Guid("4BF569F7-1B89-46C2-B969-615BA2BF0026")> _
  Enum enuFulcrumTradeCondition As Integer
    enuLong = 0
    enuShort = 1
    enuBoth = 2
    Undeterminded = 3
    DirectWeight = enuLong
    enuBuy = enuLong
    enuFulcrumTradeConditionLong = enuLong
    enuFulcrumTradeConditionShort = enuShort
    enuSell = enuShort
    enuSellShort = enuBoth
    InverseWeight = enuShort
    [Long] = enuLong
    LongOrShort = enuBoth
    [Short] = enuShort
  End Enum

  ''' <summary>
  ''' The trade and armed rules share their numbers: 0 means the last trade crosses the level and 1
  ''' means a bar closes through it. They are still distinct types, so moving a value from one to
  ''' the other needs a conversion under Option Strict.
  ''' </summary>
  <Guid("955CBDD9-1F13-45EA-AB9E-2D763D4F21C4")> _
  Enum enuFulcrumTradeRule As Integer
    enuLastTradeCrossesLevel = 0
    enuBarClosesThruLevel = 1
    BarClosesThroughLevel = enuBarClosesThruLevel
    LastTradeCrossesLevel = enuLastTradeCrossesLevel
    OnIntraday = enuLastTradeCrossesLevel
  End Enum

  ''' <summary>
  ''' OnClose, equal to 1, exists only in this enum. OnIntraday equals 0 in both rule enums.
  ''' </summary>
  <Guid("13D1522F-9C87-4C7D-8C92-FA409A7FB251")> _
  Enum enuFulcrumArmedRule As Integer
    enuLastTradeCrossesLevel = 0
    enuBarClosesThruLevel = 1
    BarClosesThroughLevel = enuBarClosesThruLevel
    LastTradeCrossesLevel = enuLastTradeCrossesLevel
    OnClose = enuBarClosesThruLevel
    OnIntraday = enuLastTradeCrossesLevel
  End Enum


End Interface
