' Declares one shared constant that gives the file name for trace text output.
Imports System.Drawing
Imports System.Reflection.Emit
Imports System.Runtime.CompilerServices

Friend Module modGeneral

#Region "Constants"

    Public Const VBTRACETXTFILE As String = "UltimateIndicatorSuiteTwo.txt"

#End Region

End Module
