Option Strict On
Option Explicit On

Imports CallaRo

''' <summary>
''' Library entry point that gives the host the fixed ID and display name for the CTX-1 strategy and
''' stop.
''' </summary>
Public Class CSystemsLib
    Inherits CLibraryBase

#Region " Interfaces "
    ''' <summary>
    ''' Initialize error manager
    ''' </summary>
    ''' <param name="sPath">Path for error file</param><param name="sLogFile">Name of the log file</param>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Error logging is passed straight to the shared CallaRo error module.
        Call CallaRo.modOTError.InitError(sPath, sLogFile)
    End Sub

    ''' <summary>
    ''' Return library ID
    ''' </summary>
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Constant ID, the same for every instance.
            Return 259
        End Get
    End Property

    ''' <summary>
    ''' Return Library Name
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "CTX-1"
        End Get
    End Property
#End Region

End Class
