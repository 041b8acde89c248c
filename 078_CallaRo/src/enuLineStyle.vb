' Numbers line styles 0 to 4, the range bounded by First and Last, plus 5 to 8 for further kinds,
' then maps alias names onto the first five values. The Guid attribute fixes its COM identifier.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("7E7966AB-29E6-435C-811F-E15327758CDD")> _
Public Enum enuLineStyle
    ''' <summary>
    ''' First and Last are aliases for Solid and DashDotDot, so the valid styles run from 0 to 4.
    ''' </summary>
    enuLineStyleFirst = 0
    enuLineStyleSolid = enuLineStyleFirst
    enuLineStyleDash = 1
    enuLineStyleDot = 2
    enuLineStyleDashDot = 3
    enuLineStyleDashDotDot = 4
    enuLineStyleLast = enuLineStyleDashDotDot
    ''' <summary>
    ''' The values 5 to 8 lie past enuLineStyleLast, so a loop from First to Last skips them, and no
    ''' alias below refers to them.
    ''' </summary>
    AreaBorder = 5
    enuHistogram = 6
    eztLSInvisible = 7
    ticks = 8
    Dash = enuLineStyleDash
    Dashed = enuLineStyleDash
    DashLine = enuLineStyleDash
    Dot = enuLineStyleDot
    Dotted = enuLineStyleDot
    DottedLine = enuLineStyleDot
    enuDash = enuLineStyleDash
    enuDotted = enuLineStyleDot
    enuSolid = enuLineStyleSolid
    enuSolidLine = enuLineStyleSolid
    eSolid = enuLineStyleSolid
    eztLSSolid = enuLineStyleSolid
    Line = enuLineStyleSolid
    LINE_DASH = enuLineStyleDash
    LINE_SOLID = enuLineStyleSolid
    lsDash = enuLineStyleDash
    lsDashDot = enuLineStyleDashDot
    lsDashDotDot = enuLineStyleDashDotDot
    lsDot = enuLineStyleDot
    lsSolid = enuLineStyleSolid
    mcDashed = enuLineStyleDash
    mcSolid = enuLineStyleSolid
    psSolid = enuLineStyleSolid
    SingleLine = enuLineStyleSolid
    Solid = enuLineStyleSolid
    SolidLine = enuLineStyleSolid
    ''' <summary>
    ''' SolidThick is 0 like the other solid aliases, so nothing in the value separates it from
    ''' Solid.
    ''' </summary>
    SolidThick = enuLineStyleSolid
End Enum
