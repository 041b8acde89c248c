''' <summary>
''' Identifies this library to its host through the CLibraryBase overrides, giving ID 229, the name
''' "TLB Systems 3" and the menu category "TLB", and routes error-log setup to modOTError.InitError.
''' </summary>
Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        Call CallaRo.modOTError.InitError(sPath, sLogFile)
    End Sub
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 229
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "TLB Systems 3"
        End Get
    End Property
    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "TLB"
        End Get
    End Property
End Class
