Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' One line of a portfolio simulation's equity log: a transaction (entry or exit) of a symbol with
''' its prices, amounts and results, and the account's cash, equity and buying power after it.
''' CEquityRunDetails.aoEntryDetails keeps them in log order.
''' </summary>
<Guid(CEntryDetails_GUID)>
Public Class CEntryDetails
    Public MarketState As String
    Public nTradeID As Integer
    Public CurDate As Date
    Public SigDate As Date
    Public TransDate As Date
    ''' <summary>
    ''' The date shown in reports; TransDate when none was given.
    ''' </summary>
    Public DisplayDate As Date

    Public Symbol As String
    Public Country As String
    Public Exchange As String
    Public SymbolType As enuSymbolType
    Public BaseSymbol As String
    Public BaseSymbolType As enuSymbolType
    Public oTradeOnSymbolX As CSymbolX
    Public sStrategy As String

    Public Action As String
    Public OrderType As IOrder.enuOrderType
    Public OrderEvent As IOrder.enuOrderEvent
    Public IsLong As Boolean
    Public UsedForProtection As Boolean

    Public Shares As Double
    Public TransPrice As Single
    Public LastPrice As Single
    Public LastStockPrice As Single
    Public ExchangeRate As Double
    Public PriceFactor As Double
    Public Margin As Double
    Public Investment As Double
    Public PercOfBP As Double
    Public TransAmount As Double
    Public Commissions As Double
    Public Profit As Double
    Public NetProfit As Double
    Public CurrentValue As Double

    Public CurrentCash As Double
    Public CurrentEquity As Double
    Public CurrentBP As Double
    Public OpenPositions As Integer

    ''' <summary>
    ''' The equity orders of the trade by trade ID. Not part of the binary layout.
    ''' </summary>
    Public colTradesByTradeId As SortedList(Of Integer, CEquityOrder())

    ''' <summary>
    ''' Reads the fields in declaration order: dates as OLE Automation doubles, enums as Int32,
    ''' oTradeOnSymbolX as a presence flag and its fields. colTradesByTradeId is not read.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader)
        MarketState = oBin.ReadString
        nTradeID = oBin.ReadInt32
        CurDate = Date.FromOADate(oBin.ReadDouble)
        SigDate = Date.FromOADate(oBin.ReadDouble)
        TransDate = Date.FromOADate(oBin.ReadDouble)
        DisplayDate = Date.FromOADate(oBin.ReadDouble)

        Symbol = oBin.ReadString
        Country = oBin.ReadString
        Exchange = oBin.ReadString
        SymbolType = CType(oBin.ReadInt32, enuSymbolType)
        BaseSymbol = oBin.ReadString
        BaseSymbolType = CType(oBin.ReadInt32, enuSymbolType)
        oTradeOnSymbolX = CSymbolX.ReadBinary(oBin)
        sStrategy = oBin.ReadString

        Action = oBin.ReadString
        OrderType = CType(oBin.ReadInt32, IOrder.enuOrderType)
        OrderEvent = CType(oBin.ReadInt32, IOrder.enuOrderEvent)
        IsLong = oBin.ReadBoolean
        UsedForProtection = oBin.ReadBoolean

        Shares = oBin.ReadDouble
        TransPrice = oBin.ReadSingle
        LastPrice = oBin.ReadSingle
        LastStockPrice = oBin.ReadSingle
        ExchangeRate = oBin.ReadDouble
        PriceFactor = oBin.ReadDouble
        Margin = oBin.ReadDouble
        Investment = oBin.ReadDouble
        PercOfBP = oBin.ReadDouble
        TransAmount = oBin.ReadDouble
        Commissions = oBin.ReadDouble
        Profit = oBin.ReadDouble
        NetProfit = oBin.ReadDouble
        CurrentValue = oBin.ReadDouble

        CurrentCash = oBin.ReadDouble
        CurrentEquity = oBin.ReadDouble
        CurrentBP = oBin.ReadDouble
        OpenPositions = oBin.ReadInt32
    End Sub
    ''' <summary>
    ''' Writes the layout that FromBinary reads; a string that is Nothing is written empty.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        oBin.Write(If(MarketState, String.Empty))
        oBin.Write(nTradeID)
        oBin.Write(CurDate.ToOADate)
        oBin.Write(SigDate.ToOADate)
        oBin.Write(TransDate.ToOADate)
        oBin.Write(DisplayDate.ToOADate)

        oBin.Write(If(Symbol, String.Empty))
        oBin.Write(If(Country, String.Empty))
        oBin.Write(If(Exchange, String.Empty))
        oBin.Write(CInt(SymbolType))
        oBin.Write(If(BaseSymbol, String.Empty))
        oBin.Write(CInt(BaseSymbolType))
        CSymbolX.WriteBinary(oBin, oTradeOnSymbolX)
        oBin.Write(If(sStrategy, String.Empty))

        oBin.Write(If(Action, String.Empty))
        oBin.Write(CInt(OrderType))
        oBin.Write(CInt(OrderEvent))
        oBin.Write(IsLong)
        oBin.Write(UsedForProtection)

        oBin.Write(Shares)
        oBin.Write(TransPrice)
        oBin.Write(LastPrice)
        oBin.Write(LastStockPrice)
        oBin.Write(ExchangeRate)
        oBin.Write(PriceFactor)
        oBin.Write(Margin)
        oBin.Write(Investment)
        oBin.Write(PercOfBP)
        oBin.Write(TransAmount)
        oBin.Write(Commissions)
        oBin.Write(Profit)
        oBin.Write(NetProfit)
        oBin.Write(CurrentValue)

        oBin.Write(CurrentCash)
        oBin.Write(CurrentEquity)
        oBin.Write(CurrentBP)
        oBin.Write(OpenPositions)
    End Sub
End Class
