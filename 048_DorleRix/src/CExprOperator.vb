' Written for this project from its callers (CTokenize, CBaronizer, modGlobalTypes): the
' expression node for an operator with its left and right operand. Not has an empty literal as its
' left operand; the bar offset x[n] is written in the script's own form until CBaronizer turns it
' into x(Bar - n). An operand that binds more loosely than its operator is put in parentheses,
' since the tree no longer holds the script's own parentheses.
Friend Class CExprOperator
    Inherits CExprBase

    Friend Enum enuOperator
        enuNone
        enuAdd
        enuSubstract
        enuMultiply
        enuDivide
        enuIntDivide
        enuPowerOf
        enuModulo
        enuBitwiseShiftLeft
        enuBitwiseShiftRight
        enuConcatenate
        enuAND
        enuANDALSO
        enuOR
        enuORELSE
        enuXOR
        enuNot
        enuLarger
        enuLargerOrEqual
        enuEqual
        enuSmaller
        enuSmallerOrEqual
        enuUnEqual
        enuBarOffset
        enuSelectCaseTo
    End Enum

    Private moLeft As CExprBase
    Private mnOperator As enuOperator
    Private moRight As CExprBase

    Public Sub New(oLeft As CExprBase, nOperator As enuOperator, oRight As CExprBase)

        moLeft = oLeft
        mnOperator = nOperator
        moRight = oRight

    End Sub

    Public Overrides Function ToString() As String

        Return "CExprOperator: " + GenerateCode()

    End Function

    Public Overrides Function GenerateCode( _
        nIndent As Integer, _
        ByRef anSourceLineNumbers() As Integer) As String

        Dim sLeft As String = OperandCode(moLeft, False)

        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        If mnOperator = enuOperator.enuBarOffset Then
            Return sLeft + "[" + moRight.GenerateCode + "]"
        ElseIf sLeft.Length = 0 Then
            Return OperatorText(mnOperator) + " " + OperandCode(moRight, True)
        End If
        Return sLeft + " " + OperatorText(mnOperator) + " " + OperandCode(moRight, True)

    End Function

    Private Function OperandCode(oExpr As CExprBase, bRight As Boolean) As String

        Dim nPrecedence As Integer
        If TypeOf oExpr Is CExprOperator Then
            nPrecedence = Precedence(DirectCast(oExpr, CExprOperator).Operand)
            If nPrecedence < Precedence(mnOperator) OrElse (bRight AndAlso nPrecedence = Precedence(mnOperator)) Then
                Return "(" + oExpr.GenerateCode + ")"
            End If
        End If
        Return oExpr.GenerateCode

    End Function

    ' The order of VB's own operators, which CTokenize builds the tree by.
    Private Shared Function Precedence(nOperator As enuOperator) As Integer
        Select Case nOperator
            Case enuOperator.enuBarOffset : Return 13
            Case enuOperator.enuPowerOf : Return 12
            Case enuOperator.enuMultiply, enuOperator.enuDivide : Return 11
            Case enuOperator.enuIntDivide : Return 10
            Case enuOperator.enuModulo : Return 9
            Case enuOperator.enuAdd, enuOperator.enuSubstract : Return 8
            Case enuOperator.enuConcatenate : Return 7
            Case enuOperator.enuBitwiseShiftLeft, enuOperator.enuBitwiseShiftRight : Return 6
            Case enuOperator.enuNot : Return 4
            Case enuOperator.enuAND, enuOperator.enuANDALSO : Return 3
            Case enuOperator.enuOR, enuOperator.enuORELSE : Return 2
            Case enuOperator.enuXOR : Return 1
            Case enuOperator.enuSelectCaseTo : Return -1
            Case enuOperator.enuNone : Return 0
            Case Else : Return 5 ' comparisons
        End Select
    End Function

    Private Shared Function OperatorText(nOperator As enuOperator) As String
        Select Case nOperator
            Case enuOperator.enuAdd : Return "+"
            Case enuOperator.enuSubstract : Return "-"
            Case enuOperator.enuMultiply : Return "*"
            Case enuOperator.enuDivide : Return "/"
            Case enuOperator.enuIntDivide : Return "\"
            Case enuOperator.enuPowerOf : Return "^"
            Case enuOperator.enuModulo : Return "Mod"
            Case enuOperator.enuBitwiseShiftLeft : Return "<<"
            Case enuOperator.enuBitwiseShiftRight : Return ">>"
            Case enuOperator.enuConcatenate : Return "&"
            Case enuOperator.enuAND : Return "And"
            Case enuOperator.enuANDALSO : Return "AndAlso"
            Case enuOperator.enuOR : Return "Or"
            Case enuOperator.enuORELSE : Return "OrElse"
            Case enuOperator.enuXOR : Return "Xor"
            Case enuOperator.enuNot : Return "Not"
            Case enuOperator.enuLarger : Return ">"
            Case enuOperator.enuLargerOrEqual : Return ">="
            Case enuOperator.enuEqual : Return "="
            Case enuOperator.enuSmaller : Return "<"
            Case enuOperator.enuSmallerOrEqual : Return "<="
            Case enuOperator.enuUnEqual : Return "<>"
            Case enuOperator.enuSelectCaseTo : Return "To"
            Case Else : Return ""
        End Select
    End Function

    Public Overrides Function Clone() As CExprBase

        Dim oExpr As CExprBase = New CExprOperator(moLeft.Clone, mnOperator, moRight.Clone)
        InternalClone(oExpr)
        Return oExpr

    End Function

    ' Expression components: left operand, then right operand
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {moLeft, moRight}
        End Get
        Set(value As CExprBase())
            moLeft = value(0)
            moRight = value(1)
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExpr As CExprBase() = {}
            CExprBase.AddExpressions(aoExpr, moLeft)
            CExprBase.AddExpressions(aoExpr, moLeft.Expressions)
            CExprBase.AddExpressions(aoExpr, moRight)
            CExprBase.AddExpressions(aoExpr, moRight.Expressions)
            Return aoExpr
        End Get
    End Property

    Public Property Operand() As enuOperator
        Get
            Return mnOperator
        End Get
        Set(value As enuOperator)
            mnOperator = value
        End Set
    End Property

    Public Property LeftExpression() As CExprBase
        Get
            Return moLeft
        End Get
        Set(value As CExprBase)
            moLeft = value
        End Set
    End Property

    Public Property RightExpression() As CExprBase
        Get
            Return moRight
        End Get
        Set(value As CExprBase)
            moRight = value
        End Set
    End Property

    ''' <summary>
    ''' A comparison or a logical operator: its value is a Boolean.
    ''' </summary>
    Public ReadOnly Property IsBooleanMath() As Boolean
        Get
            Return Precedence(mnOperator) >= 1 AndAlso Precedence(mnOperator) <= 5
        End Get
    End Property

    ''' <summary>
    ''' An arithmetic or shift operator: its value is a number.
    ''' </summary>
    Public ReadOnly Property IsNumericMath() As Boolean
        Get
            Return Precedence(mnOperator) >= 8 AndAlso Precedence(mnOperator) <= 12 OrElse Precedence(mnOperator) = 6
        End Get
    End Property

End Class
