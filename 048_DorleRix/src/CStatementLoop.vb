''' <summary>
''' Holds one loop statement of a code tree: its loop kind, an optional condition expression, and a
''' body statement. GenerateCode turns these back into Visual Basic source text. The loop kind
''' decides whether the condition goes on the opening line or the closing line. The body is written
''' one indent level deeper, and the method also builds a list of source line numbers for the
''' emitted text. Clone copies the condition and the body. The TopExpressions, Expressions,
''' TopStatements and Statements properties let tree walkers reach the condition and the body, and
''' replace them.
''' </summary>
Friend Class CStatementLoop
  Inherits CStatementBase

  Friend Enum enuLoopType
    '''<summary>While [expression]</summary>
    enuWhile

    '''<summary>Do ... Loop</summary>
    enuDoLoop
    '''<summary>Do While ...</summary>
    enuDoWhile
    '''<summary>Do Until ...</summary>
    enuDoUntil

    '''<summary>Do ... Loop While ...</summary>
    enuDoLoopWhile
    '''<summary>Do ... Loop Until ...</summary>
    enuDoLoopUntil

  End Enum

  Private mnLoopType As enuLoopType
  Private moLoopExpr As CExprBase
  Private moLoopStatements As CStatementBase

  Public Sub New(ByVal nLoopType As enuLoopType, ByVal oLoopExpr As CExprBase, ByVal oLoopStatements As CStatementBase)
    MyBase.New()

    Me.mnLoopType = nLoopType
    Me.moLoopExpr = oLoopExpr
    Me.moLoopStatements = oLoopStatements
  End Sub

  Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
    ' Resets the output list to empty, so line numbers are built fresh on each call rather than
    ' added to what the caller passed in.
    ReDim anSourceLineNumbers(-1)

    Dim anChildSourceLineNumbers() As Integer
    ' Both ends start at the statement's own line. Forms that test the condition first take the
    ' start line from the condition, and forms that test it last take the end line from it.
    Dim nStartLineNumber As Integer = Me.SourceLineNumber
    Dim nEndLineNumber As Integer = Me.SourceLineNumber

    Dim sCode As String

    Select Case mnLoopType
      Case enuLoopType.enuDoLoop
        sCode = CStatementBase.GetIndentation(nIndent) & "Do" & vbNewLine & _
                Me.moLoopStatements.GenerateCode(nIndent + 1, anChildSourceLineNumbers) & _
                CStatementBase.GetIndentation(nIndent) & "Loop" & vbNewLine

      Case enuLoopType.enuDoLoopWhile
        sCode = CStatementBase.GetIndentation(nIndent) & "Do" & vbNewLine & _
                Me.moLoopStatements.GenerateCode(nIndent + 1, anChildSourceLineNumbers) & _
                CStatementBase.GetIndentation(nIndent) & "Loop While " & Me.moLoopExpr.GenerateCode & vbNewLine
        ' The closing "Loop While" line holds the condition, so its line number is the condition's
        ' source line, not the statement's.
        nEndLineNumber = Me.moLoopExpr.SourceLineNumber

      Case enuLoopType.enuDoLoopUntil
        sCode = CStatementBase.GetIndentation(nIndent) & "Do " & vbNewLine & _
                Me.moLoopStatements.GenerateCode(nIndent + 1, anChildSourceLineNumbers) & _
                CStatementBase.GetIndentation(nIndent) & "Loop Until " & Me.moLoopExpr.GenerateCode & vbNewLine
        nEndLineNumber = Me.moLoopExpr.SourceLineNumber

      Case enuLoopType.enuDoWhile
        sCode = CStatementBase.GetIndentation(nIndent) & "Do While " & Me.moLoopExpr.GenerateCode & vbNewLine & _
                Me.moLoopStatements.GenerateCode(nIndent + 1, anChildSourceLineNumbers) & _
                CStatementBase.GetIndentation(nIndent) & "Loop" & vbNewLine
        ' The opening "Do While" line holds the condition, so the start number comes from the
        ' condition's source line.
        nStartLineNumber = Me.moLoopExpr.SourceLineNumber

      Case enuLoopType.enuDoUntil
        sCode = CStatementBase.GetIndentation(nIndent) & "Do Until " & Me.moLoopExpr.GenerateCode & vbNewLine & _
                Me.moLoopStatements.GenerateCode(nIndent + 1, anChildSourceLineNumbers) & _
                CStatementBase.GetIndentation(nIndent) & "Loop" & vbNewLine
        nStartLineNumber = Me.moLoopExpr.SourceLineNumber

      Case enuLoopType.enuWhile
        sCode = CStatementBase.GetIndentation(nIndent) & "While " & Me.moLoopExpr.GenerateCode & vbNewLine & _
                  Me.moLoopStatements.GenerateCode(nIndent + 1, anChildSourceLineNumbers) & _
                  CStatementBase.GetIndentation(nIndent) & "End While" & vbNewLine
        nStartLineNumber = Me.moLoopExpr.SourceLineNumber

      Case Else
        sCode = "Unsupported loop type: " & mnLoopType
    End Select

    CExprBase.AddLineNumber(anSourceLineNumbers, nStartLineNumber)
    anSourceLineNumbers = CExprBase.CombineLineNumbers(anSourceLineNumbers, anChildSourceLineNumbers)
    CExprBase.AddLineNumber(anSourceLineNumbers, nEndLineNumber)

    Return sCode
  End Function

  Public Overrides Function Clone() As CExprBase
    Dim oThis As CExprBase

    ' A plain Do...Loop has no condition, so only the body is cloned. The body is cloned in both
    ' branches and must not be Nothing.
    If Me.moLoopExpr Is Nothing Then
      oThis = New CStatementLoop(mnLoopType, Nothing, Me.moLoopStatements.Clone)
    Else
      oThis = New CStatementLoop(mnLoopType, Me.moLoopExpr.Clone, Me.moLoopStatements.Clone)
    End If

    ' The constructor sets only the three loop fields, so the new copy goes through InternalClone
    ' after it is built.
    Me.InternalClone(oThis)

    Return oThis
  End Function

  Public Overrides Property TopExpressions() As CExprBase()
    Get
      ' With no condition the result is empty, and the setter below then ignores any value.
      ' Otherwise the first element of the assigned array replaces the condition.
      If Me.moLoopExpr Is Nothing Then
        Return New CExprBase() {}
      Else
        Return New CExprBase() {Me.moLoopExpr}
      End If
    End Get
    Set(ByVal value As CExprBase())
      If Me.moLoopExpr IsNot Nothing Then
        Me.moLoopExpr = value(0)
      End If
    End Set
  End Property

  Public Overrides ReadOnly Property Expressions() As CExprBase()
    Get
      Dim aoExprs() As CExprBase = {}

      ' The condition comes first, followed by its nested expressions, then every expression
      ' inside the body.
      If Me.moLoopExpr IsNot Nothing Then
        CExprBase.AddExpressions(aoExprs, Me.moLoopExpr)
        CExprBase.AddExpressions(aoExprs, Me.moLoopExpr.Expressions)
      End If

      CExprBase.AddExpressions(aoExprs, Me.moLoopStatements.Expressions)

      Return aoExprs
    End Get
  End Property

  Public Overrides Property TopStatements() As CStatementBase()
    Get
      Return New CStatementBase() {Me.moLoopStatements}
    End Get
    Set(ByVal value As CStatementBase())
      ' Only the first element is used, and it is converted to CStatements, so it must be of that
      ' kind.
      Me.moLoopStatements = CType(value(0), CStatements)
    End Set
  End Property

  Public Overrides ReadOnly Property Statements() As CStatementBase()
    Get
      Dim aoStatements() As CStatementBase = {}

      ' The body itself is listed first, followed by all statements nested in it.
      CExprBase.AddStatements(aoStatements, Me.moLoopStatements)
      CExprBase.AddStatements(aoStatements, Me.moLoopStatements.Statements)

      Return aoStatements
    End Get
  End Property


End Class
