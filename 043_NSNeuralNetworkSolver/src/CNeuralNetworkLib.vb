' Exposes the modOTError error-logging routines as instance methods that pass their arguments
' straight through, plus one method that always raises an error.
Imports CallaRo

Public Class CNeuralNetworkLib
#Region "Lifetime"
#End Region

#Region "Public Members"
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        modOTError.InitError(sPath, sLogFileName)
    End Sub

    Public Function ErrorOccurred() As Boolean
        Return modOTError.ErrorOccurred()
    End Function

    Public Sub ResetError()
        modOTError.ResetError()
    End Sub


    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        ' Always raises: error number -1 when bErrorHasBeenSolved is True, -2 when False, with the
        ' source and description text given here.
        Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CVotingEngineLib.TestErrorHandling", "Testing error handling")
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        modOTError.AddFilterException(sExceptionTypeName)
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub

#End Region

End Class 'CNeuralNetworkLib
