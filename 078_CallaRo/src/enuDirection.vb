' Only two directions exist, Down 0 and Up 1; the other four members are aliases sharing those
' values.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("6CA8610A-B6C3-41E7-A213-D04321AF36AA")> _
Public Enum enuDirection
    enuDirectionDown = 0
    enuDirectionUp = 1
    Down = enuDirectionDown
    enuDown = enuDirectionDown
    enuUp = enuDirectionUp
    Up = enuDirectionUp
End Enum
