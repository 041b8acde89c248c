' Identifies the library to its host through a fixed ID of 258, a display name and a menu
' category. All three are constants, so every instance reports the same identity.
Option Strict On
Option Explicit On

Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Const gnLibraryID As Integer = 258

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes error-log setup to modOTError with the given path and log file.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return gnLibraryID
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Money Zone 3"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "Money Zone"
        End Get
    End Property

End Class
