' Overrides the CLibraryBase members for this library: InitError passes the path and log file on
' to modOTError, and LibraryID and Name return fixed values.
Imports CallaRo

Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

#Region " CLibraryBase Members "

    Public Overrides Sub InitError( _
    ByVal sPath As String, _
    ByVal sLogFile As String)

        modOTError.InitError(sPath, sLogFile)

    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            LibraryID = 274
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "X-Suite"
        End Get
    End Property

#End Region

End Class
