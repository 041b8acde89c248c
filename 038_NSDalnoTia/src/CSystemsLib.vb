' Registers the DalnoTia library with the host: it reports ID 218, which the systems and
' indicators here pass to InitializeDescription, and it forwards error-log setup to modOTError.
Option Strict Off
Option Explicit On

Imports CallaRo.modOTError
Imports CallaRo

Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub


    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            LibraryID = 218
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Name = "DalnoTia"
        End Get
    End Property
End Class
