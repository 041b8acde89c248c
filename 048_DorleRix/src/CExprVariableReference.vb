' Written for this project from its callers (CTokenize, CBaronizer, modTokens): the expression
' node for a script variable, on the pattern of CExprLiteral.
Friend Class CExprVariableReference
    Inherits CExprBase

    Private msVariableName As String

    Public Sub New(sVariableName As String)

        msVariableName = sVariableName

    End Sub

    Public Overrides Function ToString() As String

        Return "CExprVariableReference: " + GenerateCode()

    End Function

    Public Overrides Function GenerateCode( _
        nIndent As Integer, _
        ByRef anSourceLineNumbers() As Integer) As String

        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        Return msVariableName

    End Function

    Public Overrides Function Clone() As CExprBase

        Dim oExpr As CExprBase = New CExprVariableReference(msVariableName)
        InternalClone(oExpr)
        Return oExpr

    End Function

    ' Expression components: none
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {}
        End Get
        Set(value As CExprBase())
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Return {}
        End Get
    End Property

    Public ReadOnly Property VariableName() As String
        Get
            Return msVariableName
        End Get
    End Property

End Class
