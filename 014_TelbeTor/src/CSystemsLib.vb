' Identifies this library to the host with ID 203 and the name Darvas Box, and passes error-log
' setup on to modOTError.
Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase



    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        Call modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 203
        End Get
    End Property


    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Darvas Box"
        End Get

    End Property

End Class
