''' <summary>
''' Library descriptor reporting a fixed ID and the display name Welvovex KST.
''' </summary>
Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Passes the path and log file straight to the shared error module.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        CallaRo.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            'DO NOT MODIFY THIS ID VALUE.
            Return 204
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sName As String
            sName = "Welvovex KST"
            'INSERT SHORT LIBRARY NAME HERE (This is the library name the user will see.)
            Return sName
        End Get
    End Property

End Class
