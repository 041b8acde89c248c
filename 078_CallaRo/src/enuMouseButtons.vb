' Mouse buttons as bit flags 1, 2 and 4, so held buttons combine with Or.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("65624B9F-EE19-499B-A3DB-E990449CACA5")> _
Public Enum enuMouseButtons
    enuLeftButton = 1
    enuRightButton = 2
    enuMiddleButton = 4
End Enum
