' Exception type whose constructors pass their arguments straight to CExceptionBase, adding no
' state of its own; one overload builds the message with String.Format.
Imports System
Imports CallaRo

Public Class CException
    Inherits CExceptionBase

#Region "Constructors"

    Public Sub New(ByVal sMessage As String)
        MyBase.New(sMessage)
    End Sub


    Public Sub New(ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
    End Sub

    ''' <summary>The message made from a format and its arguments (082's custom groups)</summary>
    Public Sub New(ByVal sFormat As String, ByVal ParamArray aoArgs() As Object)
        ' A placeholder index beyond aoArgs makes String.Format throw FormatException before the
        ' base constructor runs.
        MyBase.New(String.Format(sFormat, aoArgs))
    End Sub

    Public Sub New(nErrorCode As Integer, sMessage As String)
        MyBase.New(nErrorCode, sMessage)
    End Sub

    Public Sub New(nErrorCode As Integer, sMessage As String, oInnerException As Exception)
        MyBase.New(nErrorCode, sMessage, oInnerException)
    End Sub


#End Region

End Class
