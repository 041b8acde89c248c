' Defines the statement nodes of a parsed script tree. Each node rebuilds Visual Basic source text
' through GenerateCode and fills a ByRef array of script source line numbers, generally one entry
' per emitted line. Compound nodes (Select Case, If, For and the CStatements list) generate their
' children at a deeper indent and merge the children's line arrays into their own with
' CombineLineNumbers. Every node deep-copies itself in Clone and then passes the copy to
' InternalClone. Where present, TopExpressions and TopStatements expose direct children in a fixed
' order that their setters read back; Expressions and Statements return the whole subtree
' flattened.
Option Strict On

' This module defines the inherited objects from CStatementBase

#Region "Statements"

#Region "Special Statements"

''' <summary>
''' Emits one fixed line of script text unchanged, followed by the node's Comment. It holds no child
''' expressions, so both expression getters return empty arrays and the TopExpressions setter
''' discards its input.
''' </summary>
Friend Class CStatementLiteral
    Inherits CStatementBase

    Private msLiteral As String ' Verbatim script code
    ''' <summary>
    ''' -1 means use the caller's indent, and any value of 0 or more overrides it; e.g. 0 makes
    ''' GenerateCode use GetIndentation(0) even when it is called with nIndent 3.
    ''' </summary>
    Private mnForceIndent As Integer

    ' Verbatim statement
    Public Sub New(ByVal sLiteral As String)
        msLiteral = sLiteral
        mnForceIndent = -1
    End Sub
    Public Sub New(ByVal sLiteral As String, ByVal nForceIndent As Integer)
        msLiteral = sLiteral
        mnForceIndent = nForceIndent
    End Sub

    ''' <summary>
    ''' The forced indent is passed along so the copy is indented exactly like the original.
    ''' </summary>
    Public Overrides Function Clone() As CExprBase
        Dim oStmt As CExprBase = New CStatementLiteral(msLiteral, mnForceIndent)
        InternalClone(oStmt)
        Return oStmt

    End Function


    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        ' A literal is one output line, so the line array holds exactly one entry: this node's own
        ' source line.
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        If mnForceIndent >= 0 Then
            Return GetIndentation(mnForceIndent) + msLiteral + Comment + vbCrLf
        Else
            Return GetIndentation(nIndent) + msLiteral + Comment + vbCrLf
        End If

    End Function

    ''' <summary>
    ''' Nothing can be stored here; the setter accepts any array and ignores it, so generic tree
    ''' rewrites pass over this node unchanged.
    ''' </summary>
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return New CExprBase() {}
        End Get
        Set(ByVal Value() As CExprBase)
        End Set
    End Property
    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Return New CExprBase() {}
        End Get
    End Property
End Class

''' <summary>
''' Marks script text that could not be tokenized. The base literal carries a "FAILED TO TOKENIZE: "
''' prefix, so the failure stays visible in the generated code.
''' </summary>
Friend Class CStatementInvalidSyntax
    Inherits CStatementLiteral

    ''' <summary>
    ''' Keeps the raw text without the prefix. It shadows the base field of the same name, which
    ''' holds the prefixed text.
    ''' </summary>
    Private msLiteral As String ' Verbatim script code

    ' Verbatim statement
    Public Sub New(ByVal sLiteral As String)
        MyBase.New("FAILED TO TOKENIZE: " + sLiteral)
        msLiteral = sLiteral
    End Sub

    Public Overrides Function Clone() As CExprBase
        ' Builds from the raw text so the constructor adds the prefix only once; building from the
        ' prefixed text would give "FAILED TO TOKENIZE: FAILED TO TOKENIZE: x". The copy always
        ' has forced indent -1, because this constructor never sets one.
        Dim oStmt As CExprBase = New CStatementInvalidSyntax(msLiteral)
        InternalClone(oStmt)
        Return oStmt
    End Function

End Class

#End Region

#Region "Control Statements"

