''' <summary>
''' A leaf expression whose constant text is emitted verbatim. Since it has no children, the
''' recursive walks through TopExpressions end here.
''' </summary>
Friend Class CExprLiteral
    Inherits CExprBase

    Private msConstant As String

    Public Sub New(sConstant As String)

        msConstant = sConstant

    End Sub

    Public Overrides Function ToString() As String

        Return "CExprLiteral: " + GenerateCode()

    End Function

    Public Overrides Function GenerateCode( _
        nIndent As Integer, _
        ByRef anSourceLineNumbers() As Integer) As String

        ' Reports exactly one entry, this node's own line number, however many line breaks the
        ' constant contains.
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        Return msConstant

    End Function

    Public Overrides Function Clone() As CExprBase

        Dim oExpr As CExprBase = New CExprLiteral(msConstant)
        InternalClone(oExpr)
        Return oExpr

    End Function

    ' Expression components: none
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            ' Both the getter and Expressions return a new empty array. The setter ignores its
            ' value.
            Return {}
        End Get
        Set(value As CExprBase())
            ' No parameters
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Return {}
        End Get
    End Property

    Public ReadOnly Property LiteralData() As String
        Get
            Return msConstant
        End Get
    End Property

End Class
