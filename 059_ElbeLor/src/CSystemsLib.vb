' Identifies this library to the host through CLibraryBase overrides: fixed ID 207, display name
' "TLB Systems" and menu category "TLB". Error-log setup is delegated to modOTError.
Option Strict Off
Option Explicit On

Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            LibraryID = 207
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "TLB Systems"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "TLB"
        End Get
    End Property

End Class
