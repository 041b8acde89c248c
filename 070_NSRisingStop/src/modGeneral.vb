' Module-level mouse interface reference plus the trace and log file names.
Option Explicit On
Option Strict On

Imports CallaRo
Module modGeneral
    Friend goMouse As INSMouse
    Public Const VBTRACETXTFILE As String = "RisingStop.txt"
    Public Const LOGFILE As String = "ot.log"

End Module
