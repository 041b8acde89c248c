' Gives each quote field its own bit, from 1 up to 2^27, so any set of fields fits in one Integer
' mask; the later short names reuse those bits as aliases.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("BABA5C2E-44D3-4B07-A896-C74A86425832")> _
Public Enum enuField
    ''' <summary>
    ''' A request for several fields adds their bits: Last Or Volume is 8 + 128 = 136.
    ''' </summary>
    enuFieldOpen = 1
    enuFieldHigh = 2
    enuFieldLow = 4
    enuFieldLast = 8
    enuFieldPrevClose = 16
    enuFieldBid = 32
    enuFieldAsk = 64
    enuFieldVolume = 128
    enuFieldOpenInt = 256
    enuFieldTradeSize = 512
    enuFieldBidSize = 1024
    enuFieldAskSize = 2048
    enuFieldBidExchange = 4096
    enuFieldAskExchange = 8192
    enuFieldTradeTime = 16384
    enuField52WeekHigh = 32768
    enuField52WeekLow = 65536
    enuFieldNet = 131072
    enuFieldNetPct = 262144
    enuFieldBidIndicator = 524288
    enuFieldSymbolType = 1048576
    enuFieldExLast = 2097152
    enuFieldClose = 4194304
    enuFieldBidTime = 8388608
    enuFieldAskTime = 16777216
    ''' <summary>
    ''' All sets bits 0 to 30, so it contains every single-bit field here, including Book,
    ''' PatternDate and Stock declared after it.
    ''' </summary>
    enuFieldAll = &H7FFFFFFF
    ''' <summary>
    ''' These three continue the bit sequence at 2^25, 2^26 and 2^27, after AskTime at 2^24.
    ''' </summary>
    Book = 33554432
    PatternDate = 67108864
    Stock = 134217728
    Ask = enuFieldAsk
    AskSize = enuFieldAskSize
    Bid = enuFieldBid
    BidSize = enuFieldBidSize
    Close = enuFieldClose
    High = enuFieldHigh
    High52Week = enuField52WeekHigh
    Last = enuFieldLast
    Low = enuFieldLow
    Low52Week = enuField52WeekLow
    NetChange = enuFieldNet
    Open = enuFieldOpen
    OpenInterest = enuFieldOpenInt
    PctChange = enuFieldNetPct
    PreviousClose = enuFieldPrevClose
    TradeSize = enuFieldTradeSize
    Volume = enuFieldVolume
End Enum