''' <summary>
''' Represents Select Case with its Case branches and an optional Case Else, and emits a multi-line
''' block.
''' </summary>
Friend Class CStatementSelectCase
    Inherits CStatementBase

    ''' <summary>
    ''' maoCaseExpr(i) is the label of the branch whose body is maoCaseStatement(i); moElseStatement
    ''' is Nothing when there is no Case Else.
    ''' </summary>
    Private moSelectCaseExpr As CExprBase
    Private maoCaseExpr() As CExprBase
    Private maoCaseStatement() As CStatementBase
    Private moElseStatement As CStatementBase

    ''' <summary>
    ''' The arrays are stored as given, without copying. GenerateCode and Expressions index the
    ''' bodies by label position, so the body array needs at least as many items as the label array.
    ''' </summary>
    Public Sub New(ByVal oSelectCaseExpr As CExprBase, ByVal aoCaseExpr() As CExprBase, ByVal aoCaseStatement() As CStatementBase, ByVal oElseStatement As CStatementBase)
        moSelectCaseExpr = oSelectCaseExpr
        maoCaseExpr = aoCaseExpr
        maoCaseStatement = aoCaseStatement
        moElseStatement = oElseStatement
    End Sub

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        Dim sCode As String = ""
        Dim sCaseCode As String
        Dim sIfExpr As String
        Dim sTmp As String
        Dim anTmpLineNumbers() As Integer, anTmpIfExprLineNumbers() As Integer

        ' Starts empty; each header line adds one number and each body merges in its own numbers.
        ReDim anSourceLineNumbers(-1)

        ' Select Case Expr (...)
        sCode = GetIndentation(nIndent) + "Select Case " + moSelectCaseExpr.GenerateCode() + vbCrLf
        AddLineNumber(anSourceLineNumbers, moSelectCaseExpr.SourceLineNumber)

        ' The loop bound comes from the label array, and the body at the same index is generated
        ' for each label.
        For nIf As Integer = 0 To maoCaseExpr.Length - 1
            ' CASE (Expr)
            sCaseCode = maoCaseStatement(nIf).GenerateCode(nIndent + 2, anTmpLineNumbers)

            ' A label stored as a function call is rendered and its leading function name is cut
            ' off; e.g. if the rendered text is "NAME rest" and FunctionName is "NAME", only
            ' "rest" is kept after the Case keyword.
            If TypeOf maoCaseExpr(nIf) Is CExprFunctionCall Then
                ' Select the function name or operator token
                sIfExpr = maoCaseExpr(nIf).GenerateCode(0, anTmpIfExprLineNumbers).Trim
                ' The text is trimmed before Substring so leading spaces do not shift the cut; the
                ' length of FunctionName is then removed from the start and the rest is trimmed
                ' again.
                sIfExpr = sIfExpr.Substring(DirectCast(maoCaseExpr(nIf), CExprFunctionCall).FunctionName.Length).Trim
            Else
                sIfExpr = maoCaseExpr(nIf).GenerateCode(0, anTmpIfExprLineNumbers)
            End If

            ' Case lines sit one level deeper than Select Case, and their bodies sit two levels
            ' deeper.
            sCode += GetIndentation(nIndent + 1) + "Case " + sIfExpr + ":" + vbCrLf + sCaseCode

            ' One number is added for the Case line and then the body's numbers, which keeps the
            ' array in output-line order.
            AddLineNumber(anSourceLineNumbers, maoCaseExpr(nIf).SourceLineNumber)
            anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anTmpLineNumbers)
        Next

        ' ELSE... (Statement)

        If moElseStatement IsNot Nothing Then
            sTmp = moElseStatement.GenerateCode(nIndent + 2, anTmpLineNumbers)
            sCode += GetIndentation(nIndent + 1) + "Case Else:" + vbCrLf + sTmp

            AddLineNumber(anSourceLineNumbers, anSourceLineNumbers(anSourceLineNumbers.Length - 1) + 1)
            anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anTmpLineNumbers)

        End If
        sCode += GetIndentation(nIndent) + "End Select" + vbCrLf
        ' The End Select line maps to this node's own SourceLineNumber.
        AddLineNumber(anSourceLineNumbers, SourceLineNumber)
        Return sCode
    End Function

    Public Overrides Function Clone() As CExprBase
        ' Copy arrays are sized from the originals; an upper bound of -1 gives an empty array when
        ' there are no cases.
        Dim oCaseExprClone(maoCaseExpr.Length - 1) As CExprBase
        Dim nIf As Integer
        Dim oCaseStmtClone(maoCaseStatement.Length - 1) As CStatementBase
        Dim oElseClone As CStatementBase = Nothing
        Dim oStmt As CExprBase

        For nIf = 0 To maoCaseExpr.Length - 1
            oCaseExprClone(nIf) = maoCaseExpr(nIf).Clone
        Next

        For nIf = 0 To maoCaseStatement.Length - 1
            oCaseStmtClone(nIf) = DirectCast(maoCaseStatement(nIf).Clone, CStatementBase)
        Next

        If moElseStatement IsNot Nothing Then oElseClone = DirectCast(moElseStatement.Clone, CStatementBase)

        ' The select expression is cloned as well, so the copy shares no child nodes with the
        ' original.
        oStmt = New CStatementSelectCase(moSelectCaseExpr.Clone, oCaseExprClone, oCaseStmtClone, oElseClone)
        InternalClone(oStmt)

        Return oStmt

    End Function

    ' Get/Set the top level expression
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            ' The order is the select expression first and then every case label in order; the
            ' setter below depends on this order.
            Dim aoExprs(-1) As CExprBase

            AddExpressions(aoExprs, moSelectCaseExpr)
            AddExpressions(aoExprs, maoCaseExpr)

            Return aoExprs
        End Get
        Set(ByVal value() As CExprBase)
            moSelectCaseExpr = value(0)
            ' Copies value(1) onward into the existing label array in place. value needs at least
            ' 1 + maoCaseExpr.Length items, and any beyond that are ignored.
            Array.Copy(value, 1, maoCaseExpr, 0, maoCaseExpr.Length)
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            ' Flattens in source order: the select expression and its sub-expressions, then for
            ' each branch its label, the label's sub-expressions and the body's expressions, and
            ' finally the Case Else body's expressions.
            Dim aoExprs(-1) As CExprBase

            AddExpressions(aoExprs, moSelectCaseExpr)
            AddExpressions(aoExprs, moSelectCaseExpr.Expressions)
            For nIf As Integer = 0 To maoCaseExpr.Length - 1
                AddExpressions(aoExprs, maoCaseExpr(nIf))
                AddExpressions(aoExprs, maoCaseExpr(nIf).Expressions)
                AddExpressions(aoExprs, maoCaseStatement(nIf).Expressions)
            Next
            If moElseStatement IsNot Nothing Then
                AddExpressions(aoExprs, moElseStatement.Expressions)
            End If

            Return aoExprs
        End Get
    End Property

    ''' <summary>
    ''' Returns the case bodies in order, followed by the Case Else body when there is one.
    ''' </summary>
    Public Overrides Property TopStatements() As CStatementBase()
        Get
            Dim aoStmts(-1) As CStatementBase
            For nIf As Integer = 0 To maoCaseStatement.Length - 1
                AddStatements(aoStmts, maoCaseStatement(nIf))
            Next
            If moElseStatement IsNot Nothing Then
                AddStatements(aoStmts, moElseStatement)
            End If

            Return aoStmts
        End Get
        Set(ByVal value() As CStatementBase)
            Dim nIndex As Integer

            ' The same nIndex is handed to each SetStatements call, in the getter's order: case
            ' bodies first, then Case Else.
            nIndex = 0
            For nIf As Integer = 0 To maoCaseStatement.Length - 1
                SetStatements(value, nIndex, maoCaseStatement(nIf))
            Next
            If moElseStatement IsNot Nothing Then
                SetStatements(value, nIndex, moElseStatement)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Statements() As CStatementBase()
        Get
            ' Pre-order listing: each body comes before its own nested statements, so a parent
            ' always precedes its descendants.
            Dim aoStmts(-1) As CStatementBase

            For nIf As Integer = 0 To maoCaseStatement.Length - 1
                AddStatements(aoStmts, maoCaseStatement(nIf))

                AddStatements(aoStmts, maoCaseStatement(nIf).Statements)
            Next

            If moElseStatement IsNot Nothing Then
                AddStatements(aoStmts, moElseStatement)
                AddStatements(aoStmts, moElseStatement.Statements)
            End If

            Return aoStmts
        End Get
    End Property

End Class

''' <summary>
''' Represents an If / ElseIf / Else chain. maoIfExpr(i) guards maoThenStatement(i); index 0 is the
''' If and later indexes are ElseIf branches.
''' </summary>
Friend Class CStatementIf
    Inherits CStatementBase

    Private maoIfExpr() As CExprBase
    Private maoThenStatement() As CStatementBase
    Private moElseStatement As CStatementBase
    ''' <summary>
    ''' Source line of End If. It stays -1 until EndIfLineNumber is set, and GenerateCode records
    ''' whatever value it holds.
    ''' </summary>
    Private mnEndIfLineNumber As Integer

    Public Sub New(ByVal oIfExpr As CExprBase, ByVal oThenStatement As CStatementBase, ByVal oElseStatement As CStatementBase)
        ' The single-condition form wraps its arguments in one-element arrays and delegates to the
        ' array constructor.
        Me.New(New CExprBase() {oIfExpr}, New CStatementBase() {oThenStatement}, oElseStatement)
    End Sub

    Public Sub New(ByVal aoIfExpr() As CExprBase, ByVal aoThenStatement() As CStatementBase, ByVal oElseStatement As CStatementBase)
        mnEndIfLineNumber = -1
        maoIfExpr = aoIfExpr
        maoThenStatement = aoThenStatement
        moElseStatement = oElseStatement
    End Sub

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        Dim sThenCode As String
        Dim sCode As String = ""
        Dim anTmpLineNumbers() As Integer

        ReDim anSourceLineNumbers(-1)

        ' This is a simple case (single-line statement) so we don't use all the block if/then/end if logic
        ' E.g. If fkey1 = True Then bin_event_applied = True

        If maoIfExpr.Length = 1 AndAlso moElseStatement Is Nothing _
        AndAlso maoThenStatement.Length = 1 AndAlso (TypeOf maoThenStatement(0) Is CStatementAssignment OrElse TypeOf maoThenStatement(0) Is CStatementCall) Then
            ' This one-line form is chosen only when there is one condition, no Else, and a single
            ' Then body that is an assignment or call. The body is generated at indent 0 because
            ' it is appended after "Then " on the same line.
            sThenCode = maoThenStatement(0).GenerateCode(0, anTmpLineNumbers)
            ' Drops the body's trailing newline so that Comment and one vbCrLf close the combined
            ' line; e.g. "x = 1" + vbCrLf becomes "x = 1".
            If sThenCode.EndsWith(vbCrLf) Then
                sThenCode = sThenCode.Substring(0, sThenCode.Length - vbCrLf.Length)
            Else
            End If

            ' The whole statement is one line, so one line number is recorded and the body's own
            ' numbers are discarded.
            AddLineNumber(anSourceLineNumbers, SourceLineNumber)
            Return GetIndentation(nIndent) + "If " + maoIfExpr(0).GenerateCode + " Then " + sThenCode + Comment + vbCrLf
        End If

        ' IF (Expr) THEN
        For nIf As Integer = 0 To maoIfExpr.Length - 1
            ' Each branch body is generated one level deeper than its If or ElseIf line.
            sThenCode = maoThenStatement(nIf).GenerateCode(nIndent + 1, anTmpLineNumbers)
            sCode += GetIndentation(nIndent) + If(nIf = 0, "If ", "ElseIf ") + maoIfExpr(nIf).GenerateCode + " Then" + vbCrLf
            ' An empty body adds no text, so the If line is followed directly by the next branch
            ' line.
            If sThenCode.Length > 0 Then sCode += sThenCode

            ' The condition's line number comes first and then the body's numbers, matching the
            ' output order.
            AddLineNumber(anSourceLineNumbers, maoIfExpr(nIf).SourceLineNumber)
            anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anTmpLineNumbers)
        Next

        ' ELSE... (Statement)

        If moElseStatement IsNot Nothing Then
            sThenCode = moElseStatement.GenerateCode(nIndent + 1, anTmpLineNumbers)
            sCode += GetIndentation(nIndent) + "Else" + vbCrLf
            If sThenCode.Length > 0 Then sCode += sThenCode

            ' The Else line has no stored number, so one is inferred. If the Else body starts on a
            ' positive line, the Else line gets the number before it (a body starting on 20 gives
            ' 19). Otherwise it gets one more than the last recorded number, and failing that,
            ' this node's own line.
            If anTmpLineNumbers.Length > 0 AndAlso anTmpLineNumbers(0) > 0 Then
                AddLineNumber(anSourceLineNumbers, anTmpLineNumbers(0) - 1)
            ElseIf anSourceLineNumbers.Length > 0 AndAlso anSourceLineNumbers(anSourceLineNumbers.Length - 1) >= 0 Then
                AddLineNumber(anSourceLineNumbers, anSourceLineNumbers(anSourceLineNumbers.Length - 1) + 1)
            Else
                AddLineNumber(anSourceLineNumbers, SourceLineNumber)
            End If
            anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anTmpLineNumbers)
        End If
        sCode += GetIndentation(nIndent) + "End If" + Comment + vbCrLf
        ' The End If line gets mnEndIfLineNumber, which is -1 unless it was set from outside.
        AddLineNumber(anSourceLineNumbers, mnEndIfLineNumber)

        Return sCode
    End Function

    Public Overrides Function Clone() As CExprBase
        ' New CExprBase(n - 1) {} creates an array of n elements; with no conditions the array is
        ' empty.
        Dim oIfExprClone() As CExprBase = New CExprBase(maoIfExpr.Length - 1) {}
        For nIf As Integer = 0 To maoIfExpr.Length - 1
            oIfExprClone(nIf) = maoIfExpr(nIf).Clone()
        Next
        Dim oThenStatementClone() As CStatementBase = New CStatementBase(maoThenStatement.Length - 1) {}
        For nIf As Integer = 0 To maoThenStatement.Length - 1
            oThenStatementClone(nIf) = CType(maoThenStatement(nIf).Clone(), CStatementBase)
        Next
        Dim oElseClone As CStatementBase = Nothing
        If moElseStatement IsNot Nothing Then oElseClone = CType(moElseStatement.Clone(), CStatementBase)
        ' The constructor resets the copy's End If line to -1; this Clone does not copy
        ' mnEndIfLineNumber.
        Dim oStmt As CExprBase = New CStatementIf(oIfExprClone, oThenStatementClone, oElseClone)
        InternalClone(oStmt)
        Return oStmt
    End Function

    ' Get/Set the top level expression
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            ' Returns the live array rather than a copy, so changing its elements changes this
            ' node. The setter replaces the array wholesale, and the Then bodies are still indexed
            ' by condition position afterwards.
            Return maoIfExpr
        End Get
        Set(ByVal Value() As CExprBase)
            maoIfExpr = Value
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExprs(-1) As CExprBase

            ' Each condition is followed by its own sub-expressions and then by the expressions of
            ' the body it guards.
            For nIfExpr As Integer = 0 To maoIfExpr.Length - 1
                AddExpressions(aoExprs, maoIfExpr(nIfExpr))
                AddExpressions(aoExprs, maoIfExpr(nIfExpr).Expressions)
                AddExpressions(aoExprs, maoThenStatement(nIfExpr).Expressions)
            Next

            If moElseStatement IsNot Nothing Then AddExpressions(aoExprs, moElseStatement.Expressions)

            Return aoExprs
        End Get
    End Property

    Public Overrides Property TopStatements() As CStatementBase()
        Get
            Dim aoStmts(-1) As CStatementBase
            For nIf As Integer = 0 To maoThenStatement.Length - 1
                AddStatements(aoStmts, maoThenStatement(nIf))
            Next
            If moElseStatement IsNot Nothing Then
                AddStatements(aoStmts, moElseStatement)
            End If

            Return aoStmts
        End Get
        Set(ByVal value() As CStatementBase)
            Dim nIndex As Integer

            ' Uses the same SetStatements order as the getter: Then bodies first, then Else.
            nIndex = 0
            For nIf As Integer = 0 To maoThenStatement.Length - 1
                SetStatements(value, nIndex, maoThenStatement(nIf))
            Next
            If moElseStatement IsNot Nothing Then
                SetStatements(value, nIndex, moElseStatement)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Statements() As CStatementBase()
        Get
            Dim aoStmts(-1) As CStatementBase
            Dim oStmts() As CStatementBase

            ' Pre-order listing: each body comes before its nested statements.
            For nIfStmt As Integer = 0 To maoThenStatement.Length - 1
                AddStatements(aoStmts, maoThenStatement(nIfStmt))

                oStmts = maoThenStatement(nIfStmt).Statements
                AddStatements(aoStmts, maoThenStatement(nIfStmt).Statements)
            Next

            If moElseStatement IsNot Nothing Then
                AddStatements(aoStmts, moElseStatement)
                AddStatements(aoStmts, moElseStatement.Statements)
            End If

            Return aoStmts
        End Get
    End Property

    Public Property EndIfLineNumber() As Integer
        Get
            Return mnEndIfLineNumber
        End Get
        Set(ByVal value As Integer)
            mnEndIfLineNumber = value
        End Set
    End Property
End Class

''' <summary>
''' Represents both For..To..Step..Next and For Each..In..Next. The form is decided by whether
''' moGroupExpr is set, and the two forms fill different fields.
''' </summary>
Friend Class CStatementForLoop
    Inherits CStatementBase

    Private moVariable As CExprBase ' can be CExprVariableReference or CExprArrayIndexer (converted from CExprFunctionCall)
    Private moStart As CExprBase    ' if Start/End are set, moGroupExpr is set to nothing
    Private moEnd As CExprBase
    Private moStep As CExprBase
    Private moGroupExpr As CExprBase    ' if the loop is a "For Each" loop, Start/End are set to nothing
    Private moType As Type
    Private moStatements As CStatements
    ''' <summary>
    ''' This value is stored, exposed by IsBarLoop and copied by Clone, but GenerateCode does not
    ''' read it; For Each loops always set it to False.
    ''' </summary>
    Private mbBarLoop As Boolean
    ''' <summary>
    ''' Source line of the Next line; it stays -1 until NextLineNumber is set.
    ''' </summary>
    Private mnNextLineNumber As Integer

    ' "For..Next" loop
    Public Sub New(ByVal sVariable As String, ByVal sStart As String, ByVal sEnd As String, _
                   ByVal oStatements As CStatementBase, ByVal bBarLoop As Boolean)
        ' Wraps plain strings: the variable name becomes a variable reference, start and end
        ' become literals, there is no step, and the single body goes inside a new CStatements.
        Me.New(New CExprVariableReference(sVariable), New CExprLiteral(sStart), New CExprLiteral(sEnd), _
               Nothing, New CStatements(oStatements), bBarLoop)
    End Sub

    Public Sub New(ByVal oVariable As CExprBase, ByVal oStart As CExprBase, ByVal oEnd As CExprBase, _
                   ByVal oStatements As CStatements, ByVal bBarLoop As Boolean)
        Me.New(oVariable, oStart, oEnd, Nothing, oStatements, bBarLoop)
    End Sub

    Public Sub New(ByVal oVariable As CExprBase, ByVal oStart As CExprBase, ByVal oEnd As CExprBase, ByVal oStep As CExprBase, _
                   ByVal oStatements As CStatements, ByVal bBarLoop As Boolean)
        Me.New(oVariable, Nothing, oStart, oEnd, oStep, oStatements, bBarLoop)
    End Sub

    Public Sub New(ByVal oVariable As CExprBase, ByVal oType As Type, ByVal oStart As CExprBase, ByVal oEnd As CExprBase, ByVal oStep As CExprBase, _
                   ByVal oStatements As CStatements, ByVal bBarLoop As Boolean)
        mnNextLineNumber = -1
        ' AndAlso binds tighter than OrElse. The test therefore accepts an array indexer whose
        ' second top expression is a variable reference, or any plain variable reference; any
        ' other kind of variable throws ArgumentException.
        If TypeOf oVariable Is CExprArrayIndexer AndAlso TypeOf DirectCast(oVariable, CExprArrayIndexer).TopExpressions(1) Is CExprVariableReference OrElse _
            TypeOf oVariable Is CExprVariableReference Then
            moVariable = oVariable

            moType = oType
            moStart = oStart
            moEnd = oEnd
            moStep = oStep
            mbBarLoop = bBarLoop
            moStatements = oStatements
        Else
            Throw New ArgumentException("CStatementForLoop.New(): invalid CExprBase type for variable: " + oVariable.GetType().ToString())
        End If
    End Sub

    ' "For Each..Next" loop
    Public Sub New(ByVal oVariable As CExprBase, ByVal oType As Type, ByVal oGroupExpr As CExprBase, ByVal oStatements As CStatements)
        ' The For Each constructor stores the variable without the type check used for numbered
        ' loops.
        mnNextLineNumber = -1
        moVariable = oVariable
        moType = oType
        moGroupExpr = oGroupExpr
        mbBarLoop = False
        moStatements = oStatements
    End Sub

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        ReDim anSourceLineNumbers(-1)
        Dim sCode As String
        Dim anTmpLineNumbers() As Integer
        If moGroupExpr Is Nothing Then
            ' The variable's GenerateCode fills anSourceLineNumbers directly, so the For line's
            ' numbers come from the variable expression rather than from this node's
            ' SourceLineNumber.
            sCode = GetIndentation(nIndent) + "For " + moVariable.GenerateCode(0, anSourceLineNumbers)
            ' Type.Name is the CLR short name; e.g. an Integer loop variable prints as "For i As
            ' Int32 = ...".
            If moType IsNot Nothing Then sCode += " As " + moType.Name
            sCode += " = " + moStart.GenerateCode + " To " + moEnd.GenerateCode
            ' Step is written only when present, e.g. "For i = 1 To 10 Step 2".
            If moStep IsNot Nothing Then sCode += " Step " + moStep.GenerateCode
        Else
            sCode = GetIndentation(nIndent) + "For Each " + moVariable.GenerateCode(0, anSourceLineNumbers)
            If moType IsNot Nothing Then sCode += " As " + moType.Name
            sCode += " In " + moGroupExpr.GenerateCode
        End If
        ' The body is one level deeper, and the Next line repeats the loop variable's generated
        ' text.
        sCode += Comment + vbCrLf + _
                 moStatements.GenerateCode(nIndent + 1, anTmpLineNumbers) + _
                 GetIndentation(nIndent) + "Next " + moVariable.GenerateCode + vbCrLf

        ' The body's numbers follow the For line's numbers, and then one number is added for the
        ' Next line.
        anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anTmpLineNumbers)
        AddLineNumber(anSourceLineNumbers, mnNextLineNumber)

        Return sCode
    End Function

    Public Overrides Function Clone() As CExprBase
        Dim oStmt As CExprBase

        ' Branches on the form so the matching constructor is called. Both numbered paths go
        ' through the checking constructor, so the variable type is checked again.
        If moGroupExpr IsNot Nothing Then
            oStmt = New CStatementForLoop(moVariable.Clone(), moType, moGroupExpr.Clone, DirectCast(moStatements.Clone(), CStatements))
        ElseIf moStep Is Nothing Then
            oStmt = New CStatementForLoop(moVariable.Clone(), moType, moStart.Clone, moEnd.Clone, Nothing, DirectCast(moStatements.Clone(), CStatements), mbBarLoop)
        Else
            oStmt = New CStatementForLoop(moVariable.Clone(), moType, moStart.Clone, moEnd.Clone, moStep.Clone, DirectCast(moStatements.Clone(), CStatements), mbBarLoop)
        End If
        InternalClone(oStmt)

        Return oStmt
    End Function

    ' Get/Set the top level expression
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            ' The shape depends on the form: 2 items for For Each, 3 without Step and 4 with Step.
            ' The setter expects the same shape.
            If moGroupExpr IsNot Nothing Then
                Return New CExprBase() {moVariable, moGroupExpr}
            Else
                If moStep Is Nothing Then
                    Return New CExprBase() {moVariable, moStart, moEnd}
                Else
                    Return New CExprBase() {moVariable, moStart, moEnd, moStep}
                End If
            End If
        End Get
        Set(ByVal Value() As CExprBase)
            If moGroupExpr IsNot Nothing Then
                moVariable = Value(0)
                moGroupExpr = Value(1)
            Else
                moVariable = Value(0)
                moStart = Value(1)
                moEnd = Value(2)
                ' Step is replaced only when one already exists, so this setter can neither add
                ' nor remove a Step.
                If moStep IsNot Nothing Then moStep = Value(3)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExprs(-1) As CExprBase
            AddExpressions(aoExprs, moVariable)
            AddExpressions(aoExprs, moVariable.Expressions)
            If moStart IsNot Nothing Then
                AddExpressions(aoExprs, moStart)
                AddExpressions(aoExprs, moStart.Expressions)
            End If
            If moEnd IsNot Nothing Then
                AddExpressions(aoExprs, moEnd)
                AddExpressions(aoExprs, moEnd.Expressions)
            End If
            If moStep IsNot Nothing Then
                AddExpressions(aoExprs, moStep)
                AddExpressions(aoExprs, moStep.Expressions)
            End If
            If moGroupExpr IsNot Nothing Then
                AddExpressions(aoExprs, moGroupExpr)
                AddExpressions(aoExprs, moGroupExpr.Expressions)
            End If

            AddExpressions(aoExprs, moStatements.Expressions)

            Return aoExprs
        End Get
    End Property

    Public Overrides Property TopStatements() As CStatementBase()
        Get
            ' The loop body is always one CStatements node. The setter casts back to that type,
            ' and DirectCast throws InvalidCastException for any other type.
            Return New CStatementBase() {moStatements}
        End Get
        Set(ByVal value() As CStatementBase)
            moStatements = DirectCast(value(0), CStatements)
        End Set
    End Property

    Public Overrides ReadOnly Property Statements() As CStatementBase()
        Get
            Dim aoStmts(-1) As CStatementBase

            AddStatements(aoStmts, moStatements)

            AddStatements(aoStmts, moStatements.Statements)
            Return aoStmts
        End Get
    End Property

    Public Property IsBarLoop() As Boolean
        Get
            Return mbBarLoop
        End Get
        Set(ByVal value As Boolean)
            mbBarLoop = value
        End Set
    End Property

    Public Property LoopStatement() As CStatements
        Get
            Return moStatements
        End Get
        Set(ByVal value As CStatements)
            moStatements = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the bare name: a plain reference gives its VariableName, and an indexer gives the
    ''' name of its first top expression, which must be a CExprVariableReference or the cast throws.
    ''' </summary>
    Public ReadOnly Property LoopVariable() As String
        Get
            If TypeOf moVariable Is CExprVariableReference Then
                Return DirectCast(moVariable, CExprVariableReference).VariableName()
            ElseIf TypeOf moVariable Is CExprArrayIndexer Then
                Return DirectCast(DirectCast(moVariable, CExprArrayIndexer).TopExpressions(0), CExprVariableReference).VariableName
            Else
                Throw New ArgumentException("LoopVariable: invalid CExprBase type for variable: " + moVariable.GetType().ToString())
            End If
        End Get
    End Property

    Public Property NextLineNumber() As Integer
        Get
            Return mnNextLineNumber
        End Get
        Set(ByVal value As Integer)
            mnNextLineNumber = value
        End Set
    End Property

