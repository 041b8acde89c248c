' Identifies this strategy library to the host as library 223, named RT Futures Strategy Suite,
' and hands error-log setup to CallaRo.modOTError.
Option Explicit On
Option Strict On

Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Const gnLibraryID As Integer = 223

#Region " CSystemsLib (Public Methods) "

    ''' <summary>
    ''' Forwards the path and log file name unchanged.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        CallaRo.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return gnLibraryID
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "RT Futures Strategy Suite"
        End Get
    End Property

#End Region


End Class
