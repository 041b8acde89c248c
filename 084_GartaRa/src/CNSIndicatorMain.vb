Option Strict On
Option Explicit On

Imports CallaRo

''' <summary>
''' COM-visible class. The class and interface GUIDs must stay unchanged for existing COM clients to
''' keep binding.
''' </summary>
<ComClass("FA0FAE53-42D2-421A-A87F-3BCD5D3B2A98", "554574FB-0FF2-4387-8F93-0A488A327067")>
Public Class CNSIndicatorMain

    ''' <summary>
    ''' Initialize and set up the main error handling.
    ''' </summary>
    ''' <param name="sPath">The path where the logfile is stored in.</param>
    ''' <param name="sLogFileName">The name of the logfile to use for error logging.</param>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        ' Every member forwards to CallaRo.modOTError, and this class holds no state of its own.
        CallaRo.modOTError.InitError(sPath, sLogFileName)
    End Sub

    ''' <summary>
    ''' Check if an error was occurred.
    ''' </summary>
    ''' <returns>True if error occurred, False otherwise.</returns>
    Public Function ErrorOccurred() As Boolean
        Return CallaRo.modOTError.ErrorOccurred()
    End Function

    ''' <summary>
    ''' Reset a saved error.
    ''' </summary>
    Public Sub ResetError()
        CallaRo.modOTError.ResetError()
    End Sub

    ''' <summary>
    ''' Intended for testing purposes only!
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        ' Raises error number -1 when bErrorHasBeenSolved is True and -2 otherwise, so this sub
        ' never returns normally. IIf evaluates both branches and returns Object, hence the CInt.
        Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CNSIndicatorMain.TestErrorHandling", "Testing error handling")
    End Sub

    ''' <summary>
    ''' Add an exception type to the filter.
    ''' </summary>
    ''' <param name="sExceptionTypeName">The exception type as String to filter for.</param>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        CallaRo.modOTError.AddFilterException(sExceptionTypeName)
    End Sub

    ''' <summary>
    ''' Add an exceptionTypeName/errorNumber pair to the filter.
    ''' </summary>
    ''' <param name="sExceptionTypeName">The exception type as String to filter for.</param>
    ''' <param name="nErrorNr">The error number to filter for.</param>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        ' Overload of the single-argument form that also passes an error number.
        CallaRo.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub
End Class
