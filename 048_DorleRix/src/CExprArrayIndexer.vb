' Written for this project from its callers (CBaronizer, modTokens): the expression node for an
' element of an array, Array(Index). TopExpressions holds the array first, then the index.
Friend Class CExprArrayIndexer
    Inherits CExprBase

    Private moArray As CExprBase
    Private moIndex As CExprBase

    Public Sub New(oArray As CExprBase, oIndex As CExprBase)

        moArray = oArray
        moIndex = oIndex

    End Sub

    Public Overrides Function ToString() As String

        Return "CExprArrayIndexer: " + GenerateCode()

    End Function

    Public Overrides Function GenerateCode( _
        nIndent As Integer, _
        ByRef anSourceLineNumbers() As Integer) As String

        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        Return moArray.GenerateCode + "(" + moIndex.GenerateCode + ")"

    End Function

    Public Overrides Function Clone() As CExprBase

        Dim oExpr As CExprBase = New CExprArrayIndexer(moArray.Clone, moIndex.Clone)
        InternalClone(oExpr)
        Return oExpr

    End Function

    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {moArray, moIndex}
        End Get
        Set(value As CExprBase())
            moArray = value(0)
            moIndex = value(1)
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExpr As CExprBase() = {}
            CExprBase.AddExpressions(aoExpr, moArray)
            CExprBase.AddExpressions(aoExpr, moArray.Expressions)
            CExprBase.AddExpressions(aoExpr, moIndex)
            CExprBase.AddExpressions(aoExpr, moIndex.Expressions)
            Return aoExpr
        End Get
    End Property

    ''' <summary>
    ''' True when the index reads the variable Bar, as in x(Bar) or x(Bar - 1): the element of a
    ''' series at the current bar.
    ''' </summary>
    Public ReadOnly Property IsBarExpression() As Boolean
        Get
            Return ReadsBar(moIndex)
        End Get
    End Property

    Private Shared Function ReadsBar(oExpr As CExprBase) As Boolean

        If TypeOf oExpr Is CExprVariableReference Then
            Return StrComp(DirectCast(oExpr, CExprVariableReference).VariableName, "Bar", CompareMethod.Text) = 0
        End If
        For Each oChild As CExprBase In oExpr.TopExpressions
            If ReadsBar(oChild) Then Return True
        Next
        Return False

    End Function

End Class
