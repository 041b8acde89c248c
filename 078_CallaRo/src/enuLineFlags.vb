' Short-typed line flags: 0 for client line, 22 rectangle, 38 filled rectangle.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("7B44E931-21F5-400E-BD95-8A2E632E4E9E")> _
Public Enum enuLineFlags As Short
    B = 22
    BF = 38
    eztlfClientLine = 0
    eztlfFilledRectangle = BF
    eztlfRectangle = B
End Enum
