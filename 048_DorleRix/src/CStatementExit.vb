''' <summary>
''' Represents an Exit statement for a Do, For, Select or While block, holding only the kind fixed
''' at construction. GenerateCode turns that kind into one indented line and records one source line
''' number. Clone rebuilds the statement with the same kind. Exit carries no expressions, so both
''' expression lists come back empty and assignments to TopExpressions are ignored.
''' </summary>
Friend Class CStatementExit
    Inherits CStatementBase

    ''' <summary>
    ''' Each value maps to the matching Exit keyword in the generated code.
    ''' </summary>
    Friend Enum enuExitType
        enuExitDo
        enuExitFor
        enuExitSelect
        enuExitWhile
    End Enum

    Private mnExitType As enuExitType
    Public Sub New(nExitType As enuExitType)
        mnExitType = nExitType
    End Sub

    Public Overrides Function GenerateCode( _
        nIndent As Integer, _
        ByRef anSourceLineNumbers() As Integer) As String

        ' One output line means one source line number, stored as the single entry of the resized
        ' array.
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        ' Each branch puts a space between the keyword and Comment, so an enuExitFor value yields
        ' the indentation followed by "Exit For " and then the comment.
        Select Case mnExitType
            Case enuExitType.enuExitDo
                Return GetIndentation(nIndent) + "Exit " + "Do" + " " + Comment + vbCrLf
            Case enuExitType.enuExitFor
                Return GetIndentation(nIndent) + "Exit " + "For" + " " + Comment + vbCrLf
            Case enuExitType.enuExitSelect
                Return GetIndentation(nIndent) + "Exit " + "Select" + " " + Comment + vbCrLf
            Case enuExitType.enuExitWhile
                Return GetIndentation(nIndent) + "Exit " + "While" + " " + Comment + vbCrLf
        End Select
        ' Reached only for a value outside the enum; the text that gets emitted will not compile.
        Return GetIndentation(nIndent) + "Exit " + "Unknown exit type " + Comment + vbCrLf

    End Function

    Public Overrides Function Clone() As CExprBase

        Dim oClone As CStatementBase = New CStatementExit(mnExitType)
        InternalClone(oClone)
        Return oClone

    End Function

    Public Overrides Property TopExpressions() As CExprBase()
        Get
            ' The setter discards any array it is given, so replacing top expressions leaves this
            ' statement unchanged.
            Return {}
        End Get
        Set(aoExprNew As CExprBase())
            ' Expression components are read-only
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Return {}
        End Get
    End Property

End Class
