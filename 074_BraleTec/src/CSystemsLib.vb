Imports CallaRo
Public Class CSystemsLib
  Inherits CLibraryBase
  ' definition of the ID values for each library object
  Public Const gnLibraryID As Integer = 257 '*#ID: CSystemsLib

  Public Sub New()
    MyBase.New()
  End Sub

  Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
    '*#BEGIN SECTION  DO NOT EDIT BELOW THIS LINE for InitError
    modOTError.InitError(sPath, sLogFile)
    '*#ENDSECTION END SECTION - please do not change or delete this line
  End Sub

  Public Overrides ReadOnly Property LibraryID() As Integer
    Get
      LibraryID = gnLibraryID
    End Get
  End Property

  Public Overrides ReadOnly Property Name() As String
    Get
      Name = "ZenreFen"
    End Get
  End Property

End Class
