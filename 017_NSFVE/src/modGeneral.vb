' Shared constants for the whole project: the log file name, colour values and a floor equal to
' the most negative Single.
Option Explicit On
Option Strict Off

Module modGeneral
   Public Const LOGFILE As String = "VisualTrader.log"

   Public Const DARKGREY As Integer = &H808080    'UPDOWNLINES
   Public Const DARKRED As Integer = &HFF    'SOLID
   ''' <summary>
   ''' Has no As clause, so the Integer literal sets its type.
   ''' </summary>
   Public Const BRIGHTRED = &H80FF    ' BRIGHTRED
   Public Const BRIGHTPURPLE As Integer = &HFF60E0    'FULLDOT
   Public Const GREEN As Integer = &HC000    'PARABOLIC
   Public Const WHITE As Integer = &HFFFFFF    'WHITE
   Public Const BLACK As Integer = 0    'BLACK
   Public Const FLT_FLOOR As Single = -3.4028235E+38F

End Module
