' Exposes the systems library to COM, forwards error setup, error-state queries and filter
' exceptions to modOTError, raises a test error through Err, and reports the library's ID and name
' to the base class.
Imports CallaRo

''' <summary>
''' ComClass takes the class ID and the interface ID that COM clients see.
''' </summary>
<ComClass("C8248504-0C5E-4188-989A-CEC98BCF0D24", "50459FE6-0523-490F-9D15-21B7BEE896CF")>
Public Class CSystemsLib
    Inherits CLibraryBase
#Region " Implements  "

#End Region

#Region " Public Methods and Functions "

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        modOTError.InitError(sPath, sLogFileName)
    End Sub

    Public Function ErrorOccurred() As Boolean
        ErrorOccurred = modOTError.ErrorOccurred()
    End Function

    Public Sub ResetError()
        modOTError.ResetError()
    End Sub

    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        ' Raises error number -1 when bErrorHasBeenSolved is True and -2 otherwise.
        Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CSystemsLib.TestErrorHandling", "Testing error handling")
    End Sub
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        modOTError.AddFilterException(sExceptionTypeName)
    End Sub

    ''' <summary>
    ''' Overload that also passes an error number along with the exception type name.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub

#End Region

#Region " Standard Properties and Functions "

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Fabrikam's Systems Library"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return ""
        End Get
    End Property

#End Region

End Class
