Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' As a structure, a copy shares the same adPointValues array with the original.
''' </summary>
Public Structure TypeOmniField
	Public Enum enuFieldDisplayType
		enuNone = -1
		enuDefault = 0
		enuRange
		enuCheck
		enuRadio
		enuCombo
		enuList
	End Enum

	''' <summary>
	''' Passed to unmanaged code as a BSTR.
	''' </summary>
	<MarshalAs(UnmanagedType.BStr)> Public sName As String
	<MarshalAs(UnmanagedType.BStr)> Public sAbbreviation As String
	<MarshalAs(UnmanagedType.BStr)> Public sDescription As String
	Public nType As CallaRo.enuFieldType
	Public nDisplayType As enuFieldDisplayType

	'These are used for display purposes only in select cases!!!!!
	Public nWidth As Integer ' Number of Ticks.  Largest Tick is 1000.  1/5th of an inch per Tick.

    Public decMin, decMax As Decimal
	Public nNumPoints As Integer
	Public adPointValues() As Double

    ''' <summary>
    ''' True only for decimal, integer and currency fields.
    ''' </summary>
    Public ReadOnly Property IsNumeric As Boolean
        Get
            Return (nType = CallaRo.enuFieldType.enuDecimalField _
                    OrElse nType = CallaRo.enuFieldType.enuIntegerField _
                    OrElse nType = CallaRo.enuFieldType.enuCurrencyField)
        End Get
    End Property
End Structure
