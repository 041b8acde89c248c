' Gives COM callers a single entry point to the reporting library. The constructor registers each
' new instance in the global goReportingEngineLib, and Initialize starts goSecurity. The error
' calls pass straight to modOTError. GenerateVoteLineReportDB only raises the
' GenerateVotingLineReportDB event, so the report is produced by whichever handler subscribes.
Option Strict Off
Option Explicit On
Imports CallaRo

<ComClass("F9267B5F-A72F-4AC8-A96A-2602E2FB969E", "02B582E6-76B5-40F0-A381-94B98A55913A", "4E8B4D94-D47F-4E65-A97B-6558455A6712")>
Public Class CReportingEngineLib
	Public Event GenerateVotingLineReportDB(ByVal sSymbol As String, ByVal nReportType As CallaRo.enuReportTypes, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short)
	
	Public Sub New()
		MyBase.New()
		'Tell the global app variable which version of the Business Logic is being used..
		goReportingEngineLib = Me
	End Sub
	
	Public Sub Initialize()
		goSecurity.Initialize()
	End Sub
	
	''' <summary>
	''' Unlike Initialize, this skips the call when goSecurity has not been set.
	''' </summary>
	Public Sub ReInitialize()
		If Not (goSecurity Is Nothing) Then
			goSecurity.Initialize()
		End If
	End Sub
	
	Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
		CallaRo.modOTError.InitError(sPath, sLogFileName)
	End Sub
	
	Public Function ErrorOccurred() As Boolean
		ErrorOccurred = CallaRo.modOTError.ErrorOccurred()
	End Function
	
	Public Sub ResetError()
		CallaRo.modOTError.ResetError()
	End Sub
	
	Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
		' The error number is -1 when the error is flagged as solved and -2 when it is not, so
		' handlers can tell the two cases apart.
		Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CReportingEngineLib.TestErrorHandling", "Testing error handling")
	End Sub
	
	Public Sub AddFilterException(ByVal sExceptionTypeName As String)
		CallaRo.modOTError.AddFilterException(sExceptionTypeName)
	End Sub
	
	Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
		CallaRo.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
	End Sub
	
	Public Sub GenerateVoteLineReportDB(ByVal sSymbol As String, ByVal nReportType As enuReportTypes, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
		RaiseEvent GenerateVotingLineReportDB(sSymbol, nReportType, nPeriodicity, nCompression)
	End Sub
End Class
