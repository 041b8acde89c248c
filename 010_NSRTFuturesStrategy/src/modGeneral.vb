' Declares the file name of the project's trace text file.
Option Explicit On
Option Strict Off

Module modGeneral
    Public Const VBTRACETXTFILE As String = "RTFuturesStrategy.txt"
End Module
