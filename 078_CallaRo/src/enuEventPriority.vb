' Only the values 0 and 1 exist, and every name is an alias of one of them: 0 is highest priority
' and 1 is lowest or none.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("6DC667BA-0CFF-4E72-B8AB-616722D51D0E")> _
Public Enum enuEventPriority
    enuPriorityMin = 0
    enuPriorityHighest = 0
    enuPriority0 = 0
    enuPriorityNone = 1
    enuPriorityLowest = 1
    enuPriorityMax = 1
    emImmediately = enuPriorityHighest
    emLow = enuPriorityLowest
    enuHigh = enuPriorityHighest
    enuNormal = enuPriorityNone
End Enum
