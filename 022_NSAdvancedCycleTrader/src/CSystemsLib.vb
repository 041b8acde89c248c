Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Value returned by LibraryID.
    ''' </summary>
    Public Const gnLibraryID As Integer = 239

    ''' <summary>
    ''' Hands error setup to the CallaRo error module with the given path and log file.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        CallaRo.modOTError.InitError(sPath, sLogFile)
    End Sub
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return gnLibraryID
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Advanced Cycle Trader"
        End Get
    End Property

End Class
