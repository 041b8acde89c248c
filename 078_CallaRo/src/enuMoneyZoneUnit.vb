' Defines four units, 0 to 3, and adds three aliases. Bars shares 0 with None, so it equals an
' unset value.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("673F9D87-51F3-45B2-AD47-4586A89CC181")> _
Public Enum enuMoneyZoneUnit
    ''' <summary>
    ''' Numbering is implicit: None 0, TicksPerIncrement 1, PointsPerIncrement 2, Increments 3.
    ''' </summary>
    enuMoneyZoneUnitNone = 0
    enuMoneyZoneUnitTicksPerIncrement
    enuMoneyZoneUnitPointsPerIncrement
    enuMoneyZoneUnitIncrements
    Bars = enuMoneyZoneUnitNone
    PriceUnits = enuMoneyZoneUnitPointsPerIncrement
    Ticks = enuMoneyZoneUnitTicksPerIncrement
End Enum
