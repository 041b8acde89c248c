' Describes this library to its host: error-log setup goes to modOTError.InitError, and the ID and
' name are fixed values.
Imports CallaRo
Public Class CSystemsLib : Inherits CLibraryBase

  'Initialization
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 287
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get
            Return PROJECT_NAME
        End Get
    End Property
End Class 'CSystemsLib
