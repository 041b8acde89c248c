' Written for this project: the library class that no file held, in the pattern of the NSP
' libraries beside it (012's NSP-35, 047's NSP-41): the ID 220 that every NSP33 system passes to
' InitializeDescription, and its error log handed to modOTError.
Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Overrides Sub InitError(sPath As String, sLogFile As String)
        Call CallaRo.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property Proprietary As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 220
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "NSP-33"
        End Get
    End Property

End Class
