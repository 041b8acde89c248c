Option Strict On
Option Explicit On

Imports System
Imports CallaRo

''' <summary>
''' Signals Library for ATM Group Rotation systems (GR-1, GR-2, GR-3)
''' </summary>
Public Class CSystemsLib
    Inherits CLibraryBase
    
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Setup is passed straight to the shared error module; this class keeps no logging state
        ' of its own.
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 286
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "ATM Group Rotation"
        End Get
    End Property
End Class
