Imports CallaRo.enuSystems
Imports CallaRo.GardaRixHandler

''' <summary>
''' Library entry for the RTX-3 systems in this namespace.
''' </summary>
Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)

        ' Error-log setup is passed to the shared CallaRo handler with sPath and sLogFile
        ' unchanged.
        CallaRo.modOTError.InitError(sPath, sLogFile)

    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' This is a fixed value returned on every call.
            LibraryID = 252
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "RTX-3"
        End Get
    End Property
End Class
