' Describes this library to the host: a fixed ID of 281, its name and menu category, with
' error-log setup passed to modOTError.InitError.
Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Const gnLibraryID As Integer = 281

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        Call modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            LibraryID = gnLibraryID
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Intrinsic Trend 2"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            MenuCategory = "Intrinsic Trend"
        End Get
    End Property

End Class
