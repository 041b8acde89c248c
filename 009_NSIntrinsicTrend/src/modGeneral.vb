Option Explicit On
Option Strict On

''' <summary>
''' Holds the file name used for custom trace output.
''' </summary>
Friend Module modGeneral

'text file for VB custom tracing
Public Const VBTRACETXTFILE As String = "IntrinsicTrend.txt"

End Module
