''' <summary>
''' Holds the trace text file name, a set of named integer colour constants, and a floor constant
''' equal to the most negative finite Single.
''' </summary>
Friend Module modGeneral

	Public Const VBTRACETXTFILE As String = "GMMA.txt"

#Region "Global Constants"
	Public Const DARKGREY As Integer = 8421504
	Public Const DARKRED As Integer = 255
	Public Const BRIGHTRED As Integer = 33023
	Public Const BRIGHTPURPLE As Integer = 16736480
	Public Const GREEN As Integer = 49152
	Public Const WHITE As Integer = 16777215
	Public Const BLACK As Integer = 0

	'Constant value for min float values
	Public Const FLT_FLOOR As Single = -3.4028235E+38F
#End Region
End Module
