' Defines the file name used for trace text output.
Option Strict Off
Option Explicit On
Imports CallaRo

Friend Module modGeneral
  Public Const VBTRACETXTFILE As String = "ZenreFen.txt"
End Module
