Option Strict Off
Option Explicit On

Imports CallaRo.modOTError

''' <summary>
''' Each call names CallaRo.modOTError in full, since an unqualified name would bind to this
''' module's own member and recurse.
''' </summary>
Public Module modErrorLanguage
	
	Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
		CallaRo.modOTError.InitError(sPath, sLogFileName)
	End Sub
	
	Public Function ErrorOccurred() As Boolean
        Return CallaRo.modOTError.ErrorOccurred()
	End Function
	
	Public Sub ResetError()
        CallaRo.modOTError.ResetError()
	End Sub
	
	Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
		
		' Raises -1 when solved, else -2, always throwing.
		Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "modErrorLanguage.TestErrorHandling", "Testing error handling")
	End Sub
	
	Public Sub AddFilterException(ByVal sExceptionTypeName As String)
		CallaRo.modOTError.AddFilterException(sExceptionTypeName)
	End Sub
	
	Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        CallaRo.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
	End Sub
	
End Module
