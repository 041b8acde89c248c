Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase

Public Overrides Sub InitError(sPath As String, sLogFile As String)
    ' Error logging is passed to the shared CallaRo routine with the host's path and log file.
    Call CallaRo.InitError(sPath, sLogFile)
End Sub

Public Overrides ReadOnly Property LibraryID As Integer
    Get
        Return 275
    End Get
End Property

Public Overrides ReadOnly Property Name As String
    Get
        Return "iZones"
    End Get
End Property
End Class
