Imports CallaRo
Public Class CSystemsLib
	Inherits CLibraryBase

	''' <summary>
	''' Reported through LibraryID. As a public constant, any code that references it compiles the
	''' value in.
	''' </summary>
	Public Const gnLibraryID As Integer = 253

	''' <summary>
	''' Initialize error file
	''' </summary>
	Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)

		' Log setup is delegated to the shared error module.
		Call modOTError.InitError(sPath, sLogFile)

	End Sub

	''' <summary>
	''' define the library ID
	''' </summary>
	Public Overrides ReadOnly Property LibraryID() As Integer
		Get
			LibraryID = gnLibraryID
		End Get
	End Property

	''' <summary>
	''' define the name of the library supplied
	''' </summary>
	Public Overrides ReadOnly Property Name() As String
		Get
			Name = "Advanced Cycle Trader 2"
		End Get
	End Property

	''' <summary>
	''' supplies the menu category for the NS library.
	''' </summary>
	''' <remarks>All libraries supplied will be under this category in the "Add Menu"</remarks>
	Public Overrides ReadOnly Property MenuCategory() As String
		Get
			' Differs from Name. All systems of this library are listed under this category.
			MenuCategory = "Advanced Cycle Trader"
		End Get
	End Property

End Class
