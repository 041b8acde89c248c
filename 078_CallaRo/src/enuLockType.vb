' Symbol lock levels numbered 0 to 5, where 0, the default value of the type, is current.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("3565BC21-FAB0-4DFD-9E0F-DF8365EF0E1B")> _
Public Enum enuLockType
    enuLockSymbolCurrent = 0
    enuLockSymbolSector = 1
    enuLockSymbolGroup = 2
    enuLockSymbolSubGroup = 3
    enuLockSymbolIndex = 4
    enuLockSymbolSymbol = 5
End Enum
