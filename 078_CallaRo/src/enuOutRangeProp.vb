Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The type is stored as Short, with values from 0 to 12. The reversal prices R1 and R2 sit at 7
''' and 8, between Price2 and Tag.
''' </summary>
<Guid("9156E97A-161B-42C4-80E3-154D7DED4C44")> _
Public Enum enuOutRangeProp As Short
    '   OutRanges have two parts, Price U and Price_L.
    'R means Reversal
    enuLinePropStyle = 0
    enuLinePropWidth = 1
    enuLinePropColor = 2
    enuLinePropDate1 = 3
    enuLinePropDate2 = 4
    enuLinePropPrice1 = 5
    enuLinePropPrice2 = 6
    enuLinePropPriceR1 = 7
    enuLinePropPriceR2 = 8
    enuLinePropTag = 9
    enuLinePropAlert = 10
    enuLinePropAlertEnabled = 11
    ''' <summary>
    ''' The same name has a different value in enuGraphProp, where it is -9994. Do not convert
    ''' between the two enums by number.
    ''' </summary>
    enuGraphPoints = 12 'Also exist in enumlopeprop , enumfulcrumprop and enumfcastprop
End Enum
