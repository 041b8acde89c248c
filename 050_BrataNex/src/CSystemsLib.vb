''' <summary>
''' Identifies this systems library to the host by the fixed ID 222 and a display name, and passes
''' error setup to CallaRo.modOTError.InitError with the given path and log file.
''' </summary>
Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Const gnLibraryID As Integer = 222

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        Call CallaRo.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return CSystemsLib.gnLibraryID
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "RT Stocks Strategy Suite"
        End Get
    End Property
End Class
