' Registers this module with the host library base: it reports the fixed library ID 250 and a
' display name, and forwards error-log setup to modOTError.
Option Strict On
Option Explicit On

Imports CallaRo


Public Class CSystemsLib
    Inherits CLibraryBase

    Public Const gnLibraryID As Integer = 250


    Public Sub New()
        'do nothing
    End Sub

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            LibraryID = gnLibraryID
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Ichimoku Cloud Module"
        End Get
    End Property


End Class
