Friend Class CStatementEmpty
    Inherits CStatementLiteral

    Public Sub New()

        MyBase.New("")

    End Sub

    ''' <summary>
    ''' Emits only the comment, with no indentation, followed by a line break, and reports one line-number
    ''' entry.
    ''' </summary>
    Public Overrides Function GenerateCode( _
        nIndent As Integer, _
        ByRef anSourceLineNumbers() As Integer) As String

        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        Return Comment & vbCrLf

    End Function

    Public Overrides Function Clone() As CExprBase

        Dim oClone As CStatementBase = New CStatementEmpty
        InternalClone(oClone)
        Return oClone

    End Function

End Class
