' Describes this library to its host by a fixed ID and name, and routes error setup.
Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Passes both arguments unchanged to the shared error module.
        Call modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 284
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Debit Magic Suite"
        End Get
    End Property
End Class
