' Declares how to obtain a CNSDPBase data object for a symbol, its base symbol, a trade-on symbol,
' a periodicity and a compression.
Option Strict On
Imports VB = Microsoft.VisualBasic

Imports CallaRo

Public Interface IDPCache
    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType, ByVal sBaseSymbol As String, _
                        ByVal nBaseSymbolType As enuSymbolType, ByVal oTradeOnSymbolX As CSymbolX, _
                        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
End Interface
