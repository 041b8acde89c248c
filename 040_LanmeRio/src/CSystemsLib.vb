Option Explicit On
Imports CallaRo

#Region "Imports"

#End Region

''' <summary>
''' The Library (DLL) that contains all the indicators and stops
''' assigned to the Guppy System.
''' </summary>
Public Class CSystemsLib
    Inherits CLibraryBase

    ''' <summary>
    ''' Error logging for this library goes to modOTError, using the path and log file name given by
    ''' the caller.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Fixed library number, returned as is on every call.
            LibraryID = 232
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Guppy"
        End Get
    End Property

End Class
