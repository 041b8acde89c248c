' Registers this library with the framework under the fixed ID 200 and the name "Volume Systems",
' and routes error setup to modOTError.
Imports CallaRo

Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Sub New()

    End Sub

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)

        ' Passes the path and log file straight to the module's InitError.
        Call modOTError.InitError(sPath, sLogFile)

    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 200
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Volume Systems"
        End Get
    End Property

End Class
