''' <summary>
''' This object stores API calls for the main systems code
''' </summary>
Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    ''' <value>Unique ID for this library.</value>
    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            ' The value is a literal, so the library ID is the same on every call.
            LibraryID = 211
        End Get
    End Property

    ''' <value>Displayed Name of Library</value>
    Public Overrides ReadOnly Property Name As String
        Get
            Name = "Chart Pattern Systems 2.0"
        End Get
    End Property

    ''' <value>Category in the Systems Menu</value>
    Public Overrides ReadOnly Property MenuCategory As String
        Get
            ' The short label is used instead of the full library name.
            MenuCategory = "CPS"
        End Get
    End Property

End Class
