''' <summary>
''' A call statement wrapping one function-call expression and emitted as a single "Call" line.
''' </summary>
Friend Class CStatementCall
    Inherits CStatementBase

    ''' <summary>
    ''' The one wrapped call. Code generation, cloning and the name and parameter properties all
    ''' read this field, and the TopExpressions setter replaces it.
    ''' </summary>
    Private moExpr As CExprFunctionCall

    Public Sub New(oExpr As CExprFunctionCall)
        moExpr = oExpr
    End Sub

    Public Overrides Function GenerateCode( _
        nIndent As Integer, _
        ByRef anSourceLineNumbers() As Integer) As String

        ' The array is resized to a single entry because the statement emits one output line, and
        ' that entry records this statement's source line.
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        ' Comment is appended straight after the call text with no separating space, unlike
        ' CStatementExit, which inserts one.
        Return _
            GetIndentation(nIndent) + _
            "Call " + moExpr.GenerateCode + Comment + vbCrLf

    End Function

    Public Overrides Function Clone() As CExprBase

        ' The copy is built around a clone of the wrapped expression rather than the same
        ' instance, then handed to InternalClone before being returned.
        Dim oClone As CStatementBase = New CStatementCall(moExpr.Clone)
        InternalClone(oClone)
        Return oClone

    End Function

    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {moExpr}
        End Get
        Set(aoExprNew As CExprBase())
            ' Only the first element is read, so an empty array throws, and that element has to be
            ' a CExprFunctionCall for the assignment to succeed.
            moExpr = aoExprNew(0)
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExpr As CExprBase()
            aoExpr = {}
            ' The call expression itself comes first, followed by everything its own Expressions
            ' property returns.
            CExprBase.AddExpressions(aoExpr, moExpr)
            CExprBase.AddExpressions(aoExpr, moExpr.Expressions)
            Return aoExpr
        End Get
    End Property

    Public Property FunctionName() As String
        Get
            Return moExpr.FunctionName
        End Get
        Set(psName As String)
            ' Renames the wrapped expression itself, so every reference to that expression sees
            ' the new name.
            moExpr.FunctionName = psName
        End Set
    End Property

    Public ReadOnly Property NumParameters() As Integer
        Get
            Return moExpr.NumParameters
        End Get
    End Property

End Class
