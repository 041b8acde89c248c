' Registers the RTM7 library with the host through CLibraryBase overrides. These give a fixed
' library ID of 242 and the name RTM7, and pass error-log setup on to modOTError.InitError.
Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase

#Region "Library Items: Library ID"

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 242
        End Get
    End Property

#End Region

#Region "Library Items: Initialize Error Logging"

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        Call modOTError.InitError(sPath, sLogFile)
    End Sub

#End Region

#Region "Properties: Library Name"

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "RTM7"
        End Get
    End Property

#End Region

End Class
