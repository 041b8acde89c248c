Public Class CMatrixLib


#Region "Error handling"
   ''' <summary>
   ''' All members only forward to the shared CallaRo.modOTError, so every CMatrixLib instance sees
   ''' and resets the same error state.
   ''' </summary>
   Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)

      CallaRo.modOTError.InitError(sPath, sLogFileName)

   End Sub

   Public Function ErrorOccurred() As Boolean

      ErrorOccurred = CallaRo.modOTError.ErrorOccurred()

   End Function

   Public Sub ResetError()

      Call CallaRo.modOTError.ResetError()

   End Sub

   Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

      'Used to test whether our error handling system can handle errors thrown explicitly from business logic (meaning, not created by VB runtime).

      Const sSOURCE As String = "CVotingEngineLib.TestErrorHandling"

      ' The error number is -1 when bErrorHasBeenSolved is True, otherwise -2. IIf evaluates both
      ' branches and returns Object.
      Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), sSOURCE, "Testing error handling")

   End Sub

   Public Sub AddFilterException(ByVal sExceptionTypeName As String)

      CallaRo.modOTError.AddFilterException(sExceptionTypeName)

   End Sub

   Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)

      CallaRo.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)

   End Sub
#End Region

End Class
