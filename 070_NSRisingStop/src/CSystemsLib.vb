' Registers the library with the CallaRo host: error logging goes to the shared modOTError routine
' with the given path and log file, and the library reports ID 0 and the name "Rising Stop".
Option Strict On
Option Explicit On

Imports CallaRo
Imports NSRisingStop.CRisingStop

Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, sLogFile As String)
        CallaRo.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Rising Stop"
        End Get
    End Property
End Class
