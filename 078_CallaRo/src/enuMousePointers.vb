' Numbers mouse pointer shapes 0 to 15 plus 99, then adds alias names that each point at one of
' them. The Guid attribute fixes the COM identifier.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Members are listed by name, not by value. Default is 0, and Custom is 99, well apart from 0 to
''' 15.
''' </summary>
<Guid("E7BAADB0-BC31-4D20-9C14-ED09CC92037B")> _
Public Enum enuMousePointers
    enuArrow = 1
    enuArrowHourGlass = 13
    enuArrowQuestion = 14
    enuCrossHair = 2
    enuCustom = 99
    enuDefault = 0
    enuHourGlass = 11
    enuIBeam = 3
    enuIconPointer = 4
    enuNoDrop = 12
    enuSizeAll = 15
    enuSizeNESW = 6
    enuSizeNS = 7
    enuSizeNWSE = 8
    enuSizePointer = 5
    enuSizeWE = 9
    enuUpArrow = 10
    ''' <summary>
    ''' Alias values follow their targets, not their own names: algNormal is 3 like enuIBeam, and
    ''' algNoArrow is 10 like enuUpArrow.
    ''' </summary>
    algArrow = enuArrow
    algBusy = enuArrowHourGlass
    algContextHelp = enuArrowQuestion
    algCrosshair = enuCrossHair
    algCustom = enuCustom
    algDefault = enuDefault
    algHourGlass = enuHourGlass
    algNoArrow = enuUpArrow
    algNoDrop = enuNoDrop
    algNormal = enuIBeam
    algSizeAll = enuSizeAll
    algSizeNESW = enuSizeNESW
    algSizeNS = enuSizeNS
    algSizeNWSE = enuSizeNWSE
    algSizeWE = enuSizeWE
    nsCustom = enuCustom
    nsDefault = enuDefault
    nsHourglass = enuHourGlass
    nsNoDrop = enuNoDrop
End Enum
