' Written for this project from its callers (CTokenize, CBaronizer, CStatementCall, modTokens):
' the expression node for a function call, Name(arg, arg ...). A call with an empty name is the
' argument list of a Case line, and is written as its arguments alone.
Friend Class CExprFunctionCall
    Inherits CExprBase

    Private msFunctionName As String
    Private maoParameters() As CExprBase

    Public Sub New(sFunctionName As String, aoParameters() As CExprBase)

        msFunctionName = sFunctionName
        maoParameters = aoParameters

    End Sub

    Public Overrides Function ToString() As String

        Return "CExprFunctionCall: " + GenerateCode()

    End Function

    Public Overrides Function GenerateCode( _
        nIndent As Integer, _
        ByRef anSourceLineNumbers() As Integer) As String

        Dim asParameters(maoParameters.Length - 1) As String

        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        For i As Integer = 0 To maoParameters.Length - 1
            asParameters(i) = maoParameters(i).GenerateCode
        Next
        If msFunctionName.Length = 0 Then
            Return String.Join(", ", asParameters)
        End If
        Return msFunctionName + "(" + String.Join(", ", asParameters) + ")"

    End Function

    Public Overrides Function Clone() As CExprBase

        Dim aoParameters(maoParameters.Length - 1) As CExprBase
        For i As Integer = 0 To maoParameters.Length - 1
            aoParameters(i) = maoParameters(i).Clone
        Next
        Dim oExpr As CExprBase = New CExprFunctionCall(msFunctionName, aoParameters)
        InternalClone(oExpr)
        Return oExpr

    End Function

    ' Expression components: the arguments, in order
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return maoParameters
        End Get
        Set(value As CExprBase())
            maoParameters = value
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExpr As CExprBase() = {}
            For i As Integer = 0 To maoParameters.Length - 1
                CExprBase.AddExpressions(aoExpr, maoParameters(i))
                CExprBase.AddExpressions(aoExpr, maoParameters(i).Expressions)
            Next
            Return aoExpr
        End Get
    End Property

    Public Property FunctionName() As String
        Get
            Return msFunctionName
        End Get
        Set(value As String)
            msFunctionName = value
        End Set
    End Property

    Public ReadOnly Property NumParameters() As Integer
        Get
            Return maoParameters.Length
        End Get
    End Property

End Class
