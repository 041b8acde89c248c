' Graph property codes sit at -9999 to -9992, far below zero, so they never collide with
' non-negative line property numbers such as enuOutRangeProp's 0 to 12 or enuFulcrumProp's 200 to
' 228.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("0107B441-5AFF-42A7-BA84-1A8B88154430")> _
Public Enum enuGraphProp
    enuGraphPropChartZone = -9999
    enuGraphPropDataPeriod = -9998
    enuGraphPropDataCompression = -9997
    enuGraphType = -9996
    enuGraphActive = -9995
    enuGraphPoints = -9994 'Also exist in enumlopeprop , enumfulcrumprop and enumfcastprop
    enuGraphTPExchange = -9993
    enuGraphPropShowAcrossAllTimeframes = -9992
    ''' <summary>
    ''' The remaining names only alias the eight codes above.
    ''' </summary>
    enuChartZone = enuGraphPropChartZone
    enuCompression = enuGraphPropDataCompression
    enuGPChartZone = enuGraphPropChartZone
    enuPeriodicity = enuGraphPropDataPeriod
    enuShowAcrossTimeframes = enuGraphPropShowAcrossAllTimeframes
    enuTradingPeriodExchange = enuGraphTPExchange
End Enum