End Class

''' <summary>
''' Emits a single Goto line for a stored label. Like CStatementLiteral, it honours a forced indent
''' and holds no child expressions.
''' </summary>
Friend Class CStatementGoto
    Inherits CStatementBase

    Private msLabel As String
    Private mnForceIndent As Integer

    ' "Goto" statement
    Public Sub New(ByVal sLabel As String)
        msLabel = sLabel
        mnForceIndent = -1

    End Sub

    ' "Goto" statement
    Public Sub New(ByVal sLabel As String, ByVal nForceIndent As Integer)
        msLabel = sLabel
        mnForceIndent = nForceIndent
    End Sub


    Public Overrides Function Clone() As CExprBase
        Dim oStmt As CExprBase = New CStatementGoto(msLabel, mnForceIndent)
        InternalClone(oStmt)
        Return oStmt

    End Function


    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        ' One output line, so one line number.
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        If mnForceIndent >= 0 Then
            Return GetIndentation(mnForceIndent) + "Goto " + msLabel + Comment + vbCrLf
        Else
            Return GetIndentation(nIndent) + "Goto " + msLabel + Comment + vbCrLf
        End If

    End Function

    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return New CExprBase() {}
        End Get
        Set(ByVal Value() As CExprBase)
        End Set
    End Property
    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Return New CExprBase() {}
        End Get
    End Property

