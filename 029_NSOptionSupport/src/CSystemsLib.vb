' Presents this module to the host as a library with ID 0 and the name "Option Module". It hands
' error-log setup to modOTError.
Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Option Module"
        End Get
    End Property
End Class
