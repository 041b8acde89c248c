' Registers this library with the host through CLibraryBase overrides: it reports library ID 0 and
' the display name "Trend Break Rule", and hands error-log setup to modOTError.
Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase
    '==============================================================================
    'NOTE: No code is required in this class
    '==============================================================================

    Public Overrides ReadOnly Property LibraryID() As Integer
        '==============================================================================
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Passes the log folder and file name unchanged to modOTError.InitError, which sets up error
    ''' logging for this library.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        '==============================================================================
        Call modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        '==============================================================================
        Get
            Name = "Trend Break Rule"
        End Get
    End Property


End Class
