' Modifier keys as bit flags, Shift 1, Ctrl 2, Alt 4, combinable with Or.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("C9DA6784-FF20-49CF-9D20-082B54229526")> _
Public Enum enuKeyMasks
    enuShiftMask = 1
    enuCtrlMask = 2
    enuAltMask = 4
End Enum
