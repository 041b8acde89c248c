Option Strict On
Option Explicit On

Imports CallaRo

''' <summary>
''' Names that the files of this part use and that no file held, written for this project from
''' their use.
''' </summary>
Module modTradePeriodMgr

    ' No periodicity: the base PC of a trade period that is not calculated from another one
    Public Const cnsNPNone As enuPeriodicity = enuPeriodicity.enuPeriodInvalid

    ' The errors that the manager raises (modTradePeriodUtils' error numbers)
    Public Enum HResultEnum
        hrInvalidPC = ERROR_INVALIDPC
    End Enum

    ' A trace line for the debugger's output window
    Public Sub Debug_WriteLine(ByVal sText As String)
        Debug.WriteLine(sText)
    End Sub

End Module
