' Identifies this library to the CLibraryBase framework with a constant ID base (254) and name,
' and passes error-log setup on to CallaRo's error module.
Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Sub New()


    End Sub


    Public Overrides Sub InitError(sPath As String, sLogFile As String)
        ' The override stores nothing itself, so all error-log state lives in modOTError.
        CallaRo.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 254 ' the base number for IDs of class in this dll
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "RS1"
        End Get
    End Property

End Class
