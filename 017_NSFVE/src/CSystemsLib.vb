' Gives the host this library's identity: error-log setup is handed to modOTError, and the ID and
' name are fixed values.
Option Strict On
Option Explicit On
Option Infer Off

Imports CallaRo

Public Class CSystemsLib
	Inherits CLibraryBase


Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
		   ' The log path and file name pass through unchanged.
		   modOTError.InitError(sPath, sLogFile)
		End Sub

	Overrides ReadOnly Property LibraryID() As Integer
		Get
			Return 0
		End Get
	End Property

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "Finite Volume Element"
		End Get
	End Property

	End Class
