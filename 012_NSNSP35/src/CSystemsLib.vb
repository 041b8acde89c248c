' Describes the library to the host as proprietary and named NSP-35, and passes error-log setup to
' modOTError.
Imports CallaRo

Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property Proprietary As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            ' The same ID is passed to InitializeDescription by the system and the simulation
            ' method.
            Return 225
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "NSP-35"
        End Get
    End Property
End Class
