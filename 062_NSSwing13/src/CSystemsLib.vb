' Identifies this library to the host with ID 245 and the name Swing-13, and passes error-log
' setup to modOTError.
Option Strict On
Option Explicit On 

Imports CallaRo

Public Class CSystemsLib : Inherits CLibraryBase

	Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)

		Call modOTError.InitError(sPath, sLogFile)

	End Sub

	Public Overrides ReadOnly Property LibraryID() As Integer
		Get
			Return 245
		End Get
	End Property

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "Swing-13"
		End Get
	End Property

End Class
