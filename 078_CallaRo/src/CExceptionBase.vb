''' <summary>
''' Base exception that carries an integer error code next to the message. Constructors without a
''' code store ERROR_CODE_BASE, and those with a code store the given one. The shared
''' GetInnerException follows the InnerException chain recursively and returns the innermost
''' exception, or the argument itself when it has none.
''' </summary>
Public MustInherit Class CExceptionBase
    Inherits ApplicationException

    ' Error Code Base
    Public Const ERROR_CODE_BASE As Integer = &H80042710

    ' Private variables
    Private mnErrorCode As Integer

    ' Constructors
    Public Sub New(ByVal sMessage As String)
        MyBase.New(sMessage)
        mnErrorCode = ERROR_CODE_BASE
    End Sub
    Public Sub New(ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
        mnErrorCode = ERROR_CODE_BASE
    End Sub
    Public Sub New(ByVal nErrorCode As Integer, ByVal sMessage As String)
        ' Only this overload puts the code into the message text: code 5 with "Failed" gives
        ' "Failed (5)". The four-argument overload keeps the message exactly as passed.
        MyBase.New(String.Format("{0} ({1})", sMessage, nErrorCode))
        mnErrorCode = nErrorCode
    End Sub
    Public Sub New(ByVal nErrorCode As Integer, ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
        mnErrorCode = nErrorCode
    End Sub

    ' Properties
    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return mnErrorCode
        End Get
    End Property

    ' Public Functions
    Public Shared Function GetInnerException(ByVal e As Exception) As Exception
        If e.InnerException Is Nothing Then
            Return e
        Else
            Return GetInnerException(e.InnerException)
        End If
    End Function
End Class
