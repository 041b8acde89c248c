' Starts at -1 invalid, so NotSet is 0, IncreaseNumberOfTrades 1, and IncreaseTradeSize 2 with two
' aliases.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("87950CB9-9326-4E76-9233-9AA3BDE6D047")> _
Public Enum enuLeverageMode
    enuInvalid = -1
    enuNotSet
    enuIncreaseNumberOfTrades
    enuIncreaseTradeSize
    enuConstantLeverage = enuIncreaseTradeSize
    Leverage = enuIncreaseTradeSize
End Enum
