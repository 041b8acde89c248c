' Identifies this library to the host as ID 235, named "Money Zone 2" under the "Money Zone" menu,
' and hands error setup to modOTError.
Imports CallaRo

Public Class CSystemsLib : Inherits CLibraryBase

	Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)

		modOTError.InitError(sPath, sLogFile)
	End Sub

	Public Overrides ReadOnly Property LibraryID() As Integer
		Get
			LibraryID = 235
		End Get
	End Property

	Public Overrides ReadOnly Property Name() As String
		Get
			Name = "Money Zone 2"
		End Get
	End Property

	Public Overrides ReadOnly Property MenuCategory() As String
		Get
			MenuCategory = "Money Zone"
		End Get
	End Property


End Class