End Class

#End Region

#Region "Other Statements"

''' <summary>
''' Emits "Return" followed by the generated text of one expression.
''' </summary>
Friend Class CStatementReturn
    Inherits CStatementBase

    Private moExpr As CExprBase

    Public Sub New(ByVal oExpr As CExprBase)
        moExpr = oExpr
    End Sub

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        Return GetIndentation(nIndent) + "Return " + moExpr.GenerateCode() + Comment + vbCrLf
    End Function

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExprs(-1) As CExprBase

            ' The expression itself is listed before its sub-expressions.
            AddExpressions(aoExprs, moExpr)
            AddExpressions(aoExprs, moExpr.Expressions)

            Return aoExprs
        End Get
    End Property

    ' Get/Set the top level expression
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return New CExprBase() {moExpr}
        End Get
        Set(ByVal Value() As CExprBase)
            moExpr = Value(0)
        End Set
    End Property

    Public Overrides Function Clone() As CExprBase
        Dim oStmt As CExprBase = New CStatementReturn(moExpr.Clone)
        InternalClone(oStmt)

        Return oStmt
    End Function

    Public ReadOnly Property ReturnExpression() As CExprBase
        Get
            Return moExpr
        End Get
    End Property

End Class

#End Region

#End Region

#Region "Special objects"

''' <summary>
''' An ordered list of statements treated as one statement. It serves as a block body, for example
''' the For loop body, and its items are generated in list order at the same indent.
''' </summary>
Friend Class CStatements
    Inherits CStatementBase

    ''' <summary>
    ''' The list is created along with the instance, so Add works after either constructor.
    ''' </summary>
    Private maoStatements As New System.Collections.Generic.List(Of CStatementBase)

    Public Sub New()
    End Sub

    Public Sub New(ByVal oStatement As CStatementBase)
        Me.Add(oStatement)
    End Sub


    Public Overrides Function Clone() As CExprBase
        Dim oClone As New CStatements

        For nIndex As Integer = 0 To maoStatements.Count - 1
            oClone.Add(DirectCast(maoStatements(nIndex).Clone, CStatementBase))
        Next
        InternalClone(oClone)

        Return oClone
    End Function

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        Dim sCode As String = ""
        Dim sStmtCode As String
        Dim anTmpLineNumbers() As Integer

        ReDim anSourceLineNumbers(-1)

        ' A block with a non-blank Comment first emits that comment on its own line, tagged with
        ' this node's SourceLineNumber.
        If Comment.Trim.Length > 0 Then
            sCode = GetIndentation(nIndent) + Comment + vbCrLf
            AddLineNumber(anSourceLineNumbers, SourceLineNumber)
        End If
        For nIf As Integer = 0 To maoStatements.Count - 1
            sStmtCode = maoStatements(nIf).GenerateCode(nIndent, anTmpLineNumbers)
            ' Children that generate no text are skipped, and their line numbers are not merged.
            If sStmtCode.Length > 0 Then
                sCode += sStmtCode
                anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anTmpLineNumbers)
            End If
        Next
        Return sCode
    End Function

    ' Get/Set the top level expression
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return New CExprBase() {}
        End Get
        Set(ByVal Value() As CExprBase)
        End Set
    End Property

    ''' <summary>
    ''' This list holds no top-level expressions of its own; it only collects its children's
    ''' flattened expressions.
    ''' </summary>
    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExprs(-1) As CExprBase

            For nIf As Integer = 0 To maoStatements.Count - 1
                AddExpressions(aoExprs, maoStatements(nIf).Expressions)

            Next

            Return aoExprs
        End Get
    End Property

    Public Sub Add(ByVal oStatement As CStatementBase)
        maoStatements.Add(oStatement)
    End Sub

    Public Sub Insert(ByVal nIndex As Integer, ByVal oStatement As CStatementBase)
        maoStatements.Insert(nIndex, oStatement)
    End Sub

    ''' <summary>
    ''' Adds the other list's items by reference without cloning them, so both lists then share
    ''' those statement nodes.
    ''' </summary>
    Public Sub Append(ByVal oStatements As CStatements)
        Dim oStatement As CStatementBase

        For nIndex As Integer = 0 To oStatements.Count() - 1
            oStatement = oStatements(nIndex)
            Add(oStatement)
        Next

    End Sub

    Public Sub Remove(ByVal nIndex As Integer)
        maoStatements.RemoveAt(nIndex)
    End Sub

    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As CStatementBase
        Get
            Return maoStatements(nIndex)
        End Get
    End Property

    Public Function Count() As Integer
        Return maoStatements.Count
    End Function

    ''' <summary>
    ''' Returns True when anything was removed at any depth. It walks with a manual index because
    ''' removal shifts later items down, and the index advances only when the current item stays.
    ''' </summary>
    Public Function RemoveEmpty() As Boolean
        Dim bRemoved As Boolean = False
        Dim nIndex As Integer
        Dim oSubStatements As CStatements

        While (nIndex < maoStatements.Count)
            If TypeOf maoStatements(nIndex) Is CStatementEmpty Then
                maoStatements.RemoveAt(nIndex)
                bRemoved = True
            ElseIf TypeOf maoStatements(nIndex) Is CStatements Then
                oSubStatements = DirectCast(maoStatements(nIndex), CStatements)
                ' Recurses first, then drops the nested list if it became empty; e.g. [Empty,
                ' [Empty], Call] becomes [Call] and the call returns True.
                bRemoved = bRemoved Or oSubStatements.RemoveEmpty
                If oSubStatements.Count = 0 Then
                    maoStatements.RemoveAt(nIndex)
                    bRemoved = True
                Else
                    nIndex += 1
                End If
            Else
                nIndex += 1
            End If
        End While

        Return bRemoved
    End Function

    ''' <summary>
    ''' Returns direct children only; Statements below also descends into them.
    ''' </summary>
    Public Overrides Property TopStatements() As CStatementBase()
        Get
            Dim aoStmts(-1) As CStatementBase
            For nIf As Integer = 0 To maoStatements.Count - 1
                AddStatements(aoStmts, maoStatements(nIf))

            Next
            Return aoStmts
        End Get
        Set(ByVal value() As CStatementBase)
            Dim aoStmts(-1) As CStatementBase
            Dim oStmt As CStatementBase = Nothing
            Dim nIndex As Integer = 0

            ' The list keeps its length: only existing slots are assigned, so items in value
            ' beyond Count are not added.
            For nIf As Integer = 0 To maoStatements.Count - 1
                SetStatements(value, nIndex, oStmt)
                maoStatements(nIf) = oStmt
            Next
        End Set
    End Property

    Public Overrides ReadOnly Property Statements() As CStatementBase()
        Get
            Dim aoStmts(-1) As CStatementBase
            Dim oStmts() As CStatementBase

            ' Pre-order listing: each child comes before its own nested statements.
            For nIf As Integer = 0 To maoStatements.Count - 1
                AddStatements(aoStmts, maoStatements(nIf))

                oStmts = maoStatements(nIf).Statements
                AddStatements(aoStmts, oStmts)

            Next

            Return aoStmts
        End Get
    End Property

End Class

#End Region

#Region "Script Directives"

''' <summary>
''' Holds a script directive. Only the parameter kind produces code, a Dim of a Single read from
''' afParam by index; every other kind generates just an empty line.
''' </summary>
Friend Class CStatementPragma
    Inherits CStatementBase

    Friend Enum enuPragmaType As Integer
        enuParam = 0 ' In.. !SHEET_NAME
        enuDescription = 1
        enuShortName = 2
        enuOther = 3
    End Enum

    Private mnPragmaType As enuPragmaType
    Private msPragma As String                  ' SHEET_NAME
    Private mnParamIndex As Integer             ' 0 (if the pragma type is Param)
    Private masValues() As String               ' "Move Price"
    Private mnForceIndent As Integer

    Public Sub New(ByVal nPragmaType As enuPragmaType, ByVal sPragma As String)
        mnPragmaType = nPragmaType
        msPragma = sPragma
        mnForceIndent = -1
    End Sub
    ''' <summary>
    ''' Parameter form: sets the kind to enuParam and keeps the values that ParamInfo joins.
    ''' </summary>
    Public Sub New(ByVal sVariable As String, ByVal nParamIndex As Integer, ByVal asValues() As String)
        mnPragmaType = enuPragmaType.enuParam
        msPragma = sVariable
        mnParamIndex = nParamIndex
        masValues = asValues
        mnForceIndent = -1
    End Sub
    Public Sub New(ByVal nPragmaType As enuPragmaType, ByVal sPragma As String, ByVal nForceIndent As Integer)
        mnPragmaType = nPragmaType
        msPragma = sPragma
        mnForceIndent = nForceIndent
    End Sub
    Public Sub New(ByVal sVariable As String, ByVal nParamIndex As Integer, ByVal asValues() As String, ByVal nForceIndent As Integer)
        mnPragmaType = enuPragmaType.enuParam
        msPragma = sVariable
        mnParamIndex = nParamIndex
        masValues = asValues
        mnForceIndent = nForceIndent
    End Sub

    Public Overrides Function Clone() As CExprBase
        Dim oStmt As CExprBase

        If mnPragmaType = enuPragmaType.enuParam Then
            ' The values array is copied with Array.Clone so the clone does not share it. Other
            ' kinds carry no values, so the other constructor is used.
            oStmt = New CStatementPragma(msPragma, mnParamIndex, DirectCast(masValues.Clone, String()), mnForceIndent)
        Else
            oStmt = New CStatementPragma(mnPragmaType, msPragma, mnForceIndent)
        End If
        InternalClone(oStmt)

        Return oStmt
    End Function

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        ' Every kind records one line number, including the kinds that only emit a blank line.
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        If mnPragmaType = enuPragmaType.enuParam Then
            Dim sStmt As String
            Dim sIndent As String

            If mnForceIndent >= 0 Then
                sIndent = GetIndentation(mnForceIndent)
            Else
                sIndent = GetIndentation(nIndent)
            End If

            sStmt = sIndent + "Dim " + msPragma
            ' PadRight(48) widens the indent plus "Dim name" part to 48 characters so that the As
            ' clauses of consecutive parameter lines line up; a longer prefix is left as it is.
            ' Parameter index 2, for example, ends in " As Single = afParam(2)".
            sStmt = sStmt.PadRight(48)
            Return sStmt + " As Single = afParam(" + CStr(mnParamIndex) + ")" + Comment + vbCrLf
        Else
            Return vbCrLf
        End If
    End Function

    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return New CExprBase() {}
        End Get
        Set(ByVal Value() As CExprBase)
        End Set
    End Property
    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Return New CExprBase() {}
        End Get
    End Property

    Public Function PragmaType() As enuPragmaType
        Return mnPragmaType
    End Function
    Public Function Pragma() As String
        Return msPragma
    End Function
    ''' <summary>
    ''' Joins the values with single spaces, so {"Move", "Price"} gives "Move Price"; other kinds
    ''' return an empty string.
    ''' </summary>
    Public Function ParamInfo() As String
        If mnPragmaType = enuPragmaType.enuParam Then
            Return String.Join(" ", masValues)
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Meaningful only for enuParam; the other constructors leave it at the Integer default of 0.
    ''' </summary>
    Public Function ParamIndex() As Integer
        Return mnParamIndex
    End Function

End Class

#End Region
