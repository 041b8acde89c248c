Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    ''' <summary>
    ''' Error logging is handed to the shared error module with the given path and log file.
    ''' </summary>
    Public Overrides Sub InitError(sPath As String, sLogFile As String)
        Call CallaRo.modOTError.InitError(sPath, sLogFile)
    End Sub 'InitError

    Public Overrides ReadOnly Property Proprietary As Boolean
        Get
            Return True
        End Get
    End Property

    'MANDATORY: Append the system name here, ABSOLUTELY DO NOT USE MULTI-TERM CONSTRUCTS
    ' also keep in mind all systems in the same group must have the same ID
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' This must equal the 230 passed to InitializeDescription in CNSP41System.
            Return 230
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "NSP-41"
        End Get
    End Property

End Class
