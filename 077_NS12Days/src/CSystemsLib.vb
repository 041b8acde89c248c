' Identifies this library to the host with ID 0 and display name "12 Days", and passes the given
' path and log file name to modOTError.InitError for error logging.
Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase


    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "12 Days"
        End Get
    End Property
End Class
