Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("7EF484B7-F11E-44B5-B54B-A030AE9E82B5")> _
Public Enum enuOptionType
    ' Value returned from Trading for unknown option type
    enuUnknown = 0
    ''' <summary>
    ''' Numbering is implicit after Unknown: Weekly 1, Regular 2, Quarterly 3, IntraWeek 4.
    ''' </summary>
    enuWeekly
    enuRegular
    enuQuarterly
    enuIntraWeek
    enuOptionSpecial = 5
    enuOptionMonthly = enuRegular
    enuOptionQuarter = enuQuarterly
    enuOptionWeekly = enuWeekly
End Enum
