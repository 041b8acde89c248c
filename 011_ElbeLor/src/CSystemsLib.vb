' Describes a systems library to its base class through fixed read-only values for ID, name and
' menu category, and hands error-log setup to a shared error module.
Imports CallaRo

Public Class CSystemsLib
    Inherits CLibraryBase

    ''' <summary>
    ''' The constructor sets no state, because every identifying value comes from the overridden
    ''' properties below.
    ''' </summary>
    Public Sub New()
    End Sub


    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub


    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 209
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "TLB Systems 2"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "TLB"
        End Get
    End Property
End Class
