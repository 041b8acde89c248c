''' <summary>
''' An assignment statement with two child expressions. It emits "left = right" on one line followed
''' by the trailing comment. Its children are exposed in the fixed order left, right, which both the
''' TopExpressions setter and Expressions depend on.
''' </summary>
Friend Class CStatementAssignment
    Inherits CStatementBase

    Private moExprLeft As CExprBase
    Private moExprRight As CExprBase

    Public Sub New( _
        oExprLeft As CExprBase, _
        oExprRight As CExprBase)

        moExprLeft = oExprLeft
        moExprRight = oExprRight
    End Sub

    Public Overrides Function Clone() As CExprBase
        ' Both sides are cloned, so the copy shares no expression nodes with the original.
        Dim oClone As CStatementBase = New CStatementAssignment(moExprLeft.Clone, moExprRight.Clone)
        InternalClone(oClone)
        Return oClone
    End Function

    Public Overrides Function GenerateCode( _
        nIndent As Integer, _
        ByRef anSourceLineNumbers() As Integer) As String

        ' Always reports one entry, this statement's own line number. Both sides use the
        ' parameterless GenerateCode, so their own line numbers are dropped.
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        Return GetIndentation(nIndent) + _
            moExprLeft.GenerateCode + " = " + moExprRight.GenerateCode + Comment + vbCrLf

    End Function

    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {moExprLeft, moExprRight}
        End Get
        Set(aoExprsNew As CExprBase())
            ' Index 0 is the left side and index 1 the right side, matching the getter. The array
            ' needs at least two elements.
            moExprLeft = aoExprsNew(0)
            moExprRight = aoExprsNew(1)
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExpr As CExprBase()
            aoExpr = {}
            ' Pre-order flattening: the left side, its descendants, then the right side and its
            ' descendants.
            CExprBase.AddExpressions(aoExpr, moExprLeft)
            CExprBase.AddExpressions(aoExpr, moExprLeft.Expressions)
            CExprBase.AddExpressions(aoExpr, moExprRight)
            CExprBase.AddExpressions(aoExpr, moExprRight.Expressions)
            Return aoExpr
        End Get
    End Property

    Public Property LeftExpression As CExprBase
        Get
            Return moExprLeft
        End Get
        Set(value As CExprBase)
            moExprLeft = value
        End Set
    End Property

    Public Property RightExpression As CExprBase
        Get
            Return moExprRight
        End Get
        Set(value As CExprBase)
            moExprRight = value
        End Set
    End Property

End Class
