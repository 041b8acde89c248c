' Shared constants for the library: colours packed as integers, the lowest Single as a floor
' value, and a log file name.
Option Strict On

Friend Module modGeneral
    Public Const DARKGREY As Integer = 8421504
    Public Const DARKRED As Integer = &HFF&
    Public Const BRIGHTRED As Integer = 33023
    Public Const BRIGHTPURPLE As Integer = 16736480
    Public Const GREEN As Integer = 49152
    Public Const WHITE As Integer = &HFFFFFF
    Public Const BLACK As Integer = &H0&

    Public Const FLT_FLOOR As Single = Single.MinValue

    Public Const LOGFILE As String = "ot.log"

End Module
