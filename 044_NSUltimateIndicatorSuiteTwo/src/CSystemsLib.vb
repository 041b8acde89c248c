' Identifies this library to the host through a fixed ID, a display name and a menu category, and
' hands error-log setup to modOTError.
Imports CallaRo

''' <summary>
''' Class that defines the library
''' </summary>
''' <remarks></remarks>
Public Class CSystemsLib
    Inherits CLibraryBase

    ' Library ID
    Public Const gnLibraryID As Integer = 282

#Region " InitError "
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Passes the path and the log file name on unchanged.
        modOTError.InitError(sPath, sLogFile)
    End Sub
#End Region

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Returns the constant 282.
            Return gnLibraryID
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Ultimate Indicator Suite 2"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "Ultimate Indicator Suite"
        End Get
    End Property

End Class
