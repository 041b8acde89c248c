' Grid kinds as single-bit flags, so several can be combined with Or and tested with And.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("F27B8FC3-3A0F-40BA-A870-6BB3F5F39E61")> _
Public Enum enuFLGrid
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum
