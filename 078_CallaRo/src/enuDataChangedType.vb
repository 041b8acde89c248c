' Names five kinds of real-time data change, numbered 1 to 5, so zero matches none of them.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("16B3646F-59C1-451C-9771-C2C960833230")> _
Public Enum enuDataChangedType
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged = 2
    enuRTData_ReduceBarsPC = 3
    enuRTData_StatusChanged = 4
    enuRTData_StatusChangedPC = 5
End Enum
