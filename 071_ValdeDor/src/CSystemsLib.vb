' Describes this library to the host through a fixed ID, display name and menu category. It hands
' error-log setup arguments unchanged to modOTError.InitError.
Imports CallaRo

Public Class CSystemsLib : Inherits CLibraryBase

    Public Sub New()

    End Sub

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        Call modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 214
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "ARM Support Systems and Indicators"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "ARM"
        End Get
    End Property
End Class
