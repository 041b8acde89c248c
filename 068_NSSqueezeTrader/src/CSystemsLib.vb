' Registers the library with the host: error logging is set up through modOTError, and the library
' reports a fixed ID of 270 and the short project name from modMain.
Option Strict On
Option Explicit On

Public Class CSystemsLib
	Inherits CallaRo.CLibraryBase

	Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
		CallaRo.modOTError.InitError(sPath, sLogFile)
	End Sub

	Public Overrides ReadOnly Property LibraryID() As Integer
		Get
			Return 270
		End Get
	End Property

	Public Overrides ReadOnly Property Name() As String
		Get
			Return modMain.PROJECT_NAME_SHORT
		End Get
	End Property

End Class
