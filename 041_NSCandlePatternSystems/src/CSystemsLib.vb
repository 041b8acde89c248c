Imports CallaRo

''' <summary>
''' CSystemsLib implements the functions required to define the library
''' </summary>
Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 208
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Candle Pattern Systems"
        End Get
    End Property

    ''' <summary>
    ''' "CPS" matches the "CPS:" prefix in each system's display name.
    ''' </summary>
    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "CPS"
        End Get
    End Property

End Class
