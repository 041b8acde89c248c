Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overloads Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)

        ' Error logging setup is handed to the shared CallaRo error module unchanged.
        CallaRo.modOTError.InitError(sPath, sLogFile)

    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Fixed number reported as this library's ID; nothing computes it.
            Return 268
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return PROJECT_NAME
        End Get
    End Property

End Class
