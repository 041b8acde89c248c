' Three values 0 to 2; Historical is 0, and Yes aliases Current while No aliases Historical.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("AD7B8E57-3DAF-4D3E-968A-B01CEBAD7A82")> _
Public Enum enuMoneyZoneHistorical
    enuHistorical = 0
    enuCurrent
    enuAll
    Current = enuCurrent
    Developing = enuAll
    No = enuHistorical
    None = enuHistorical
    Yes = enuCurrent
End Enum
