' Exposes the shared error-handling routines in modOTError to COM clients and hands shared objects
' to the rest of the program through module-level globals. InitError sets up logging through
' modOTError and stores the mouse and process objects in goMouse and goProcess; frmBase reads
' goMouse when a form loads. InitSDK does the same for the two SDK delegates. The remaining
' members pass calls straight through to modOTError.
Option Strict On
Option Explicit On 

Imports CallaRo.modMain
Imports CallaRo.modOTError

<ComClass("85FB6564-2E2C-4EBD-9F66-D6F3E995FDA9", "9127A36C-08E2-4593-9E2C-B80C5534FD1F")> _
Public Class CBaseLib

    Public Sub New()
        MyBase.New()
    End Sub

    Sub InitError(ByVal sPath As String, ByVal sLogFileName As String, oMouse As INSMouse, oProcess As IOTProcessStatus)
        'Now we pass path and filename to setup CError class

        Call modOTError.InitError(sPath, sLogFileName)
        goMouse = oMouse
        goProcess = oProcess

    End Sub

    Function ErrorOccurred() As Boolean
        'Needed for End user applications to know if error occurred
        ErrorOccurred = modOTError.ErrorOccurred

    End Function

    Sub ResetError()
        'Reset error information after error has been solved
        Call modOTError.ResetError()

    End Sub

    ''' <summary>
    ''' Returns False and leaves sError unchanged when no task error is pending; otherwise copies
    ''' the pending exception's message into sError.
    ''' </summary>
    Function TaskErrorOccurred(ByRef sError As String) As Boolean

        If modOTError.TaskErrorOccurred Then
            sError = modOTError.TaskException.Message
            Return True
        End If

    End Function

    Sub ResetTaskError()
        modOTError.ResetTaskError()
    End Sub

    Sub TestErrorHandling(bErrorHasBeenSolved As Boolean)

        ' Raises error number -1 when the error is marked as solved and -2 otherwise; CInt is
        ' needed because IIf returns Object under Option Strict.
        Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CSystemsLib.TestErrorHandling", "Testing error handling")

    End Sub

    Sub AddFilterException(sExceptionTypeName As String)

        Call modOTError.AddFilterException(sExceptionTypeName)

    End Sub

    ''' <summary>
    ''' Same as the overload above, but the filter also carries a specific error number.
    ''' </summary>
    Sub AddFilterException(sExceptionTypeName As String, nErrorNr As Integer)

        Call modOTError.AddFilterException(sExceptionTypeName, nErrorNr)

    End Sub

    ''' <summary>
    ''' Stores both delegates in globals, replacing any set earlier.
    ''' </summary>
    Sub InitSDK(delCreatePlottable As DelegateCreatePlottable, delLoadPlottableStrategyBlock As DelegateLoadPlottableStrategyBlock)

        gdelCreatePlottable = delCreatePlottable
        gdelLoadPlottableStrategyBlock = delLoadPlottableStrategyBlock

    End Sub

End Class
