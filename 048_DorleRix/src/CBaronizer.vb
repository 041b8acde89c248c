' Converts a parsed VBA script that works on whole price series into VB code that walks the
' symbol's records one bar at a time, and lifts out of that loop any work whose inputs do not
' change from bar to bar. Baronize runs the passes in a fixed order: type inference over the
' top-level statements, the preamble, declarations, plot calls, call validation, per-statement
' hoisting, merging of adjacent bar loops, return handling, and finally GenerateCode, which joins
' the sections. All passes share one CParseInfo: colVars maps each variable to its type, flags and
' bar-offset guard, and oPreamble, oDeclarations, oParsed, oLoop and oReturnCode collect the
' output sections. Series values become arrays bounded by NumRec-1, and a bar offset of n becomes
' an index of Bar - n under an If guard that keeps the index from going negative. Option Compare
' Text makes plain string = and <> comparisons case-insensitive, which matches the
' case-insensitive variable lists.
Option Compare Text

Imports DorleRix.CStatementVariableDeclaration

''' <summary>
''' Every member is Shared and the class keeps no fields, so all state passed between the passes
''' lives in the CParseInfo handed to each method.
''' </summary>
Friend Class CBaronizer
    ''' <summary>
    ''' Returns the finished code blocks, or an empty CStatements when any pass has cleared
    ''' oInfo.oStatus.bOK. The error-reporting passes only record a status, so the later passes
    ''' still run before that check. oVBA is rewritten in place: declarations turn into empty
    ''' statements, hoisted statements are removed, and what remains becomes the body of the single
    ''' main bar loop in oLoop. bOptimizeCode only decides whether independent statements may leave
    ''' that loop; determined function calls are lifted either way.
    ''' </summary>
    Friend Shared Function Baronize(oInfo As CParseInfo,
                                    oVBA As CStatements,
                                    ByVal bOptimizeCode As Boolean) As CStatements

        ' Holds the type and assignment flags that DetermineVariableType infers for every declared
        ' name, and ProcessDeclarations later reads it by name. Keys compare case-insensitively,
        ' so Close and close are the same variable.
        Dim colTempVars As New SortedList(Of String, TypeDeclInfo)(StringComparer.CurrentCultureIgnoreCase)
        Dim oStatement As CStatementBase
        Dim bPreamble As Boolean = True
        Dim nItem As Integer = 0
        ' Receives the statements that the final ConvertToBarExpression lifts out of the loop
        ' body. They are inserted as one block at the head of that body, so they run first on each
        ' bar.
        Dim oNewFunc As CStatements = New CStatements()

        ' Break the VBA code into two categories: Declarations and Loop
        ' Default them both to the "Loop" category
        ' Determine if there are any variable declarations and if so move them into the Declarations category

        DetermineVariableType(oInfo, oVBA.Statements, oInfo.oReturnType, colTempVars)
        ' Must follow DetermineVariableType, which ends by giving oInfo an empty variable list.
        ' AddPreamble then registers the default variables in colVars, and ProcessDeclarations
        ' checks new names against them for duplicates.
        AddPreamble(oInfo)

        ProcessDeclarations(oInfo, oVBA, colTempVars)
        ' Runs before validation and hoisting, so ValidateFunctionCalls counts the added Bar
        ' argument when it checks plot calls.
        ProcessPlotCalls(oVBA)
        ' Records a status for the first call whose argument count the lookup rejects.
        ValidateFunctionCalls(oInfo, oVBA)
        ' Clears the empty statements left by ProcessDeclarations, so the index-based scans below
        ' see only real statements.
        oVBA.RemoveEmpty()

        ' Errors from type inference, declarations or call validation surface here, and the method
        ' returns empty output instead of half-converted code.
        If Not oInfo.oStatus.bOK Then Return New CStatements

        ' Set the line numbers so that all of the statements will come out with line numbers
        oInfo.oDeclarations.SetUnassignedLineNumbers(-2)
        ' Only the statements already in these blocks are stamped. Code lifted later takes its
        ' line number from the source expression inside PullFunctionCalls and
        ' PullSimpleExpressions.
        oInfo.oLoop.SetUnassignedLineNumbers(-2)
        oInfo.oParsed.SetUnassignedLineNumbers(-2)
        oInfo.oPreamble.SetUnassignedLineNumbers(-2)
        oInfo.oReturnCode.SetUnassignedLineNumbers(-2)

        ' When a statement is hoisted it is removed and nItem stays put, so the next statement
        ' slides into the same index; otherwise nItem advances. The loop ends once every remaining
        ' statement has been visited.
        While oVBA.Count > 0 AndAlso nItem < oVBA.Count
            oStatement = oVBA(nItem)

            ' A statement may leave the loop only if it contains no Return anywhere, because
            ' returns are later turned into jumps to the label at the end of the loop body.
            Dim bNoCodeUse As Boolean = Not IsReturnStatement(oStatement)
            ' A statement is not hoisted when an earlier statement in the body mentions the
            ' variable it assigns. Moving the assignment ahead of the loop would change the value
            ' that earlier statement sees on each bar.
            If bNoCodeUse Then bNoCodeUse = Not PriorCodeUse(oStatement, oVBA, nItem)
            ' A statement is also not hoisted when any other statement assigns the variable it
            ' writes or any variable it reads. A reference to its own target on the right side is
            ' excluded from this check.
            If bNoCodeUse Then bNoCodeUse = Not AnyCodeAssignments(oStatement, Nothing, oVBA, nItem)

            ' ProcessLine with bTop set moves the statement into oParsed, wrapping it in its own
            ' bar loop when it still depends on Bar, and the item is then removed from the body.
            ' With bOptimizeCode off, every statement stays in the loop.
            If bNoCodeUse AndAlso bOptimizeCode Then
                ProcessLine(oInfo, oStatement, False, True)
                oVBA.Remove(nItem)
            Else
                ' Statements that stay in the loop still have their determined function calls
                ' computed into temporaries in oParsed, and their nested statements are searched
                ' too.
                PullExpressions(oInfo, oInfo.oParsed, oStatement, True, False, True)
                nItem += 1
            End If
        End While

        ' Bar loops created one by one in oParsed are merged when they sit next to each other, so
        ' the output walks the records once per run of loops instead of once per lifted item.
        CondenseForLoops(oInfo.oParsed)

        ' Runs before the body is wrapped. It may move a final simple Return into oReturnCode, or
        ' rewrite every Return into an assignment plus Goto ReturnLabel.
        ProcessReturn(oInfo, oVBA)

        If oVBA.Count > 0 Then
            ' Array variables assigned in the body start each bar with the value from the previous
            ' bar. On a bar where the script leaves such a variable unassigned, it therefore holds
            ' the prior value.
            oVBA = AddPriorBarAssignments(oInfo, oVBA)
            ' The parentheses pass oVBA as a value, so a replacement assigned to the ByRef
            ' parameter is dropped, while edits made inside the block remain. With bInForLoop set,
            ' lifted calls are added as plain assignments because they will sit inside the bar
            ' loop.
            ConvertToBarExpression(oInfo, (oVBA), oNewFunc, True, True, True, True)

            ' Insert at index 0 adds the whole lifted block as one statement ahead of the user
            ' code.
            If oNewFunc.Count > 0 Then oVBA.Insert(0, oNewFunc)
            ' This is the target of the Goto statements that ProcessReturn creates. Because it is
            ' placed last, a jump to it ends the current bar and the loop goes on with the next
            ' bar.
            oVBA.Add(New CStatementLiteral("ReturnLabel:", 0))

            ' The whole remaining body becomes one loop marked as a bar loop, with Bar running
            ' from sStartRec to sEndRec, and it is emitted in the Loop section.
            oInfo.oLoop.Add(New CStatementForLoop(New CExprVariableReference("Bar"),
                                                  New CExprLiteral(oInfo.sStartRec), New CExprLiteral(oInfo.sEndRec),
                                                  oVBA, True))
        End If

        ' The output is built only from the sections collected in oInfo; oVBA now lives inside
        ' oLoop.
        Return GenerateCode(oInfo)
    End Function

    ''' <summary>
    ''' Moves one statement out of the per-bar loop into oParsed. bTop is True only for the
    ''' statements Baronize passes in. Nested statements reached through recursion keep their place
    ''' in the parent and only have their expressions rewritten, except assignments outside any If,
    ''' Select Case or loop, which move into oParsed and leave an empty statement behind. The ByRef
    ''' parameter lets the parent's TopStatements array receive the replacement.
    ''' </summary>
    Private Shared Sub ProcessLine(oInfo As CParseInfo,
                                      ByRef oStatement As CStatementBase,
                                      ByVal bWithinConditional As Boolean,
                                      ByVal bTop As Boolean)

        Dim aoStatements As CStatementBase()
        Dim oBarOffsetExpr As CExprBase
        Dim bNeedIfExpr As Boolean

        ' Looking to preserve formatting & comments, so if there are and statements to generate keep going
        If TypeOf oStatement Is CStatementEmpty OrElse TypeOf oStatement Is CStatementPragma OrElse
           oStatement.GenerateCode.Trim.Length = 0 Then
            ' Don't do anything

        ElseIf (TypeOf oStatement Is CStatementLiteral) Then
            ' Literal code is copied unchanged into oParsed. oStatement is not replaced, so a
            ' nested literal also stays in its parent.
            oInfo.oParsed.Add(oStatement)

        ElseIf TypeOf oStatement Is CStatementAssignment Then
            ' Computed before any rewriting, while the right side still has its original shape.
            Dim bSimpleSelfReferer As Boolean = IsPlainSelfReferer(oInfo, oStatement)

            ' Inside a conditional the assignment cannot move, or it would run whether or not the
            ' condition holds. Instead its calls are lifted, its series are indexed by Bar, and it
            ' is wrapped in an If when it reads offsets that could point before the first record.
            If bWithinConditional Then
                PullFunctionCalls(oInfo, oInfo.oParsed, (oStatement), False)
                CheckArguments(oInfo, oInfo.oParsed, (oStatement), Nothing, True, True)

                ' Taken before ConvertToBarExpression, which replaces the offset operators with
                ' Bar-minus-n indexers and would leave nothing to build the guard from.
                oBarOffsetExpr = DetermineBarOffsetExpr(oInfo, oStatement, True)

                ConvertToBarExpression(oInfo, oStatement, oInfo.oParsed, False, False, False, True)
                If oBarOffsetExpr IsNot Nothing Then
                    oStatement = New CStatementIf(oBarOffsetExpr, oStatement, Nothing)
                End If
            Else
                ' A target that names Bar or is an indexer flagged as a bar expression can only be
                ' written per bar, so the result always ends up inside a bar loop.
                If ContainsBarReference(DirectCast(oStatement, CStatementAssignment).LeftExpression) Then
                    CheckArguments(oInfo, oInfo.oParsed, (oStatement), Nothing, True, True)

                    ' ProcessAssignment may already return a bar loop. Any other result is
                    ' converted to per-bar form and wrapped below.
                    oStatement = ProcessAssignment(oInfo, DirectCast(oStatement, CStatementAssignment), bSimpleSelfReferer)
                    If TypeOf oStatement Is CStatementForLoop AndAlso DirectCast(oStatement, CStatementForLoop).IsBarLoop Then
                        oInfo.oParsed.Add(oStatement)
                    Else
                        ConvertToBarExpression(oInfo, (oStatement), oInfo.oParsed, False, True, False, True)
                        oInfo.oParsed.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatement, True))
                    End If

                    ' The statement now lives in oParsed, and the empty placeholder takes its slot
                    ' in the parent.
                    oStatement = New CStatementEmpty

                Else
                    ' Only function calls are lifted here. ProcessAssignment lifts call-free
                    ' subexpressions itself when it builds a bar loop.
                    PullExpressions(oInfo, oInfo.oParsed, oStatement, True, False, False)

                    ' CheckArguments returns True only after it has turned a self-referencing
                    ' assignment into a block or bar loop of its own, and that result is added as
                    ' it stands.
                    If Not CheckArguments(oInfo, oInfo.oParsed, oStatement, Nothing, False, False) Then
                        ' Read before ProcessAssignment converts the statement, so a Bar reference
                        ' in the source still forces a bar loop around a result that came back as
                        ' a plain assignment.
                        bNeedIfExpr = ContainsBarReference(oStatement)

                        oStatement = ProcessAssignment(oInfo, DirectCast(oStatement, CStatementAssignment), bSimpleSelfReferer)

                        If bNeedIfExpr AndAlso
                            Not (TypeOf oStatement Is CStatementForLoop AndAlso DirectCast(oStatement, CStatementForLoop).IsBarLoop) Then
                            oStatement = New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatement, True)
                        End If
                    End If

                    oInfo.oParsed.Add(oStatement)
                    oStatement = New CStatementEmpty
                End If
            End If

        Else
            ' Pull off bar functions
            Dim bWithinCond As Boolean = bWithinConditional OrElse TypeOf oStatement Is CStatementIf OrElse
                                         TypeOf oStatement Is CStatementSelectCase OrElse TypeOf oStatement Is CStatementForLoop OrElse
                                         TypeOf oStatement Is CStatementLoop

            ' Lifts only function calls and does not recurse into sub-statements, because the loop
            ' below visits each of them through ProcessLine.
            PullExpressions(oInfo, oInfo.oParsed, oStatement, bWithinCond, False, False)
            ' Checked in loop mode because the statement itself ends up inside a bar loop, either
            ' its own or its parent's.
            CheckArguments(oInfo, oInfo.oParsed, (oStatement), Nothing, True, False)

            ' Sub-statements are processed through a copied array and written back, since
            ' ProcessLine may replace an entry ByRef.
            aoStatements = oStatement.TopStatements
            For nIndex As Integer = 0 To aoStatements.Length - 1
                ProcessLine(oInfo, aoStatements(nIndex), bWithinCond, False)
            Next nIndex

            oStatement.TopStatements = aoStatements
            ' Remaining series references in the compound statement become per-bar indexers. With
            ' bAddIfExpr set, the statement is wrapped in a guard when it reads offsets.
            ConvertToBarExpression(oInfo, oStatement, oInfo.oParsed, False, False, False, True)

            ' Only the top-level statement gets a loop; its nested statements already run inside
            ' it.
            If bTop Then
                oInfo.oParsed.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatement, True))
            End If
        End If
    End Sub

    ''' <summary>
    ''' True when the tree names the variable Bar or holds an indexer flagged as a bar expression.
    ''' An indexer without that flag ends the search on its branch, so a Bar inside its index is not
    ''' seen. A variable reference with another name also ends the search.
    ''' </summary>
    Private Shared Function ContainsBarReference(ByVal oExpr As CExprBase) As Boolean
        If TypeOf oExpr Is CExprVariableReference Then
            If StrComp(DirectCast(oExpr, CExprVariableReference).VariableName, "Bar", CompareMethod.Text) = 0 Then Return True

        ElseIf TypeOf oExpr Is CExprArrayIndexer Then
            If DirectCast(oExpr, CExprArrayIndexer).IsBarExpression Then Return True

        Else
            For Each oTempExpr As CExprBase In oExpr.TopExpressions
                If ContainsBarReference(oTempExpr) Then Return True
            Next

        End If

        Return False
    End Function

    ''' <summary>
    ''' Builds the output in this order: Preamble, the stack-depth check, User Declarations, Pulled
    ''' out of loop, Loop, and Return, each headed by a comment literal. Every section except the
    ''' stack-depth check is skipped when empty. The order matters because declarations and lifted
    ''' values must exist before the main loop reads them.
    ''' </summary>
    Private Shared Function GenerateCode(oInfo As CParseInfo) As CStatements
        GenerateCode = New CStatements

        If oInfo.oPreamble.Count > 0 Then
            GenerateCode.Add(New CStatementLiteral("' ==== Preamble ===="))
            GenerateCode.Append(oInfo.oPreamble)
        End If

        GenerateCode.Add(New CStatementLiteral(""))
        GenerateCode.Add(New CStatementLiteral("' ==== Check for Stackoverflows ===="))
        ' The emitted code throws StackOverflowException with its own message once the call stack
        ' grows past 1000 frames, which stops runaway recursion in the script.
        GenerateCode.Add(New CStatementLiteral("If (New StackTrace).FrameCount>1000 Then Throw New StackOverflowException(""VBA: Too many recursive calls"")"))

        If oInfo.oDeclarations.Count > 0 Then
            GenerateCode.Add(New CStatementLiteral(" "))
            GenerateCode.Add(New CStatementLiteral("' ==== User Declarations ===="))
            GenerateCode.Append(oInfo.oDeclarations)
        End If

        If oInfo.oParsed.Count > 0 Then
            GenerateCode.Add(New CStatementLiteral(" "))
            GenerateCode.Add(New CStatementLiteral("' ==== Pulled out of loop ===="))
            GenerateCode.Append(oInfo.oParsed)
        End If

        If oInfo.oLoop.Count > 0 Then
            GenerateCode.Add(New CStatementLiteral(" "))
            GenerateCode.Add(New CStatementLiteral("' ==== Loop ===="))
            GenerateCode.Append(oInfo.oLoop)
        End If

        If oInfo.oReturnCode.Count > 0 Then
            GenerateCode.Add(New CStatementLiteral(" "))
            GenerateCode.Add(New CStatementLiteral("' ==== Return ===="))
            GenerateCode.Append(oInfo.oReturnCode)
        End If
    End Function

    ''' <summary>
    ''' Merges each run of consecutive bar loops in oParsed into the first loop of the run,
    ''' appending the bodies in order. For example, with loops L1 and L2, then statement S, then
    ''' loop L3, the statements of L2 go to the end of L1, S breaks the run, and L3 stays separate.
    ''' Any other statement, including a non-bar loop, ends a run.
    ''' </summary>
    Private Shared Sub CondenseForLoops(oParsed As CStatements)

        ' If there is a series of bar loops then only go through the loop one time

        Dim oStatement As CStatementBase
        Dim oThisForLoop As CStatementForLoop
        ' Holds the loop collecting the current run; Nothing means no run is open.
        Dim oPrevForLoop As CStatementForLoop = Nothing
        Dim oStatements As CStatements
        Dim nItem As Integer = 0

        Do While nItem < oParsed.Count
            oStatement = oParsed(nItem)

            If TypeOf oStatement Is CStatementForLoop Then
                oThisForLoop = DirectCast(oStatement, CStatementForLoop)

                ' The first bar loop of a run becomes the collector.
                If oThisForLoop.IsBarLoop AndAlso oPrevForLoop Is Nothing Then
                    oPrevForLoop = oThisForLoop
                ElseIf oThisForLoop.IsBarLoop AndAlso oPrevForLoop IsNot Nothing Then
                    ' Later loops of the run hand their statements to the collector and are then
                    ' removed.
                    oStatements = oThisForLoop.LoopStatement
                    For nIndex As Integer = 0 To oStatements.Count - 1
                        oPrevForLoop.LoopStatement.Add(oStatements(nIndex))
                    Next

                    oParsed.Remove(nItem)
                    ' Steps back so that the increment below lands on the element that moved into
                    ' the removed slot.
                    nItem -= 1
                Else
                    oPrevForLoop = Nothing
                End If
            Else
                oPrevForLoop = Nothing
            End If

            nItem += 1
        Loop
    End Sub

    ''' <summary>
    ''' Lifts expressions out of one statement into oCode, replaces them with temporaries, and
    ''' returns True when anything moved. bFuncCallsOnly limits the work to function calls,
    ''' bInForLoop tells the helpers that oCode already runs inside a bar loop, and
    ''' bRecurseStatements lets the method descend into nested statements. The Do loop repeats the
    ''' whole scan until a pass lifts nothing, because each lift reshapes the tree.
    ''' </summary>
    Private Shared Function PullExpressions(oInfo As CParseInfo,
                                            ByVal oCode As CStatements,
                                            ByRef oStatement As CStatementBase,
                                            ByVal bFuncCallsOnly As Boolean,
                                            ByVal bInForLoop As Boolean,
                                            ByVal bRecurseStatements As Boolean) As Boolean
        Dim aoExpr() As CExprBase
        Dim aoStatements As CStatementBase()
        Dim bCodeLifted As Boolean
        Dim bAlreadyAdded As Boolean = False
        Dim oExpr As CExprBase
        Dim sVarName As String
        Dim oAssignment As CStatementAssignment

        ' Each lift leaves a plain variable reference in place of what moved, and such a reference
        ' is not lifted again, so the passes eventually run out.
        Do
            bCodeLifted = False

            If TypeOf oStatement Is CStatementAssignment Then
                oAssignment = DirectCast(oStatement, CStatementAssignment)
                oExpr = oAssignment.RightExpression

                If TypeOf oAssignment.LeftExpression Is CExprVariableReference Then
                    sVarName = DirectCast(oAssignment.LeftExpression, CExprVariableReference).VariableName
                Else
                    sVarName = Nothing
                End If

                ' A call-free right side that computes a series, such as an operator combining
                ' array variables, is left whole so that ProcessAssignment can turn it into a bar
                ' loop.
                If IsSimpleExpression(oExpr) AndAlso IsArrayExpression(oInfo, oExpr) AndAlso
                    Not IsLiteralExpression(oExpr) AndAlso Not TypeOf oExpr Is CExprVariableReference Then

                Else
                    ' Pull simple expressions
                    If Not bFuncCallsOnly Then bCodeLifted = PullSimpleExpressions(oInfo, oCode, False, oExpr, bInForLoop)

                    aoExpr = oExpr.TopExpressions
                    ' Or is used instead of OrElse, so every child is visited even after one of
                    ' them lifts code.
                    bCodeLifted = bCodeLifted Or PullFunctionCalls(oInfo, oCode, aoExpr, bInForLoop)
                    oExpr.TopExpressions = aoExpr

                    ' The right side is then handled as a whole, so a call at its root is lifted
                    ' too; its children are checked again first.
                    bCodeLifted = bCodeLifted Or PullFunctionCalls(oInfo, oCode, oExpr, bInForLoop)
                    DirectCast(oStatement, CStatementAssignment).RightExpression = oExpr
                End If
            Else
                ' For a Call statement only the arguments of its call are processed, so the called
                ' procedure itself is never replaced by a temporary.
                If TypeOf oStatement Is CStatementCall Then
                    aoExpr = oStatement.TopExpressions(0).TopExpressions
                Else
                    aoExpr = oStatement.TopExpressions
                End If

                ' Lift bar offset and simple expressions to temp variables
                If Not bFuncCallsOnly Then
                    For nExpr As Integer = 0 To aoExpr.Length - 1
                        bCodeLifted = bCodeLifted Or PullSimpleExpressions(oInfo, oCode, False, aoExpr(nExpr), bInForLoop)
                    Next
                End If

                For nExpr As Integer = 0 To aoExpr.Length - 1
                    bCodeLifted = bCodeLifted Or PullFunctionCalls(oInfo, oCode, aoExpr(nExpr), bInForLoop)
                Next

                If TypeOf oStatement Is CStatementCall Then
                    oStatement.TopExpressions(0).TopExpressions = aoExpr
                Else
                    oStatement.TopExpressions = aoExpr
                End If

                ' Recurse on all sub-statements
                If Not bCodeLifted AndAlso bRecurseStatements Then
                    aoStatements = oStatement.TopStatements
                    For nSub As Integer = 0 To aoStatements.Length - 1
                        bCodeLifted = bCodeLifted Or PullExpressions(oInfo, oCode, aoStatements(nSub), bFuncCallsOnly, bInForLoop, bRecurseStatements)
                    Next

                    oStatement.TopStatements = aoStatements
                End If
            End If

            ' Remembers whether any pass lifted code, because the last pass always reports False.
            bAlreadyAdded = bAlreadyAdded Or bCodeLifted
        Loop Until Not bCodeLifted

        Return bAlreadyAdded
    End Function

    ''' <summary>
    ''' Replaces call-free subexpressions with temporaries filled in oCode and returns True if any
    ''' were replaced. Literal-only expressions and plain variable references stay in place unless
    ''' bForce is set. A tree that contains a call is not lifted whole; the search descends to its
    ''' call-free parts instead.
    ''' </summary>
    Private Shared Function PullSimpleExpressions(oInfo As CParseInfo, oCode As CStatements,
                                                  ByVal bForce As Boolean,
                                                  ByRef oExpr As CExprBase, bInForLoop As Boolean) As Boolean
        Dim aoExpr() As CExprBase
        Dim oStatement As CStatementBase
        Dim oForLoop As CStatementForLoop
        Dim sVarName As String
        Dim oType As Type
        Dim bCodeLifted As Boolean = False

        If oExpr Is Nothing Then Return False

        If IsSimpleExpression(oExpr) Then
            ' AndAlso binds tighter than OrElse, so this reads as bForce OrElse (not literal
            ' AndAlso not a variable reference). For example, 2 * 3 is literal-only and stays,
            ' while Close - Open is lifted.
            If bForce OrElse Not IsLiteralExpression(oExpr) AndAlso
                Not TypeOf oExpr Is CExprVariableReference Then

                bCodeLifted = True
                ' The temporary takes the type the expression produces, and its name prefix is
                ' built from that type.
                oType = DetermineReturnType(oInfo, oExpr)

                ' Create a temporary variable to cache...
                sVarName = UniqueName(oInfo, HungarianPrefix(oType) & "Expr")

                ' **
                ' ** This section lifts array references out of the loop
                ' **

                If IsArrayExpression(oInfo, oExpr) Or ContainsBarReference(oExpr) Then

                    ' This guard is built from the bar offsets inside the expression. When
                    ' present, each bar's assignment runs only where those offsets stay in range.
                    Dim oBarOffsetExpr As CExprOperator = DetermineBarOffsetExpr(oInfo, oExpr, True)

                    ' Declare a temp variable...
                    oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName,
                                                                 True, False, False,
                                                                 oType, oBarOffsetExpr))
                    ' Series temporaries are declared in the preamble with the bound NumRec-1,
                    ' which gives one slot per record.
                    oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oType, enuAccess.enuDim, Nothing, "NumRec-1"))

                    '  initialize it...
                    ConvertToBarExpression(oInfo, oExpr, oCode, True, True, True, False)

                    ' An array temporary is written at index Bar; a scalar temporary is
                    ' overwritten on each pass.
                    If oType.IsArray Then
                        oStatement = New CStatementAssignment(New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar")),
                                                              oExpr)
                    Else
                        oStatement = New CStatementAssignment(New CExprVariableReference(sVarName),
                                                              oExpr)
                    End If

                    ' if bar series contains null values then add an if statement
                    If oBarOffsetExpr IsNot Nothing Then oStatement = New CStatementIf(oBarOffsetExpr, oStatement, Nothing)

                    ' Code headed for oParsed runs outside the main loop, so it needs its own bar
                    ' loop. Any other block is already inside a loop and takes the assignment
                    ' directly. Both cases get the source line of the lifted expression.
                    If oCode Is oInfo.oParsed Then
                        oForLoop = New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatement, True)
                        oForLoop.SetUnassignedLineNumbers(oExpr.SourceLineNumber)
                        oCode.Add(oForLoop)
                    Else
                        oStatement.SetUnassignedLineNumbers(oExpr.SourceLineNumber)
                        oCode.Add(oStatement)
                    End If

                    ' **
                    ' ** This section handles literal values
                    ' **
                Else
                    ' Non-series values need no guard and no bound; one assignment in oCode
                    ' computes them.
                    oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName,
                                                                 True, False, False,
                                                                 oType, Nothing))
                    ' Declared without a bound, since the value is a scalar.
                    oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oType, enuAccess.enuDim, Nothing, Nothing))

                    oStatement = New CStatementAssignment(New CExprVariableReference(sVarName), oExpr)
                    oStatement.SetUnassignedLineNumbers(oExpr.SourceLineNumber)
                    oCode.Add(oStatement)
                End If

                ' The caller's tree now refers to the temporary instead of the expression.
                oExpr = New CExprVariableReference(sVarName)
            End If

        Else
            ' The expression holds a call somewhere, so each child is tried on its own and the
            ' array of children is written back.
            aoExpr = oExpr.TopExpressions

            For nExpr As Integer = 0 To aoExpr.Length - 1
                bCodeLifted = bCodeLifted Or PullSimpleExpressions(oInfo, oCode, False, aoExpr(nExpr), bInForLoop)
            Next

            oExpr.TopExpressions = aoExpr
        End If

        Return bCodeLifted
    End Function

#Region " Pull Function Calls "

    ''' <summary>
    ''' Applies the single-expression overload to each element of aoExpr and edits the elements in
    ''' place. Or keeps the loop visiting after the first lift, and a Nothing array lifts nothing.
    ''' </summary>
    Private Shared Function PullFunctionCalls(oInfo As CParseInfo,
                                              oCode As CStatements,
                                              aoExpr() As CExprBase,
                                              bInForLoop As Boolean) As Boolean
        Dim bCodeLifted As Boolean = False

        If aoExpr Is Nothing Then Return False

        For nSub As Integer = 0 To aoExpr.Length - 1
            bCodeLifted = bCodeLifted Or PullFunctionCalls(oInfo, oCode, aoExpr(nSub), bInForLoop)
        Next

        Return bCodeLifted
    End Function

    ''' <summary>
    ''' Replaces a determined function call with a temporary computed in oCode and returns True when
    ''' it did. Children are handled first, and the call itself is lifted only if none of its
    ''' children were lifted in this same call. Nesting is therefore unwound from the inside out
    ''' across the repeated passes of PullExpressions.
    ''' </summary>
    Private Shared Function PullFunctionCalls(oInfo As CParseInfo,
                                              oCode As CStatements,
                                              ByRef oExpr As CExprBase,
                                              bInForLoop As Boolean) As Boolean

        Dim aoExpr() As CExprBase
        Dim oFuncCall As CExprFunctionCall
        Dim aoParamType() As Type
        Dim oReturnType As Type
        Dim sVarName As String
        Dim bCodeLifted As Boolean = False
        Dim bArrayReturn As Boolean
        Dim oBarOffsetExpr As CExprOperator
        Dim nLineNumber As Integer

        If oExpr Is Nothing Then Return False

        ' Captured now because oExpr may be replaced below, and the lifted statements get this
        ' line.
        nLineNumber = oExpr.SourceLineNumber

        aoExpr = oExpr.TopExpressions
        bCodeLifted = PullFunctionCalls(oInfo, oCode, aoExpr, bInForLoop)
        oExpr.TopExpressions = aoExpr

        If Not bCodeLifted AndAlso
           TypeOf oExpr Is CExprFunctionCall Then
            oFuncCall = DirectCast(oExpr, CExprFunctionCall)

            If oFuncCall.FunctionName.Length > 0 Then

                ' The call is lifted only when every variable it reads is settled and not
                ' reassigned, so one precomputed value holds for the whole run, and only when its
                ' name is a plain identifier.
                If IsDetermined(oInfo, oFuncCall) AndAlso CTokenize.IsName(oFuncCall.FunctionName, False) Then

                    bArrayReturn = GetArgType(oInfo, oFuncCall, aoParamType, oReturnType)
                    If IsArrayExpression(oInfo, oFuncCall) Then
                        ' Series results default to Single() when the lookup gives no type.
                        If oReturnType Is Nothing Then oReturnType = GetType(Single())

                        ' Identical series calls share one temporary through this map keyed by the
                        ' call expression. A clone of the call is stored as the key before
                        ' ConvertArgumentsToBarExpression rewrites the call's arguments.
                        If oInfo.colFuncVar.ContainsKey(oFuncCall) Then
                            sVarName = oInfo.colFuncVar(oFuncCall)
                        Else
                            sVarName = UniqueName(oInfo, HungarianPrefix(oReturnType) & oFuncCall.FunctionName.ToUpper)
                            oInfo.colFuncVar.Add(oFuncCall.Clone, sVarName)
                            oBarOffsetExpr = DetermineBarOffsetExpr(oInfo, oFuncCall, True)

                            oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName,
                                                                         True, False, False,
                                                                         oReturnType, oBarOffsetExpr))

                            ' The series temporary is declared in the preamble with the bound
                            ' NumRec-1.
                            oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oReturnType, enuAccess.enuDim, Nothing, "NumRec-1"))

                            ' True means at least one argument was turned into its current-bar
                            ' value, so the call must run per bar. False means the function takes
                            ' whole series and runs once.
                            If ConvertArgumentsToBarExpression(oInfo, oFuncCall, True) Then
                                CheckArguments(oInfo, oCode, DirectCast(oFuncCall, CExprBase), oReturnType, False, False)

                                ' Inside a bar loop the assignment is added directly. Elsewhere it
                                ' gets its own bar loop, wrapped in the guard when the call reads
                                ' offsets.
                                If bInForLoop Then
                                    oCode.Add(New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall))
                                Else
                                    If oBarOffsetExpr Is Nothing Then
                                        oCode.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec,
                                                                        New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall), True))
                                    Else
                                        oCode.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec,
                                                                        New CStatementIf(oBarOffsetExpr,
                                                                                         New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall), Nothing), True))

                                    End If
                                End If
                            Else
                                ' For a whole-series call, one assignment outside any loop fills
                                ' the temporary.
                                CheckArguments(oInfo, oCode, DirectCast(oFuncCall, CExprBase), oReturnType, False, False)
                                oCode.Add(New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall))

                            End If
                        End If

                        ' Both the cached case and the new case replace the call with the
                        ' temporary and report a lift.
                        oExpr = New CExprVariableReference(sVarName)
                        bCodeLifted = True
                    Else
                        ' Scalar results default to Single, and each occurrence gets a fresh
                        ' temporary without using the cache.
                        If oReturnType Is Nothing Then oReturnType = GetType(Single)
                        sVarName = UniqueName(oInfo, HungarianPrefix(oReturnType) & oFuncCall.FunctionName.ToUpper)
                        oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName,
                                                                     True, False, False,
                                                                     oReturnType, DetermineBarOffsetExpr(oInfo, oFuncCall, True)))

                        oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oReturnType, enuAccess.enuDim, Nothing, Nothing))

                        ' Outside a loop the scalar is assigned inside a bar loop, so it is
                        ' evaluated again on every bar.
                        If bInForLoop Then
                            oCode.Add(New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall))
                        Else
                            oCode.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec,
                                                            New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall), True))
                        End If

                        oExpr = New CExprVariableReference(sVarName)
                        bCodeLifted = True
                    End If
                End If
            End If
        End If

        ' Stamps the statements just added, and any others in oCode that lack a line, with the
        ' line of the original expression.
        oCode.SetUnassignedLineNumbers(nLineNumber)

        Return bCodeLifted
    End Function

#End Region

    Private Shared Sub ProcessDeclarations(oInfo As CParseInfo,
                                           ByRef oStatement As CStatementBase,
                                           ByVal colTempVars As SortedList(Of String, TypeDeclInfo))
        Dim aoStatements As CStatementBase()
        Dim oVarDecl As CStatementVariableDeclaration
        Dim oPragma As CStatementPragma
        Dim oVarRef As CExprBase
        Dim oVarInfo As TypeDeclInfo
        Dim sVarName As String

        If TypeOf oStatement Is CStatementVariableDeclaration Then
            oVarDecl = DirectCast(oStatement, CStatementVariableDeclaration)
            sVarName = oVarDecl.VariableName

            If oInfo.colVars.ContainsKey(sVarName) Then
                SetStatus(oInfo, oStatement.SourceLineNumber,
                          "Variable '" & sVarName & "' is already declared.")
                Exit Sub
            Else
                ' Uses the type and flags that DetermineVariableType settled for this name.
                oVarInfo = colTempVars(sVarName)

                ' Constants count as settled from the start, so calls that read them can be
                ' lifted.
                If oVarDecl.IsConstant Then
                    ' VBA constants are put into colVars
                    oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName,
                                                                 True, False, False,
                                                                 oVarInfo.oType, Nothing))

                    oInfo.oDeclarations.Add(oVarDecl)

                ElseIf oVarDecl.IsBeingInitialized Then
                    ' An initialized variable starts out settled, and bReassign carries over
                    ' whether the script assigns it again.
                    oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName,
                                                                 True, oVarInfo.bReassign, False,
                                                                 oVarInfo.oType, Nothing))

                    ' For a series variable, MakeArrayType is given the bound NumRec-1 and returns
                    ' the initial value, which a bar loop then writes into every element.
                    If oVarInfo.oType.IsArray Then
                        oVarRef = oVarDecl.MakeArrayType("NumRec-1")

                        oInfo.oDeclarations.Add(oVarDecl)
                        oInfo.oDeclarations.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec,
                                New CStatementAssignment(New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar")),
                                                         oVarRef), True))
                    Else
                        oInfo.oDeclarations.Add(oVarDecl)
                    End If

                Else
                    ' Resolve the type
                    oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName,
                                                                             False, oVarInfo.bReassign, oVarInfo.bNeverAssigned,
                                                                             oVarInfo.oType, Nothing))
                    ' Without an initializer the variable stays unsettled until an assignment is
                    ' seen. MakeArrayType still receives the bound when the type is an array.
                    If oVarInfo.oType.IsArray Then
                        oVarRef = oVarDecl.MakeArrayType("NumRec-1")
                    End If
                    oInfo.oDeclarations.Add(oVarDecl)
                End If

                ' The declaration has been copied to oDeclarations, so its place in the script is
                ' emptied.
                oStatement = New CStatementEmpty
            End If

        ElseIf TypeOf oStatement Is CStatementPragma Then
            oPragma = DirectCast(oStatement, CStatementPragma)

            If oPragma.PragmaType = CStatementPragma.enuPragmaType.enuParam Then
                sVarName = oPragma.Pragma

                If oInfo.colVars.ContainsKey(sVarName) Then
                    SetStatus(oInfo, oStatement.SourceLineNumber,
                              "Variable '" & sVarName & "' is already declared.")
                    Exit Sub
                Else
                    oVarInfo = colTempVars(sVarName)
                    ' The record from colTempVars is flagged as a parameter before it is stored.
                    ' This flag keeps the variable out of the carried-over assignments and out of
                    ' the self-reference handling.
                    oVarInfo.bParam = True

                    oInfo.colVars.Add(sVarName, oVarInfo)

                    If oVarInfo.oType.IsArray Then
                        ' For a series parameter, every element of the array receives the literal
                        ' value afParam at index ParamIndex, one bar at a time.
                        oVarRef = New CExprLiteral("afParam(" & oPragma.ParamIndex & ")")

                        oInfo.oDeclarations.Add(New CStatementVariableDeclaration(sVarName,
                                                                                  oVarInfo.oType,
                                                                                  enuAccess.enuDim,
                                                                                  Nothing, "NumRec-1"))

                        oInfo.oDeclarations.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec,
                                New CStatementAssignment(New CExprArrayIndexer(New CExprVariableReference(sVarName),
                                                                               New CExprVariableReference("Bar")), oVarRef), True))
                    Else
                        oInfo.oDeclarations.Add(oPragma)
                    End If

                    oStatement = New CStatementEmpty
                End If
            End If
        End If

        ' Nested statements are processed too and written back, so declarations inside blocks are
        ' also moved.
        aoStatements = oStatement.TopStatements
        For nStatement As Integer = 0 To aoStatements.Length - 1
            ProcessDeclarations(oInfo, aoStatements(nStatement), colTempVars)
        Next

        oStatement.TopStatements = aoStatements
    End Sub

    ''' <summary>
    ''' Infers for every variable whether it is a series (array) or a scalar, and whether it is
    ''' settled, reassigned or never assigned, by rescanning the top-level statements until a pass
    ''' changes nothing. Each pass resets the flags and recomputes them. Entries are only added and
    ''' types only change from scalar to array, so the loop ends. A use before declaration records
    ''' an error and stops inference, and on exit oInfo is handed an empty variable list.
    ''' </summary>
    Private Shared Sub DetermineVariableType(oInfo As CParseInfo,
                                             aoStatements As CStatementBase(),
                                             ByVal oReturnType As Type,
                                             ByVal colTempVars As SortedList(Of String, TypeDeclInfo))
        Dim oVarDecl As CStatementVariableDeclaration
        Dim oPragma As CStatementPragma
        Dim oVarInfo As TypeDeclInfo
        Dim oExpr As CExprBase
        Dim sVarName As String
        Dim nStatement As Integer
        Dim bContinue As Boolean

        ' Registers the default variables before the first pass so the scans below can find them.
        SetDefaultVariables(colTempVars, oReturnType)

        Do
            bContinue = False

            ' Reset the colTemp assignment and determination flags
            For nIndex As Integer = 0 To colTempVars.Count - 1
                ' Flags are recomputed from scratch on each pass, but the types found earlier are
                ' kept.
                oVarInfo = colTempVars(colTempVars.Keys(nIndex))
                oVarInfo.bDetermined = False
                oVarInfo.bReassign = False
                oVarInfo.bNeverAssigned = True
                colTempVars(colTempVars.Keys(nIndex)) = oVarInfo
            Next

            SetDefaultVariables(colTempVars, oReturnType)

            ' Determine whether each variable definitely gets assigned
            ' Mark whether it is reassigned
            For nStatement = 0 To aoStatements.Length - 1

                ' Declare all VBA declared variables and make sure all variables are defined
                If TypeOf aoStatements(nStatement) Is CStatementVariableDeclaration Then
                    oVarDecl = DirectCast(aoStatements(nStatement), CStatementVariableDeclaration)
                    sVarName = oVarDecl.VariableName

                    ' A new declaration adds an entry that is unsettled and never assigned, and
                    ' asks for another pass so later statements can see it.
                    If Not colTempVars.ContainsKey(sVarName) Then
                        colTempVars.Add(sVarName, New TypeDeclInfo(sVarName,
                                                                   False, False, True,
                                                                   oVarDecl.VariableType, Nothing))

                        bContinue = True
                    End If

                ElseIf TypeOf aoStatements(nStatement) Is CStatementPragma Then
                    oPragma = DirectCast(aoStatements(nStatement), CStatementPragma)
                    If oPragma.PragmaType = CStatementPragma.enuPragmaType.enuParam Then
                        sVarName = oPragma.Pragma

                        ' A parameter enters as a settled Single scalar; a bar offset applied to
                        ' it later promotes it to an array.
                        If Not colTempVars.ContainsKey(sVarName) Then
                            colTempVars.Add(sVarName, New TypeDeclInfo(sVarName,
                                                                       True, False, False,
                                                                       GetType(Single), Nothing))

                            bContinue = True
                        End If
                    End If

                ElseIf TypeOf aoStatements(nStatement) Is CStatementAssignment Then
                    oExpr = DirectCast(aoStatements(nStatement), CStatementAssignment).RightExpression

                    If TypeOf DirectCast(aoStatements(nStatement), CStatementAssignment).LeftExpression Is CExprVariableReference Then
                        sVarName = DirectCast(DirectCast(aoStatements(nStatement), CStatementAssignment).LeftExpression, CExprVariableReference).VariableName
                        ' An assignment to a name not yet declared at this point ends inference
                        ' with an error.
                        If Not colTempVars.ContainsKey(sVarName) Then
                            SetStatus(oInfo, aoStatements(nStatement).SourceLineNumber,
                                      "Use of variable '" & sVarName & "' prior to declaration.")
                            Exit Sub
                        Else
                            oVarInfo = colTempVars(sVarName)
                            oVarInfo.bNeverAssigned = False

                            ' The right side counts as settled when every variable it reads is
                            ' settled. The target itself is ignored, so x = x + 1 can still settle
                            ' x, and a second settled assignment marks the variable as reassigned.
                            If IsDetermined(oInfo, oExpr, sVarName) Then
                                If oVarInfo.bDetermined Then
                                    oVarInfo.bReassign = True
                                End If
                                oVarInfo.bDetermined = True
                            End If

                            ' Publishes the current list so that IsArrayExpression sees the types
                            ' found so far.
                            oInfo.SetVariables(colTempVars)
                            ' A scalar that receives a series value, or any value that mentions
                            ' Bar, becomes an array, and another pass follows so that earlier uses
                            ' are revisited.
                            If Not colTempVars(sVarName).oType.IsArray AndAlso (IsArrayExpression(oInfo, oExpr) OrElse ContainsBarReference(oExpr)) Then
                                bContinue = True
                                oVarInfo.oType = oVarInfo.oType.MakeArrayType
                            End If

                            ' The changed record is written back by removing and re-adding its
                            ' key.
                            colTempVars.Remove(sVarName)
                            colTempVars.Add(sVarName, oVarInfo)
                        End If
                    End If

                ElseIf TypeOf aoStatements(nStatement) Is CStatementForLoop Then
                    ' A For loop's counter must already be declared, and the loop counts as
                    ' assigning it.
                    sVarName = DirectCast(aoStatements(nStatement), CStatementForLoop).LoopVariable
                    If Not colTempVars.ContainsKey(sVarName) Then
                        SetStatus(oInfo, aoStatements(nStatement).SourceLineNumber,
                                  "Use of variable '" & sVarName & "' prior to declaration.")
                        Exit Sub
                    Else
                        oVarInfo = colTempVars(sVarName)
                        oVarInfo.bNeverAssigned = False

                        colTempVars.Remove(sVarName)
                        colTempVars.Add(sVarName, oVarInfo)
                    End If

                End If

                ' Keeps the list in oInfo current before the bar offsets in this statement are
                ' examined.
                oInfo.SetVariables(colTempVars)

                ' Look for bar offset functions that will turn a variable back, array and potentially float
                If DetermineVariableTypeByBarOffset(oInfo, aoStatements(nStatement).TopExpressions, aoStatements(nStatement).SourceLineNumber) Then
                    ' A variable read at a bar offset must keep its history, so it is promoted to
                    ' an array and another pass follows.
                    bContinue = True
                End If
            Next

        Loop While bContinue

        ' Leaves oInfo with an empty variable list; AddPreamble and ProcessDeclarations fill the
        ' real one.
        oInfo.SetVariables(New SortedList(Of String, TypeDeclInfo)(StringComparer.CurrentCultureIgnoreCase))
    End Sub

    ''' <summary>
    ''' Searches an expression tree for bar-offset operators applied directly to a variable and
    ''' promotes each such variable in oInfo.colVars to an array type. Returns True when any
    ''' promotion happened. An offset on an undeclared name records an error and returns False.
    ''' </summary>
    Private Shared Function DetermineVariableTypeByBarOffset(oInfo As CParseInfo,
                                                             ByVal aoExpr As CExprBase(),
                                                             ByVal nSourceLineNumber As Integer) As Boolean
        Dim oBarOffsetExpr As CExprOperator
        Dim oVarInfo As TypeDeclInfo
        Dim sVarName As String
        Dim bChanged As Boolean = False

        For nExpr As Integer = 0 To aoExpr.Length - 1
            If TypeOf aoExpr(nExpr) Is CExprOperator Then
                oBarOffsetExpr = DirectCast(aoExpr(nExpr), CExprOperator)
                If oBarOffsetExpr.Operand = CExprOperator.enuOperator.enuBarOffset AndAlso
                 TypeOf oBarOffsetExpr.LeftExpression Is CExprVariableReference Then
                    sVarName = DirectCast(oBarOffsetExpr.LeftExpression, CExprVariableReference).VariableName

                    If Not oInfo.colVars.ContainsKey(sVarName) Then
                        SetStatus(oInfo, nSourceLineNumber,
                                  "Use of variable '" & sVarName & "' prior to declaration.")
                        Return False
                    Else
                        oVarInfo = oInfo.colVars(sVarName)
                        If Not oVarInfo.oType.IsArray Then
                            bChanged = True
                            oVarInfo.oType = oVarInfo.oType.MakeArrayType
                            oInfo.colVars.Remove(sVarName)
                            oInfo.colVars.Add(sVarName, oVarInfo)
                        End If
                    End If
                End If

            End If

            If DetermineVariableTypeByBarOffset(oInfo, aoExpr(nExpr).TopExpressions, nSourceLineNumber) Then
                bChanged = True
            End If
        Next

        Return bChanged
    End Function

    ''' <summary>
    ''' Checks each function call in oVBA.Expressions against GetArgTypeEx and reports the first one
    ''' whose method is found but rejected. For IIF this means any call without exactly three
    ''' arguments. Calls to names that no lookup knows pass this check.
    ''' </summary>
    Private Shared Sub ValidateFunctionCalls(oInfo As CParseInfo,
                                             oVBA As CStatements)
        Dim aoExpr As CExprBase() = oVBA.Expressions
        Dim oFuncCall As CExprFunctionCall
        Dim aoArgType As Type()
        Dim oFuncReturnType As Type
        Dim bFoundMethod As Boolean

        For Each oExpr As CExprBase In aoExpr
            If TypeOf oExpr Is CExprFunctionCall Then
                oFuncCall = DirectCast(oExpr, CExprFunctionCall)

                If Not GetArgTypeEx(oInfo, oFuncCall, aoArgType, oFuncReturnType, bFoundMethod) AndAlso bFoundMethod Then
                    SetStatus(oInfo, oFuncCall.SourceLineNumber,
                              "Invalid number of arguments to '" & oFuncCall.FunctionName & "()'.")
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Records the assignment in oInfo.colVars, marking the variable settled, reassigned on a
    ''' second write, and merging its guard with any offsets on the right side. Then decides whether
    ''' the assignment must run per bar. Returns a bar loop holding the converted assignment, or the
    ''' assignment unchanged for a plain whole-value copy. For example, with x and Close of the same
    ''' array type, x = Close stays one statement, while x = Close - Open and x = 5 become loops
    ''' that write x(Bar).
    ''' </summary>
    Private Shared Function ProcessAssignment(oInfo As CParseInfo,
                                              oAssignment As CStatementAssignment,
                                              bSelfReferer As Boolean) As CStatementBase
        Dim oVarInfo As TypeDeclInfo
        Dim aoExpr() As CExprBase
        Dim oTempExpr As CExprBase
        Dim oArrayType1 As Type
        Dim oArrayType2 As Type
        Dim sVarName As String = ""
        Dim bNotYetAssigned As Boolean = False
        Dim oStatement0 As CStatementBase
        Dim bIsArray As Boolean = False

        If TypeOf oAssignment.LeftExpression Is CExprVariableReference Then
            sVarName = DirectCast(oAssignment.LeftExpression, CExprVariableReference).VariableName
            oVarInfo = oInfo.colVars(sVarName)

            If oVarInfo.bDetermined Then
                oVarInfo.bReassign = True
            End If
            oVarInfo.bDetermined = True

            ' Merges the guard already recorded for the variable with the offsets on this right
            ' side.
            oVarInfo.oBarOffsetExpr = GetVarBarOffset(oVarInfo.oBarOffsetExpr, DetermineBarOffsetExpr(oInfo, oAssignment.RightExpression, True))

            oInfo.colVars.Remove(sVarName)
            oInfo.colVars.Add(sVarName, oVarInfo)
        Else
            sVarName = Nothing
        End If

        ' Any operator on the right side forces per-bar evaluation.
        bIsArray = IsOperatorExpression(oAssignment.RightExpression)
        If IsArrayExpression(oInfo, oAssignment.LeftExpression) Then
            ' A series target that receives a scalar value must be filled element by element.
            bIsArray = bIsArray Or Not IsArrayExpression(oInfo, oAssignment.RightExpression)

            If TypeOf oAssignment.LeftExpression Is CExprVariableReference AndAlso
                TypeOf oAssignment.RightExpression Is CExprVariableReference Then
                oArrayType1 = oInfo.colVars(DirectCast(oAssignment.LeftExpression, CExprVariableReference).VariableName).oType
                oArrayType2 = oInfo.colVars(DirectCast(oAssignment.RightExpression, CExprVariableReference).VariableName).oType
                ' Two variables whose types differ are copied element by element instead of being
                ' assigned as a whole.
                bIsArray = bIsArray Or Not (oArrayType1 Is oArrayType2)
            End If

        End If

        ' A scalar target that receives a series value reads it per bar.
        If Not IsArrayExpression(oInfo, oAssignment.LeftExpression) And
           IsArrayExpression(oInfo, oAssignment.RightExpression) Then
            bIsArray = True
        End If

        ' A target that appears in its own right side needs the previous bar's value, so it always
        ' runs per bar.
        If bSelfReferer Then
            bIsArray = True
        End If

        If bIsArray Then
            ' Pull out array indexing
            If Not UsesVariable(oAssignment.RightExpression, sVarName) Then
                aoExpr = oAssignment.RightExpression.TopExpressions
                For nIndex As Integer = 0 To aoExpr.Length - 1
                    PullSimpleExpressions(oInfo, oInfo.oParsed, False, aoExpr(nIndex), False)
                Next

                oAssignment.RightExpression.TopExpressions = aoExpr
            End If

            ' Add conditional for null variables
            oTempExpr = DetermineBarOffsetExpr(oInfo, oAssignment.RightExpression, True)

            ' Pull out bar functions
            ConvertToBarExpression(oInfo, (oAssignment), oInfo.oParsed, True, True, True, False)
            ' The guard was computed before ConvertToBarExpression rewrote the offsets, and it
            ' wraps the converted assignment.
            If oTempExpr IsNot Nothing Then
                oStatement0 = New CStatementIf(oTempExpr, oAssignment, Nothing)
            Else
                oStatement0 = oAssignment
            End If
            ' For a self-referencing target, the block first copies the previous bar's element.
            ' For x = x + Close, the converted x(Bar) = x(Bar) + Close(Bar) then starts from x(Bar
            ' - 1), so the value accumulates across bars.
            If bSelfReferer Then
                oStatement0 = AddPriorBarAssignment(sVarName, oStatement0)
            End If

            Return New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatement0, True)
        Else
            Return oAssignment
        End If
    End Function

    ''' <summary>
    ''' Returns the loop body preceded by one carry-over statement for each array variable assigned
    ''' at its top level, excluding parameters and the return variable, or returns the body
    ''' unchanged when there are none. Each carry-over assigns the variable its own value at bar
    ''' offset 1. The names are deduplicated and emitted in sorted, case-insensitive order, followed
    ''' by a blank line and then the original body as one block.
    ''' </summary>
    Private Shared Function AddPriorBarAssignments(oInfo As CParseInfo,
                                                   oVBA As CStatements) As CStatements

        ' If a variable is a bar series and reassigned then previous value is carried over into current bar

        AddPriorBarAssignments = New CStatements()
        ' A sorted, case-insensitive set of names; assigning by key keeps each name only once,
        ' however often it is assigned.
        Dim colVars As New SortedList(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        Dim aoStatements As CStatementBase()
        Dim oStatement As CStatementAssignment
        Dim aoStatementSeries As CStatementBase
        Dim oVarInfo As TypeDeclInfo
        Dim sVarName As String

        aoStatements = oVBA.Statements
        For nItem As Integer = 0 To aoStatements.Length - 1

            If TypeOf aoStatements(nItem) Is CStatementAssignment Then
                oStatement = DirectCast(aoStatements(nItem), CStatementAssignment)

                If TypeOf oStatement.LeftExpression Is CExprVariableReference Then
                    sVarName = DirectCast(oStatement.LeftExpression, CExprVariableReference).VariableName

                    ' The return variable is excluded, so its value is not carried over.
                    If StrComp(sVarName, GetReturnVarName(oInfo.oReturnType), CompareMethod.Text) <> 0 Then
                        oVarInfo = oInfo.colVars(sVarName)

                        If oVarInfo.oType.IsArray AndAlso Not oVarInfo.bParam Then
                            colVars(sVarName) = sVarName
                        End If
                    End If
                End If
            End If
        Next

        For Each sVarName In colVars.Values
            aoStatementSeries = New CStatementAssignment(New CExprVariableReference(sVarName),
                                                         New CExprOperator(New CExprVariableReference(sVarName), CExprOperator.enuOperator.enuBarOffset,
                                                                           New CExprLiteral("1")))
            aoStatementSeries.Comment = "' Assign prior value to the current bar"
            AddPriorBarAssignments.Add(aoStatementSeries)
        Next

        If AddPriorBarAssignments.Count > 0 Then
            AddPriorBarAssignments.Add(New CStatementLiteral(""))
            AddPriorBarAssignments.Add(oVBA)
        Else
            Return oVBA
        End If
    End Function

    ''' <summary>
    ''' Builds a block that copies element Bar - 1 into element Bar before oStatement runs. The Bar
    ''' &gt; 0 test keeps the first bar from reading index -1.
    ''' </summary>
    Private Shared Function AddPriorBarAssignment(ByVal sVarName As String,
                                                  ByVal oStatement As CStatementBase) As CStatements
        AddPriorBarAssignment = New CStatements
        Dim oStatement0 As CStatementBase
        oStatement0 = New CStatementIf(New CExprOperator(New CExprVariableReference("bar"),
                                                         CExprOperator.enuOperator.enuLarger, New CExprLiteral("0")),
                                       New CStatementAssignment(New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar")),
                                                                New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprOperator(New CExprVariableReference("Bar"),
                                                                                                                                              CExprOperator.enuOperator.enuSubstract, New CExprLiteral("1")))),
                               Nothing)
        oStatement0.Comment = "' Assign prior value to the current bar"
        AddPriorBarAssignment.Add(oStatement0)
        AddPriorBarAssignment.Add(oStatement)
    End Function

#Region " Check the Argument Types "

    ''' <summary>
    ''' Statement wrapper around the expression overload. The statement goes in as an expression and
    ''' is cast back, so any replacement made inside must itself be a statement, such as a
    ''' CStatements block or a bar loop.
    ''' </summary>
    Private Shared Function CheckArguments(oInfo As CParseInfo,
                                           oCode As CStatements,
                                           ByRef oStatement As CStatementBase,
                                           ByVal oExpectedType As Type,
                                           ByVal bInForLoop As Boolean,
                                           ByVal bRecurseStatements As Boolean) As Boolean
        Dim oExpr As CExprBase = oStatement
        Dim bReturn As Boolean = CheckArguments(oInfo, oCode, oExpr, oExpectedType, bInForLoop, bRecurseStatements)
        oStatement = DirectCast(oExpr, CStatementBase)
        Return bReturn
    End Function

    ''' <summary>
    ''' Walks a statement or expression and makes each value match the type its context expects,
    ''' lifting conversions into oCode through CheckArgumentsConvert. Assignment right sides are
    ''' checked against the target's type, If expressions against Boolean, and function arguments
    ''' against the parameter types from GetArgType. Returns True only when a self-referencing
    ''' assignment was rebuilt into a block or bar loop that replaces oExpr.
    ''' </summary>
    Private Shared Function CheckArguments(oInfo As CParseInfo,
                                             oCode As CStatements,
                           ByRef oExpr As CExprBase,
                           ByVal oExpectedType As Type,
                           ByVal bInForLoop As Boolean,
                           ByVal bRecurseStatements As Boolean) As Boolean

        Dim aoArgType As Type()
        Dim aoStatement As CStatements
        Dim aoStatementBase As CStatementBase()
        Dim aoExpr As CExprBase()
        Dim oAssignment As CStatementAssignment
        Dim oFuncCall As CExprFunctionCall
        Dim oRightExpr As CExprBase
        Dim oLeftExpr As CExprVariableReference
        Dim oType As Type
        Dim bArrayReturn As Boolean
        Dim bNeedIfExpr As Boolean

        If TypeOf oExpr Is CStatementBase Then

            If TypeOf oExpr Is CStatementAssignment Then
                oAssignment = DirectCast(oExpr, CStatementAssignment)
                oRightExpr = oAssignment.RightExpression

                If TypeOf oAssignment.LeftExpression Is CExprVariableReference Then
                    oLeftExpr = DirectCast(oAssignment.LeftExpression, CExprVariableReference)
                    ' Inside a bar loop, the right side is simply checked against the target
                    ' variable's type.
                    If bInForLoop Then
                        CheckArguments(oInfo, oCode, oRightExpr,
                                            oInfo.colVars(oLeftExpr.VariableName).oType, bInForLoop, bRecurseStatements)
                    Else
                        ' Outside a loop, a right side that does not read the target lifts its
                        ' conversions straight into oCode.
                        If Not UsesVariable(oRightExpr, oLeftExpr.VariableName) Then

                            CheckArguments(oInfo, oCode, oRightExpr,
                                           oInfo.colVars(oLeftExpr.VariableName).oType, bInForLoop, bRecurseStatements)
                        Else
                            ' A self-referencing assignment collects its conversions in a private
                            ' list, so they can be placed right before it in the same loop.
                            bNeedIfExpr = IsPlainSelfReferer(oInfo, oAssignment)

                            aoStatement = New CStatements
                            CheckArguments(oInfo, aoStatement, oRightExpr,
                                           oInfo.colVars(oLeftExpr.VariableName).oType, bInForLoop, bRecurseStatements)

                            If aoStatement.Count > 0 Then
                                ' Array targets that reference themselves get the previous bar's
                                ' element copied in first.
                                If bNeedIfExpr Then
                                    aoStatement = AddPriorBarAssignment(oLeftExpr.VariableName, aoStatement)
                                End If

                                ' Both sides are indexed by Bar, so the rebuilt assignment writes
                                ' one element per bar.
                                If oInfo.colVars(oLeftExpr.VariableName).oType.IsArray AndAlso
                                    IsArrayExpression(oInfo, oRightExpr) Then
                                    oRightExpr = New CExprArrayIndexer(oRightExpr, New CExprVariableReference("Bar"))
                                    oAssignment.LeftExpression = New CExprArrayIndexer(oLeftExpr, New CExprVariableReference("Bar"))
                                End If

                                oAssignment.RightExpression = oRightExpr
                                aoStatement.Add(oAssignment)

                                ' Inside a loop the block replaces the statement directly;
                                ' otherwise the block is wrapped in a bar loop.
                                If bInForLoop Then
                                    oExpr = aoStatement
                                Else
                                    oExpr = New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec,
                                                                  aoStatement, True)
                                End If

                                Return True
                            End If
                        End If
                    End If

                ElseIf TypeOf oAssignment.LeftExpression Is CExprFunctionCall Then
                    ' A target written as a call or indexer is checked against the return type
                    ' that the lookup gives for that name.
                    oFuncCall = DirectCast(oAssignment.LeftExpression, CExprFunctionCall)

                    bArrayReturn = GetArgType(oInfo, oFuncCall, aoArgType, oType)
                    CheckArguments(oInfo, oCode, oRightExpr, oType, bInForLoop, bRecurseStatements)

                ElseIf TypeOf oAssignment.LeftExpression Is CExprVariableReference Then
                    oType = oInfo.colVars(DirectCast(oAssignment.LeftExpression, CExprVariableReference).VariableName).oType
                    CheckArguments(oInfo, oCode, oRightExpr, oType, bInForLoop, bRecurseStatements)

                Else
                    ' Any other target accepts Object.
                    CheckArguments(oInfo, oCode, oRightExpr, GetType(Object), bInForLoop, bRecurseStatements)
                End If

                oAssignment.RightExpression = oRightExpr

            ElseIf TypeOf oExpr Is CStatementIf Then
                ' Convert if() expressions to bools
                aoExpr = oExpr.TopExpressions
                ' Each expression of the If, such as its condition, is expected to be Boolean.
                For nIndex As Integer = 0 To aoExpr.Length - 1
                    CheckArguments(oInfo, oCode, aoExpr(nIndex), GetType(Boolean), bInForLoop, bRecurseStatements)
                Next
                oExpr.TopExpressions = aoExpr

            ElseIf TypeOf oExpr Is CStatementCall Then
                ' A Call has no expected type. Its arguments are still checked against their
                ' parameter types below, while the final conversion step does nothing.
                CheckArguments(oInfo, oCode, DirectCast(oExpr, CStatementCall).TopExpressions(0),
                               Nothing, bInForLoop, bRecurseStatements)

            ElseIf TypeOf oExpr Is CStatementReturn Then
                CheckArguments(oInfo, oCode, DirectCast(oExpr, CStatementCall).TopExpressions(0),
                               oInfo.oReturnType, bInForLoop, bRecurseStatements)

            Else

            End If

            ' Recurse on all sub-statements
            If bRecurseStatements Then
                ' Each sub-statement gets its own list, and code it lifts is placed in a block
                ' just before it, so each conversion stays beside its use.
                aoStatementBase = DirectCast(oExpr, CStatementBase).TopStatements
                For nSub As Integer = 0 To aoStatementBase.Length - 1
                    aoStatement = New CStatements
                    CheckArguments(oInfo, aoStatement, (aoStatementBase(nSub)), Nothing, bInForLoop, bRecurseStatements)

                    If aoStatement.Count > 0 Then
                        aoStatement.Add(aoStatementBase(nSub))
                        aoStatementBase(nSub) = aoStatement
                    End If

                Next
                DirectCast(oExpr, CStatementBase).TopStatements = aoStatementBase
            End If

        End If

        If Not TypeOf oExpr Is CStatementBase Then

            ' If a function then determine the type of each argument by type
            If TypeOf oExpr Is CExprFunctionCall Then
                oFuncCall = DirectCast(oExpr, CExprFunctionCall)

                ' Each argument is checked against its parameter type, without statement
                ' recursion.
                bArrayReturn = GetArgType(oInfo, oFuncCall, aoArgType, oType)
                aoExpr = oExpr.TopExpressions

                For nSub As Integer = 0 To aoExpr.Length - 1
                    CheckArguments(oInfo, oCode, aoExpr(nSub), aoArgType(nSub), bInForLoop, False)
                Next
                oExpr.TopExpressions = aoExpr
            End If

            ' Finally the expression itself is converted to oExpectedType when needed.
            CheckArgumentsConvert(oInfo, oCode, oExpr, bInForLoop, False, oExpectedType)

        End If
        Return False
    End Function

    ''' <summary>
    ''' Makes oExpr usable where oExpectedType is wanted. A series variable in a scalar position is
    ''' indexed by Bar in place. A series built with operators, or any value whose type differs from
    ''' an expected array type, is computed into a new temporary declared in the preamble and filled
    ''' in oCode, and oExpr is replaced by that temporary.
    ''' </summary>
    Private Shared Sub CheckArgumentsConvert(oInfo As CParseInfo,
                                             oCode As CStatements,
                                             ByRef oExpr As CExprBase,
                                             ByVal bInForLoop As Boolean,
                                             ByVal bAddIfExpr As Boolean,
                                             ByVal oExpectedType As Type)

        Dim bConvertToArray As Boolean = False
        Dim oExprType As Type
        Dim oDeclVarRef As CExprBase
        Dim oVarName As CExprBase
        Dim oContructStatement As CStatementBase
        Dim aoParam As CExprBase()
        Dim sVarName As String
        Dim oFuncCall As CExprFunctionCall
        Dim aoParamType As Type()
        Dim oReturnType As Type
        Dim oBarOffsetExpr As CExprOperator

        ' Without an expected type, as for Call statements, nothing is converted.
        If oExpectedType Is Nothing Then Exit Sub

        ' The value's own type, read before any lifting changes oExpr.
        oExprType = DetermineReturnType(oInfo, oExpr)

        ' An operator expression whose value is a series is always converted, whatever the
        ' expected type.
        If TypeOf oExpr Is CExprOperator AndAlso IsArrayExpression(oInfo, oExpr) Then
            bConvertToArray = True

        ElseIf oExpectedType.IsArray Then
            ' An expected array of a different type also needs a temporary.
            If Not oExpectedType Is oExprType Then bConvertToArray = True
        ElseIf oExprType.IsArray Then
            ' An expected scalar with a series variable reads the variable at the current bar,
            ' with no temporary.
            If TypeOf oExpr Is CExprVariableReference Then
                If oExprType.IsArray AndAlso Not oExpectedType.IsArray Then
                    oExpr = New CExprArrayIndexer(oExpr, New CExprVariableReference("Bar"))
                End If
            End If
        Else

        End If

        If bConvertToArray Then

            ' Calls and operators first lift their own parts and have their arguments checked in
            ' loop mode, because the temporary will be filled inside a bar loop.
            If TypeOf oExpr Is CExprFunctionCall OrElse
                TypeOf oExpr Is CExprOperator Then
                PullFunctionCalls(oInfo, oCode, oExpr, bInForLoop)
                PullSimpleExpressions(oInfo, oCode, False, oExpr, bInForLoop)

                aoParam = oExpr.TopExpressions
                If TypeOf oExpr Is CExprFunctionCall Then
                    oFuncCall = DirectCast(oExpr, CExprFunctionCall)
                    GetArgType(oInfo, oFuncCall, aoParamType, Nothing)

                    For nIndex As Integer = 0 To aoParam.Length - 1
                        CheckArguments(oInfo, oCode, aoParam(nIndex), aoParamType(nIndex), True, False)
                    Next
                Else
                    For nIndex As Integer = 0 To aoParam.Length - 1
                        CheckArguments(oInfo, oCode, aoParam(nIndex), GetType(Object), True, False)
                    Next
                End If

                oExpr.TopExpressions = aoParam
            End If

            ' If lifting has already left a variable of exactly the expected type, no temporary is
            ' needed.
            If TypeOf oExpr Is CExprVariableReference Then
                If Not oInfo.colVars(DirectCast(oExpr, CExprVariableReference).VariableName).oType Is oExpectedType Then

                Else
                    Exit Sub
                End If
            End If

            ' The temporary takes the expected type, promoted to an array when the value is a
            ' series and the expected type is scalar. For example, an expected Single with a
            ' Single() value gives a Single() temporary that is read back as temp(Bar).
            oReturnType = oExpectedType
            If oExprType.IsArray And Not oReturnType.IsArray Then oReturnType = oReturnType.MakeArrayType

            If TypeOf oExpr Is CExprFunctionCall Then
                sVarName = UniqueName(oInfo, HungarianPrefix(oReturnType) &
                                            DirectCast(oExpr, CExprFunctionCall).FunctionName)
            Else
                sVarName = UniqueName(oInfo, HungarianPrefix(oReturnType) & "Expr")
            End If

            ' This guard is built from the offsets inside the value. When set, the fill runs only
            ' on bars where those offsets stay in range.
            oBarOffsetExpr = DetermineBarOffsetExpr(oInfo, oExpr, True)

            oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName,
                                                         True, False, False,
                                                         oReturnType, oBarOffsetExpr))

            oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oReturnType, enuAccess.enuDim, Nothing, "NumRec-1"))
            If oReturnType.IsArray Then
                ' An array temporary is written at index Bar.
                oDeclVarRef = New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar"))
            Else
                oDeclVarRef = New CExprVariableReference(sVarName)
            End If

            ' A series value is read at the current bar: operators are converted to per-bar form,
            ' and other series are indexed by Bar.
            If oExprType.IsArray Then
                If TypeOf oExpr Is CExprOperator Then
                    ConvertToBarExpression(oInfo, oExpr, oCode, bInForLoop, True, True, bAddIfExpr)
                    oVarName = oExpr
                Else
                    oVarName = New CExprArrayIndexer(oExpr, New CExprVariableReference("Bar"))
                End If
            Else
                oVarName = oExpr
            End If

            oContructStatement = New CStatementAssignment(oDeclVarRef, oVarName)
            If oBarOffsetExpr IsNot Nothing Then oContructStatement = New CStatementIf(oBarOffsetExpr, oContructStatement, Nothing)

            ' oParsed runs outside the main loop, so the fill gets its own bar loop; other blocks
            ' are already inside a loop.
            If oCode Is oInfo.oParsed Then
                oCode.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oContructStatement, True))
            Else
                oCode.Add(oContructStatement)
            End If

            ' A series temporary in a scalar position is read at the current bar; otherwise the
            ' temporary itself replaces the value.
            If oReturnType.IsArray And Not oExpectedType.IsArray Then
                oExpr = New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar"))
            Else
                oExpr = New CExprVariableReference(sVarName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Infers the type an expression yields. Calls take their type from the lookup, variables from
    ''' colVars, numeric literals are Single, and other literals go through delIsNETConstant or
    ''' become Object. Operators are typed by kind (Boolean, Single, or String for concatenation),
    ''' and indexers take the element type of what they index. An operator with any series operand
    ''' becomes the array of its type; for instance, a bar offset on Close gives Single, then
    ''' Single() because Close is an array.
    ''' </summary>
    Private Shared Function DetermineReturnType(oInfo As CParseInfo,
                                                oExpr As CExprBase) As Type
        Dim aoParamType As Type()
        Dim oType As Type
        Dim oFuncCall As CExprFunctionCall
        Dim oOper As CExprOperator

        If TypeOf oExpr Is CExprFunctionCall Then
            oFuncCall = DirectCast(oExpr, CExprFunctionCall)
            Dim bArrayRef As Boolean = GetArgType(oInfo, oFuncCall, aoParamType, oType)
        ElseIf TypeOf oExpr Is CExprVariableReference Then
            oType = oInfo.colVars(DirectCast(oExpr, CExprVariableReference).VariableName).oType
        ElseIf TypeOf oExpr Is CExprLiteral Then
            Dim sValue As String
            sValue = DirectCast(oExpr, CExprLiteral).LiteralData
            If CTokenize.IsNumber(sValue) Then
                oType = GetType(Single)
            Else
                ' The delegate may supply the type through its ByRef argument; otherwise the
                ' literal is Object.
                If oInfo.delIsNETConstant IsNot Nothing AndAlso oInfo.delIsNETConstant(sValue, oType) Then

                Else
                    oType = GetType(Object)
                End If
            End If

        ElseIf TypeOf oExpr Is CExprOperator Then
            oOper = DirectCast(oExpr, CExprOperator)

            If oOper.IsBooleanMath Then
                oType = GetType(Boolean)
            ElseIf oOper.IsNumericMath Then
                oType = GetType(Single)
            ElseIf oOper.Operand = CExprOperator.enuOperator.enuConcatenate Then
                oType = GetType(String)
            ElseIf oOper.Operand = CExprOperator.enuOperator.enuBarOffset Then
                oType = DetermineReturnType(oInfo, oOper.LeftExpression)
                ' An offset reads one element of its series, so the element type is taken before
                ' the array check below.
                If oType.IsArray Then oType = oType.GetElementType
            Else
                oType = GetType(Single)
            End If

            If IsArrayExpression(oInfo, oOper) Then oType = oType.MakeArrayType

        ElseIf TypeOf oExpr Is CExprArrayIndexer Then
            ' An indexer's type is the element type of its first child.
            oType = DetermineReturnType(oInfo, oExpr.TopExpressions(0))

            If oType.IsArray Then oType = oType.GetElementType

        Else
            ' Any other node defaults to Single.
            oType = GetType(Single)

        End If

        Return oType
    End Function

#End Region

#Region " Convert to Bar Expression "

    ''' <summary>
    ''' Statement wrapper like the one for CheckArguments: the statement goes in as an expression
    ''' and is cast back after conversion.
    ''' </summary>
    Private Shared Sub ConvertToBarExpression(oInfo As CParseInfo,
                                              ByRef oStatement As CStatementBase,
                                              oCode As CStatements,
                                              bInForLoop As Boolean,
                                              bRecurseStatements As Boolean,
                                              bConvertFunc As Boolean,
                                              bAddIfExpr As Boolean)
        Dim oExpr As CExprBase = oStatement
        ConvertToBarExpression(oInfo, oExpr, oCode, bInForLoop, bRecurseStatements,
                               bConvertFunc, bAddIfExpr)
        oStatement = DirectCast(oExpr, CStatementBase)
    End Sub

    ''' <summary>
    ''' Rewrites whole-series expressions into their value at the current bar. Series variables
    ''' become v(Bar), bar offsets become v(Bar - n), and series-returning calls are indexed by Bar,
    ''' while arguments that must stay whole are left as arrays or filled into array temporaries in
    ''' oCode. bConvertFunc decides whether the node itself is indexed; its children are indexed
    ''' unless the node is a Call statement. With bAddIfExpr, a statement is wrapped in an If built
    ''' from the offsets it reads.
    ''' </summary>
    Private Shared Sub ConvertToBarExpression(oInfo As CParseInfo,
                                              ByRef oExpr As CExprBase,
                                              oCode As CStatements,
                                              bInForLoop As Boolean,
                                              bRecurseStatements As Boolean,
                                              bConvertFunc As Boolean,
                                              bAddIfExpr As Boolean)

        Dim aoStatementBase As CStatementBase()
        Dim aoStatement As CStatements
        Dim aoExpr As CExprBase()
        Dim oBarOffsetExpr As CExprOperator
        Dim oOffsetVarExpr As CExprBase
        Dim oFuncCall As CExprFunctionCall
        Dim aoArgType As Type()
        Dim oOverallCondition As CExprBase = Nothing
        Dim oArrayType As Type
        Dim oAssignment As CStatementAssignment
        Dim oVarRef As CExprBase

        If oExpr Is Nothing Then Exit Sub

        If bAddIfExpr Then
            ' Computed before conversion, while the offset operators still exist.
            oOverallCondition = DetermineBarOffsetExpr(oInfo, oExpr, False)
        End If

        ' Pull out bar functions
        ' Look for any offset variables and convert them

        If TypeOf oExpr Is CExprOperator AndAlso
            DirectCast(oExpr, CExprOperator).Operand = CExprOperator.enuOperator.enuBarOffset Then
            ' For an offset, a compound series on the left is first lifted to a temporary and then
            ' converted without indexing, so the result indexes a plain array.
            oBarOffsetExpr = DirectCast(oExpr, CExprOperator)
            oVarRef = oBarOffsetExpr.LeftExpression

            PullSimpleExpressions(oInfo, oCode, False, oVarRef, bInForLoop)
            ConvertToBarExpression(oInfo, oVarRef, oCode, bInForLoop, False, False, False)

            oBarOffsetExpr.LeftExpression = oVarRef

            oOffsetVarExpr = oBarOffsetExpr.RightExpression
            ' An offset amount that is itself a series is converted to its current-bar value.
            If IsArrayExpression(oInfo, oOffsetVarExpr) Then ConvertToBarExpression(oInfo, oOffsetVarExpr, oCode, bInForLoop, True, True, False)

            If bConvertFunc Then
                ' For example, a bar offset of 2 on Close becomes Close(Bar - 2).
                oExpr = New CExprArrayIndexer(oBarOffsetExpr.LeftExpression,
                                             New CExprOperator(New CExprVariableReference("Bar"),
                                                               CExprOperator.enuOperator.enuSubstract, oOffsetVarExpr))
            End If

        ElseIf TypeOf oExpr Is CExprVariableReference Then
            ' Make sure we are working with the array variable not the current bar

            If oInfo.colVars(DirectCast(oExpr, CExprVariableReference).VariableName).oType.IsArray Then
                ' Only series variables are indexed; scalars are read as they are.
                If bConvertFunc Then
                    oExpr = New CExprArrayIndexer(oExpr, New CExprVariableReference("Bar"))
                End If
            End If

        ElseIf TypeOf oExpr Is CExprFunctionCall Then
            oFuncCall = DirectCast(oExpr, CExprFunctionCall)
            GetArgType(oInfo, oFuncCall, aoArgType, oArrayType)

            aoExpr = oExpr.TopExpressions
            For nParm As Integer = 0 To aoExpr.Length - 1
                ' A series passed where the parameter is scalar is converted to its current value,
                ' and it is indexed by Bar if it is still a series afterwards.
                If IsArrayExpression(oInfo, aoExpr(nParm)) And Not aoArgType(nParm).IsArray Then
                    ConvertToBarExpression(oInfo, aoExpr(nParm), oCode, bInForLoop, False, True, False)

                    If IsArrayExpression(oInfo, aoExpr(nParm)) And Not aoArgType(nParm).IsArray Then
                        aoExpr(nParm) = New CExprArrayIndexer(aoExpr(nParm), New CExprVariableReference("Bar"))
                    End If

                ElseIf Not IsArrayExpression(oInfo, aoExpr(nParm)) And aoArgType(nParm).IsArray Then
                    ' A scalar passed where the parameter is an array has its parts lifted first
                    ' and is then turned into an array temporary by CheckArgumentsConvert.
                    PullSimpleExpressions(oInfo, oCode, False, aoExpr(nParm), bInForLoop)
                    PullFunctionCalls(oInfo, oCode, aoExpr, bInForLoop)
                    CheckArgumentsConvert(oInfo, oCode, aoExpr(nParm), bInForLoop, True, aoArgType(nParm))
                Else
                    ' When the types already match, non-literal arguments still have their inner
                    ' arguments checked; literals are left alone.
                    If Not TypeOf aoExpr(nParm) Is CExprLiteral Then
                        CheckArguments(oInfo, oCode, aoExpr(nParm), aoArgType(nParm), bInForLoop, False)
                    End If
                End If

            Next

            oExpr.TopExpressions = aoExpr

            ' A call that returns a series is read at the current bar.
            If bConvertFunc AndAlso oArrayType.IsArray Then
                oExpr = New CExprArrayIndexer(oFuncCall, New CExprVariableReference("Bar"))
            End If

        ElseIf TypeOf oExpr Is CExprArrayIndexer AndAlso DirectCast(oExpr, CExprArrayIndexer).IsBarExpression Then

            ' For an indexer flagged as a bar expression, the children of its first child are
            ' converted and the indexer itself stays in place.
            aoExpr = oExpr.TopExpressions(0).TopExpressions
            For nExpr As Integer = 0 To aoExpr.Length - 1
                ConvertToBarExpression(oInfo, aoExpr(nExpr), oCode, bInForLoop, bRecurseStatements, Not TypeOf oExpr Is CStatementCall, False)
            Next

            oExpr.TopExpressions(0).TopExpressions = aoExpr

        Else
            ' Recurse on all sub statements
            aoExpr = oExpr.TopExpressions

            For nExpr As Integer = 0 To aoExpr.Length - 1
                ' Children are indexed by Bar unless this node is a Call statement.
                ConvertToBarExpression(oInfo, aoExpr(nExpr), oCode, bInForLoop, bRecurseStatements, Not TypeOf oExpr Is CStatementCall, False)
            Next

            oExpr.TopExpressions = aoExpr
        End If

        If TypeOf oExpr Is CStatementBase Then

            ' Only works for variables defined on this statement but will cover 93% of the cases...
            If TypeOf oExpr Is CStatementAssignment Then
                oAssignment = DirectCast(oExpr, CStatementAssignment)

                ' An assignment whose right side is still a series after conversion reads its
                ' current-bar element.
                If IsArrayExpression(oInfo, oAssignment.RightExpression) Then
                    oAssignment.RightExpression = New CExprArrayIndexer(oAssignment.RightExpression, New CExprVariableReference("Bar"))
                End If
            End If

            ' Each sub-statement converts into its own list, and lifted code is placed in a block
            ' directly before it.
            If bRecurseStatements Then
                aoStatementBase = DirectCast(oExpr, CStatementBase).TopStatements
                For nSub As Integer = 0 To aoStatementBase.Length - 1
                    aoStatement = New CStatements
                    ConvertToBarExpression(oInfo, aoStatementBase(nSub), aoStatement, bInForLoop, bRecurseStatements, True, bAddIfExpr)

                    If aoStatement.Count > 0 Then
                        aoStatement.Add(aoStatementBase(nSub))
                        aoStatementBase(nSub) = aoStatement
                    End If
                Next
                DirectCast(oExpr, CStatementBase).TopStatements = aoStatementBase
            End If

            ' A single statement gets the guard; a block of statements is not wrapped.
            If oOverallCondition IsNot Nothing AndAlso
                Not TypeOf oExpr Is CStatements Then
                oExpr = New CStatementIf(oOverallCondition, oExpr, Nothing)
            End If
        End If
    End Sub

#End Region

#Region " Argument Type Functions "

    ''' <summary>
    ''' Prepares a call's arguments for per-bar evaluation and reports whether any argument was
    ''' converted to its current-bar value. Arguments are converted when the function does not
    ''' return a series, or when a series is passed to a scalar parameter. Afterwards, any variable
    ''' argument whose array-ness differs from its parameter, and any non-series value given to an
    ''' array parameter, is copied into a new temporary of the parameter's type in oParsed, filled
    ''' per bar when that type is an array.
    ''' </summary>
    Private Shared Function ConvertArgumentsToBarExpression(oInfo As CParseInfo,
                                                            oFunc As CExprFunctionCall,
                                                            bAddIfExpr As Boolean) As Boolean
        Dim aoArgType As Type()
        Dim oFuncReturnType As Type
        Dim bArrayReturn As Boolean
        Dim bReturn As Boolean = False
        Dim aoExpr As CExprBase()
        Dim sVarName As String
        Dim bConvert As Boolean

        bArrayReturn = GetArgType(oInfo, oFunc, aoArgType, oFuncReturnType)
        aoExpr = oFunc.TopExpressions

        For nParam As Integer = 0 To oFunc.NumParameters - 1
            bConvert = False
            ' Reads as Not bArrayReturn OrElse (scalar parameter AndAlso series argument), since
            ' AndAlso binds tighter.
            If Not bArrayReturn OrElse Not aoArgType(nParam).IsArray AndAlso IsArrayExpression(oInfo, aoExpr(nParam)) Then
                bReturn = True
                ConvertToBarExpression(oInfo, aoExpr(nParam), oInfo.oParsed, True, True, True, bAddIfExpr)
            End If

            ' A variable whose type differs from the parameter needs a copy only when one of the
            ' two is an array.
            If TypeOf aoExpr(nParam) Is CExprVariableReference AndAlso
                Not aoArgType(nParam) Is oInfo.colVars(DirectCast(aoExpr(nParam), CExprVariableReference).VariableName).oType Then
                If aoArgType(nParam).IsArray OrElse
                    oInfo.colVars(DirectCast(aoExpr(nParam), CExprVariableReference).VariableName).oType.IsArray Then bConvert = True
            End If

            If bConvert OrElse aoArgType(nParam).IsArray AndAlso Not IsArrayExpression(oInfo, aoExpr(nParam)) Then
                sVarName = UniqueName(oInfo, HungarianPrefix(aoArgType(nParam)) & oFunc.FunctionName.ToUpper)
                oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName, True, False, False, aoArgType(nParam), DetermineBarOffsetExpr(oInfo, oFunc, True)))

                If aoArgType(nParam).IsArray Then
                    oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, aoArgType(nParam), enuAccess.enuDim, Nothing, "NumRec-1"))
                    oInfo.oParsed.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec,
                               New CStatementAssignment(New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar")),
                                                        aoExpr(nParam)), True))
                Else
                    oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, aoArgType(nParam), enuAccess.enuDim, Nothing, Nothing))
                    oInfo.oParsed.Add(New CStatementAssignment(New CExprVariableReference(sVarName), aoExpr(nParam)))
                End If
                ' The argument now refers to the temporary.
                aoExpr(nParam) = New CExprVariableReference(sVarName)
            End If
        Next
        oFunc.TopExpressions = aoExpr
        Return bReturn
    End Function

    ''' <summary>
    ''' Combines every distinct bar-offset guard found in oExpr into one AndAlso chain of clones, in
    ''' the order found, or returns Nothing when the expression reads no offset. For example,
    ''' offsets of 1 and 2 give Bar - 1 &gt;= 0 AndAlso Bar - 2 &gt;= 0. bRecurseStatements also
    ''' searches nested statements.
    ''' </summary>
    Private Shared Function DetermineBarOffsetExpr(oInfo As CParseInfo,
                                                   oExpr As CExprBase,
                                                   bRecurseStatements As Boolean) As CExprOperator
        Dim aoIfTest As CExprOperator() = New CExprOperator() {}
        Dim oFullTest As CExprOperator = Nothing
        Dim oFalseTest As CExprOperator

        DetermineBarOffsetExpr(oInfo, oExpr, bRecurseStatements, aoIfTest)

        For nItem As Integer = 0 To aoIfTest.Length - 1
            oFalseTest = aoIfTest(nItem).Clone
            If nItem = 0 Then
                oFullTest = oFalseTest
            Else
                oFullTest = New CExprOperator(oFullTest, CExprOperator.enuOperator.enuANDALSO, oFalseTest)
            End If
        Next

        Return oFullTest
    End Function

    ''' <summary>
    ''' Collector that appends to aoIfTest one guard for each new bar-offset operator in the tree. A
    ''' non-negative numeric literal offset n gives Bar - n &gt;= 0. Any other offset, whose sign
    ''' cannot be read from a literal, also requires the offset itself to be at least 0.
    ''' </summary>
    Private Shared Sub DetermineBarOffsetExpr(oInfo As CParseInfo,
                                              oExpr As CExprBase,
                                              bRecurseStatements As Boolean,
                                              ByRef aoIfTest As CExprOperator())
        Dim oBarOffsetExpr As CExprOperator = Nothing
        Dim oConditionalExpr As CExprOperator = Nothing
        Dim oOffsetExpr As CExprBase
        Dim aoExpr As CExprBase()
        Dim bUnique As Boolean = True

        If TypeOf oExpr Is CExprOperator Then
            oConditionalExpr = DirectCast(oExpr, CExprOperator)

            If oConditionalExpr.Operand = CExprOperator.enuOperator.enuBarOffset Then

                ' An offset amount that is a series is first converted to its current-bar value,
                ' with lifted code going to oParsed.
                If IsArrayExpression(oInfo, oConditionalExpr.RightExpression) Then
                    oOffsetExpr = oConditionalExpr.RightExpression
                    ConvertToBarExpression(oInfo, oOffsetExpr, oInfo.oParsed, False, True, True, False)
                Else
                    oOffsetExpr = oConditionalExpr.RightExpression
                End If

                If TypeOf oOffsetExpr Is CExprLiteral AndAlso
                    IsNumeric(oOffsetExpr.GenerateCode) AndAlso CSng(oOffsetExpr.GenerateCode) >= 0 Then
                    ' For an offset of 3 this is Bar - 3 >= 0, which holds once Bar reaches 3.
                    oBarOffsetExpr = New CExprOperator(New CExprOperator(New CExprVariableReference("Bar"),
                                                                         CExprOperator.enuOperator.enuSubstract, oOffsetExpr),
                                                       CExprOperator.enuOperator.enuLargerOrEqual, New CExprLiteral("0"))
                Else
                    ' For a variable offset k this is Bar - k >= 0 AndAlso k >= 0.
                    oBarOffsetExpr = New CExprOperator(New CExprOperator(New CExprOperator(New CExprVariableReference("Bar"), CExprOperator.enuOperator.enuSubstract, oOffsetExpr), CExprOperator.enuOperator.enuLargerOrEqual, New CExprLiteral("0")),
                                                       CExprOperator.enuOperator.enuANDALSO, New CExprOperator(oOffsetExpr, CExprOperator.enuOperator.enuLargerOrEqual,
                                                                                                               New CExprLiteral("0")))
                End If
            End If
        End If

        ' Only add unique if/then expressions
        If oBarOffsetExpr IsNot Nothing Then
            ' A guard is skipped when an existing one compares equal, or when either one's
            ' generated text contains the other's.
            oBarOffsetExpr = oBarOffsetExpr.Clone
            For nStatement As Integer = 0 To aoIfTest.Length - 1
                If aoIfTest(nStatement).CompareTo(oBarOffsetExpr) = 0 OrElse
                    aoIfTest(nStatement).GenerateCode.Contains(oBarOffsetExpr.GenerateCode) OrElse
                        oBarOffsetExpr.GenerateCode.Contains(aoIfTest(nStatement).GenerateCode) Then
                    bUnique = False
                    Exit For
                End If
            Next

            If bUnique Then
                ' Grows the array by one and stores the clone at the end.
                ReDim Preserve aoIfTest(aoIfTest.Length)
                aoIfTest(aoIfTest.Length - 1) = oBarOffsetExpr
            End If
        End If

        ' Children are searched after the node itself, so outer guards come first in the chain.
        aoExpr = oExpr.TopExpressions

        For nExpr As Integer = 0 To aoExpr.Length - 1
            DetermineBarOffsetExpr(oInfo, aoExpr(nExpr), bRecurseStatements, aoIfTest)
        Next

        If bRecurseStatements Then

            If TypeOf oExpr Is CStatementBase Then
                ' Nested statements are searched through Statements.
                Dim aoStatement As CStatementBase() = DirectCast(oExpr, CStatementBase).Statements

                For nStatement As Integer = 0 To aoStatement.Length - 1
                    DetermineBarOffsetExpr(oInfo, aoStatement(nStatement), bRecurseStatements, aoIfTest)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides how the script's return value reaches oReturnCode. When there is a return type and
    ''' the body ends with a Return, no other Return appears at the top level or among the
    ''' statements of an earlier top-level statement, and the returned value is a variable or simple
    ''' call of exactly the return type, that Return is moved out of the loop as it is. Otherwise
    ''' each Return becomes an assignment to the return variable plus Goto ReturnLabel, and
    ''' oReturnCode returns that variable.
    ''' </summary>
    Private Shared Sub ProcessReturn(oInfo As CParseInfo, oVBA As CStatements)
        Dim oReturnStatement As CStatementReturn
        Dim oVariableReference As CExprVariableReference
        Dim oFuncCall As CExprFunctionCall
        Dim aoArgType As Type()
        Dim oType As Type = Nothing
        Dim bReturnable As Boolean = False
        Dim bHasEmbeddedReturns As Boolean = False
        Dim aoStatements As CStatementBase()
        Dim aoNested As CStatementBase()

        ' Drops empty statements first, so the last entry is the real last statement.
        oVBA.RemoveEmpty()

        If oInfo.oReturnType Is Nothing Then
            ' No return statement
        Else
            aoStatements = oVBA.TopStatements
            ' The simple path needs the final top-level statement to be the Return.
            If aoStatements.Length > 0 AndAlso TypeOf aoStatements(aoStatements.Length - 1) Is CStatementReturn Then
                ' Make sure that there is something complicated in the way of a return statement
                oReturnStatement = DirectCast(aoStatements(aoStatements.Length - 1), CStatementReturn)

                ' Earlier statements are scanned for another Return at the top level or among
                ' their own statements; any such Return rules out the simple path.
                For nStatement As Integer = 0 To aoStatements.Length - 2
                    If TypeOf aoStatements(nStatement) Is CStatementReturn Then
                        bHasEmbeddedReturns = True
                        Exit For
                    Else
                        aoNested = aoStatements(nStatement).Statements
                        For nNested As Integer = 0 To aoNested.Length - 1
                            If TypeOf aoNested(nNested) Is CStatementReturn Then
                                bHasEmbeddedReturns = True
                                Exit For
                            End If
                        Next
                    End If
                Next

                If bHasEmbeddedReturns Then
                    ' Sorry, statement too complicated

                Else
                    If TypeOf oReturnStatement.ReturnExpression Is CExprFunctionCall Then

                        oFuncCall = DirectCast(oReturnStatement.ReturnExpression, CExprFunctionCall)
                        ' A call qualifies only when its arguments need no conversion
                        ' (IsSimpleFunction), the lookup returns True, and its return type is
                        ' exactly the function's return type.
                        If IsSimpleFunction(oInfo, oFuncCall) Then
                            If GetArgType(oInfo, oFuncCall, aoArgType, oType) AndAlso
                                oType Is oInfo.oReturnType Then
                                bReturnable = True
                            End If
                        End If

                    ElseIf TypeOf oReturnStatement.ReturnExpression Is CExprVariableReference Then
                        oVariableReference = DirectCast(oReturnStatement.ReturnExpression, CExprVariableReference)
                        oType = oInfo.colVars(oVariableReference.VariableName).oType
                        bReturnable = True

                    Else

                    End If

                    ' For a call, bReturnable already required a matching type; for a variable,
                    ' its declared type must match here.
                    If bReturnable AndAlso oType Is oInfo.oReturnType Then
                        oInfo.oReturnCode.Add(aoStatements(aoStatements.Length - 1))
                        oVBA.Remove(aoStatements.Length - 1)

                        Exit Sub
                    End If
                End If
            End If

            ' In all other cases put all returns into one code block
            ProcessReturn(oVBA, oInfo.oReturnType)
            ' The return code hands back the return variable that the rewritten returns assign
            ' inside the loop.
            oInfo.oReturnCode.Add(New CStatementReturn(New CExprVariableReference(GetReturnVarName(oInfo.oReturnType))))
        End If
    End Sub

    ''' <summary>
    ''' Replaces each Return in the tree with a block that assigns its value to the return variable
    ''' and jumps to ReturnLabel. Baronize places that label at the end of the loop body, so the
    ''' current bar ends there.
    ''' </summary>
    Private Shared Sub ProcessReturn(ByRef oStatement As CStatementBase, oReturnType As Type)
        Dim oStatements As CStatements
        Dim oReturnValue As CExprBase
        Dim aoTopStatement As CStatementBase()

        If TypeOf oStatement Is CStatementReturn Then
            oReturnValue = DirectCast(oStatement, CStatementReturn).ReturnExpression
            oStatements = New CStatements()

            oStatements.Add(New CStatementAssignment(New CExprVariableReference(GetReturnVarName(oReturnType)), oReturnValue))
            oStatements.Add(New CStatementGoto("ReturnLabel"))
            oStatement = oStatements

        Else
            aoTopStatement = oStatement.TopStatements
            For nStatement As Integer = 0 To aoTopStatement.Length - 1
                ProcessReturn(aoTopStatement(nStatement), oReturnType)
            Next
            oStatement.TopStatements = aoTopStatement
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Adds Bar as the first argument of every Call statement whose name starts with _plot,
    ''' ignoring case, so a call with two arguments ends up with three: Bar followed by the original
    ''' two. Other statements are searched for nested calls, and the new call keeps the original
    ''' source line number.
    ''' </summary>
    Private Shared Sub ProcessPlotCalls(ByRef oStatement As CStatementBase)
        Dim oFuncCall As CStatementCall
        Dim oPlotCall As CExprFunctionCall
        Dim aoParam As CExprBase()
        Dim aoStatements As CStatementBase()

        If TypeOf oStatement Is CStatementCall Then
            oFuncCall = DirectCast(oStatement, CStatementCall)
            If oFuncCall.FunctionName.StartsWith("_plot", StringComparison.CurrentCultureIgnoreCase) Then
                oPlotCall = DirectCast(oFuncCall.TopExpressions(0), CExprFunctionCall)

                aoParam = oPlotCall.TopExpressions
                ' Grows the array by one and shifts each argument one place to the right, walking
                ' from the end so nothing is overwritten.
                ReDim Preserve aoParam(aoParam.Length)
                For nIndex As Integer = aoParam.Length - 1 To 1 Step -1
                    aoParam(nIndex) = aoParam(nIndex - 1)
                Next
                ' Bar becomes the new first argument.
                aoParam(0) = New CExprVariableReference("Bar")
                oPlotCall = New CExprFunctionCall(oPlotCall.FunctionName, aoParam)
                oStatement = New CStatementCall(oPlotCall)
                oStatement.SourceLineNumber = oFuncCall.SourceLineNumber
            End If
        Else
            aoStatements = oStatement.TopStatements
            For nStatement As Integer = 0 To aoStatements.Length - 1
                ProcessPlotCalls(aoStatements(nStatement))
            Next
            oStatement.TopStatements = aoStatements
        End If
    End Sub

    ''' <summary>
    ''' Declares the price series Open, High, Low, Close and Volume as Single arrays taken from
    ''' SymbolData, plus NumRec, the loop counter Bar and, when there is a return type, the return
    ''' array bounded by NumRec-1. Also puts at the start of oParsed a block that shrinks the five
    ''' arrays to NumRec elements when Close is longer, and finally registers the default variables
    ''' in colVars.
    ''' </summary>
    Private Shared Sub AddPreamble(oInfo As CParseInfo)
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("Open", GetType(Single()), enuAccess.enuDim, New CExprLiteral("SymbolData.ArrOpen")))
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("High", GetType(Single()), enuAccess.enuDim, New CExprLiteral("SymbolData.ArrHigh")))
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("Low", GetType(Single()), enuAccess.enuDim, New CExprLiteral("SymbolData.ArrLow")))
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("Close", GetType(Single()), enuAccess.enuDim, New CExprLiteral("SymbolData.ArrClose")))
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("Volume", GetType(Single()), enuAccess.enuDim, New CExprLiteral("SymbolData.ArrVolume")))

        oInfo.oPreamble.Add(New CStatementVariableDeclaration("NumRec", GetType(Int32), enuAccess.enuDim, New CExprLiteral("SymbolData.NumRec")))
        ' Bar is declared without a value; the bar loops assign it.
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("Bar", GetType(Int32), enuAccess.enuDim, Nothing))

        If oInfo.oReturnType IsNot Nothing Then oInfo.oPreamble.Add(New CStatementVariableDeclaration(GetReturnVarName(oInfo.oReturnType),
                                                                                                      oInfo.oReturnType, enuAccess.enuDim, Nothing, "NumRec-1"))

        oInfo.oParsed.Add(New CStatementLiteral("' In certain cases the arrays are bigger than actual number of records. Resize them so they are correct."))
        ' All five arrays are resized based on the length of Close alone.
        oInfo.oParsed.Add(New CStatementLiteral("If NumRec < Close.Length Then"))
        oInfo.oParsed.Add(New CStatementLiteral("    ReDim Preserve Open(NumRec-1)"))
        oInfo.oParsed.Add(New CStatementLiteral("    ReDim Preserve High(NumRec-1)"))
        oInfo.oParsed.Add(New CStatementLiteral("    ReDim Preserve Low(NumRec-1)"))
        oInfo.oParsed.Add(New CStatementLiteral("    ReDim Preserve Close(NumRec-1)"))
        oInfo.oParsed.Add(New CStatementLiteral("    ReDim Preserve Volume(NumRec-1)"))
        oInfo.oParsed.Add(New CStatementLiteral("End If"))
        oInfo.oParsed.Add(New CStatementLiteral(""))

        ' Defaults go into colVars last, after DetermineVariableType has emptied the list.
        SetDefaultVariables(oInfo.colVars, oInfo.oReturnType)

    End Sub

    ''' <summary>
    ''' Determine if all of the variables in an expressions have previously been determined
    ''' </summary>
    Private Shared Function IsDetermined(oInfo As CParseInfo, oExpr As CExprBase) As Boolean
        ' Overload without a root argument, so every variable is checked, including any assignment
        ' target.
        Return IsDetermined(oInfo, oExpr, Nothing)
    End Function

    ''' <summary>
    ''' True when every variable in the expression is either settled and not reassigned, or never
    ''' assigned. A name missing from colVars makes the result False, as does any node kind other
    ''' than literals, variables, calls, operators and indexers. sRootArgument is exempt from the
    ''' check and is compared case-insensitively under Option Compare Text.
    ''' </summary>
    Private Shared Function IsDetermined(oInfo As CParseInfo,
                                         oExpr As CExprBase,
                                         sRootArgument As String) As Boolean
        Dim bDetermined As Boolean = True
        Dim sVarName As String
        Dim oVarType As TypeDeclInfo
        Dim aoSubExpr As CExprBase()

        If TypeOf oExpr Is CExprLiteral Then
        ElseIf TypeOf oExpr Is CExprVariableReference Then
            sVarName = DirectCast(oExpr, CExprVariableReference).VariableName

            If Not oInfo.colVars.ContainsKey(sVarName) Then
                ' Must actually be a hard coded function call
                Return False
            Else
                oVarType = oInfo.colVars(sVarName)

                If Not sVarName = sRootArgument Then
                    If Not oVarType.bDetermined And Not oVarType.bNeverAssigned Then
                        Return False
                    ElseIf oVarType.bReassign Then
                        Return False
                    End If
                End If
            End If

        ElseIf TypeOf oExpr Is CExprFunctionCall Then

        ElseIf TypeOf oExpr Is CExprOperator Then

        ElseIf TypeOf oExpr Is CExprArrayIndexer Then

        Else
            Return False
        End If

        aoSubExpr = oExpr.TopExpressions
        For nIndex As Integer = 0 To aoSubExpr.Length - 1
            If Not IsDetermined(oInfo, aoSubExpr(nIndex), sRootArgument) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Reports whether any statement in oStatement assigns a variable that oExpr writes or reads.
    ''' For the candidate at index nItem, only its own nested statements are searched. When oExpr is
    ''' an assignment, its target is excluded from the check of its right side, so x = x + 1 alone
    ''' in the body gives False.
    ''' </summary>
    Private Shared Function AnyCodeAssignments(oExpr As CExprBase,
                                               sExcludeVar As String,
                                               oStatement As CStatementBase,
                                               nItem As Integer) As Boolean
        Dim aoStatementBase As CStatementBase()
        Dim aoExpr As CExprBase()
        Dim oExpr2 As CExprBase
        Dim oAssignment As CStatementAssignment
        Dim sVarName As String

        If TypeOf oExpr Is CExprVariableReference Then
            sVarName = DirectCast(oExpr, CExprVariableReference).VariableName

            If TypeOf oStatement Is CStatementAssignment AndAlso
                sVarName <> sExcludeVar Then

                oExpr2 = DirectCast(oStatement, CStatementAssignment).LeftExpression
                If TypeOf oExpr2 Is CExprVariableReference AndAlso
                    StrComp(DirectCast(oExpr2, CExprVariableReference).VariableName, sVarName, CompareMethod.Text) = 0 Then
                    Return True
                End If

            Else
                aoStatementBase = oStatement.TopStatements

                For nIndex As Integer = 0 To aoStatementBase.Length - 1
                    If nIndex = nItem Then
                        For Each oStatement0 As CStatementBase In aoStatementBase(nIndex).TopStatements
                            If AnyCodeAssignments(oExpr, sExcludeVar, oStatement0, -1) Then Return True
                        Next

                    Else
                        If AnyCodeAssignments(oExpr, sExcludeVar, aoStatementBase(nIndex), -1) Then Return True
                    End If
                Next
            End If

        ElseIf TypeOf oExpr Is CStatementAssignment Then
            oAssignment = DirectCast(oExpr, CStatementAssignment)

            If TypeOf oAssignment.LeftExpression Is CExprVariableReference Then
                sVarName = DirectCast(oAssignment.LeftExpression, CExprVariableReference).VariableName

                If AnyCodeAssignments(oAssignment.LeftExpression, Nothing, oStatement, nItem) Then Return True
                If AnyCodeAssignments(oAssignment.RightExpression, sVarName, oStatement, nItem) Then Return True
            Else
                If AnyCodeAssignments(oAssignment.RightExpression, Nothing, oStatement, nItem) Then Return True
            End If

        Else

            aoExpr = oExpr.TopExpressions
            For nIndex As Integer = 0 To aoExpr.Length - 1
                If AnyCodeAssignments(aoExpr(nIndex), sExcludeVar, oStatement, nItem) Then
                    Return True
                End If
            Next

            If TypeOf oExpr Is CStatementBase Then
                aoStatementBase = DirectCast(oExpr, CStatementBase).TopStatements
                For nIndex As Integer = 0 To aoStatementBase.Length - 1
                    If AnyCodeAssignments(aoStatementBase(nIndex), Nothing, oStatement, nItem) Then
                        Return True
                    End If
                Next
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Reports whether a variable read in oExpr is assigned by oStatement or, for a block, by its
    ''' statements from the first up to and including index nItem; all of them are searched when
    ''' nItem is -1.
    ''' </summary>
    Private Shared Function PriorCodeAssigns(oExpr As CExprBase, oStatement As CStatementBase, nItem As Integer) As Boolean
        Dim aoStatement As CStatementBase()
        Dim aoExpr As CExprBase()
        Dim oLeftExpr As CExprBase
        Dim oStatements As CStatements
        Dim sVarName As String
        Dim nEndPoint As Integer

        If TypeOf oExpr Is CExprVariableReference Then
            sVarName = DirectCast(oExpr, CExprVariableReference).VariableName

            If TypeOf oStatement Is CStatementAssignment Then
                oLeftExpr = DirectCast(oStatement, CStatementAssignment).LeftExpression
                If TypeOf oLeftExpr Is CExprVariableReference AndAlso
                    StrComp(DirectCast(oLeftExpr, CExprVariableReference).VariableName, sVarName, CompareMethod.Text) = 0 Then
                    Return True
                End If

            ElseIf TypeOf oStatement Is CStatements Then
                oStatements = DirectCast(oStatement, CStatements)
                If nItem = -1 Then
                    nEndPoint = oStatements.Count - 1
                Else
                    nEndPoint = nItem
                End If

                For nIndex As Integer = 0 To nEndPoint
                    If PriorCodeAssigns(oExpr, oStatements(nIndex), -1) Then Return True
                Next

            Else
                aoStatement = oStatement.TopStatements

                For nIndex As Integer = 0 To aoStatement.Length - 1
                    If PriorCodeAssigns(oExpr, aoStatement(nIndex), -1) Then Return True
                Next
            End If

        End If

        aoExpr = oExpr.TopExpressions

        For nIndex As Integer = 0 To aoExpr.Length - 1
            If PriorCodeAssigns(aoExpr(nIndex), oStatement, nItem) Then
                Return True
            End If
        Next

        If TypeOf oExpr Is CStatementBase Then
            aoStatement = DirectCast(oExpr, CStatementBase).TopStatements
            For nIndex As Integer = 0 To aoStatement.Length - 1
                If PriorCodeAssigns(aoStatement(nIndex), oStatement, nItem) Then Return True
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' True when the tree holds no variable reference, so 2 * 3 counts as literal and Close * 2
    ''' does not. A call with only literal arguments also counts as literal.
    ''' </summary>
    Private Shared Function IsLiteralExpression(oExpr As CExprBase) As Boolean
        If TypeOf oExpr Is CExprVariableReference Then
            Return False
        Else
            For Each oExpr2 As CExprBase In oExpr.TopExpressions
                If Not IsLiteralExpression(oExpr2) Then
                    Return False
                End If
            Next

            Return True
        End If
    End Function

    ''' <summary>
    ''' True for a call whose every argument already has its parameter's exact type without
    ''' conversion. Literals are allowed only for scalar parameters, variables must be of exactly
    ''' the parameter type, and nested calls must be simple themselves and return exactly that type.
    ''' Operators, indexers and other argument kinds give False, and a call without arguments is
    ''' simple.
    ''' </summary>
    Private Shared Function IsSimpleFunction(oInfo As CParseInfo, oExpr As CExprBase) As Boolean
        Dim oFunc As CExprFunctionCall
        Dim aoExpr As CExprBase()
        Dim aoArgType As Type()
        Dim oFunctionType As Type
        Dim oFunc2 As CExprFunctionCall
        Dim aoArgType2 As Type()
        Dim oVarRef As CExprVariableReference
        Dim oFunctionType2 As Type

        If Not TypeOf oExpr Is CExprFunctionCall Then Return False

        oFunc = DirectCast(oExpr, CExprFunctionCall)
        GetArgType(oInfo, oFunc, aoArgType, oFunctionType)

        aoExpr = oFunc.TopExpressions
        For n As Integer = 0 To aoExpr.Length - 1
            Select Case True

                Case TypeOf aoExpr(n) Is CExprOperator
                    Return False

                Case TypeOf aoExpr(n) Is CExprArrayIndexer
                    Return False

                Case TypeOf aoExpr(n) Is CExprLiteral
                    If aoArgType(n).IsArray Then Return False

                Case TypeOf aoExpr(n) Is CExprVariableReference
                    oVarRef = DirectCast(aoExpr(n), CExprVariableReference)
                    If Not aoArgType(n) Is oInfo.colVars(oVarRef.VariableName).oType Then
                        Return False
                    End If

                Case TypeOf aoExpr(n) Is CExprFunctionCall
                    oFunc2 = DirectCast(aoExpr(n), CExprFunctionCall)
                    If Not IsSimpleFunction(oInfo, oFunc2) Then Return False

                    GetArgType(oInfo, oFunc2, aoArgType2, oFunctionType2)
                    If Not aoArgType(n) Is oFunctionType2 Then Return False

                Case Else
                    Return False
            End Select

        Next

        Return True
    End Function

    ''' <summary>
    ''' True when no function call appears anywhere in the tree.
    ''' </summary>
    Private Shared Function IsSimpleExpression(oExpr As CExprBase) As Boolean

        If TypeOf oExpr Is CExprFunctionCall Then
            Return False

        Else
            For Each oExpr2 As CExprBase In oExpr.TopExpressions
                If Not IsSimpleExpression(oExpr2) Then
                    Return False
                End If
            Next

            Return True
        End If
    End Function

    ''' <summary>
    ''' True when an operator appears anywhere in the tree.
    ''' </summary>
    Private Shared Function IsOperatorExpression(ByVal oExpr As CExprBase) As Boolean
        If TypeOf oExpr Is CExprOperator Then
            Return True

        Else
            For Each oExpr2 As CExprBase In oExpr.TopExpressions
                If IsOperatorExpression(oExpr2) Then
                    Return True
                End If
            Next

            Return False
        End If
    End Function

    ''' <summary>
    ''' True when the expression yields a series: an array-typed variable, a bar offset of a series,
    ''' a call whose return type is an array, or any other node with such a child. This means a call
    ''' with a scalar return type still counts as a series when one of its arguments is a series. An
    ''' indexer is treated as one element and is not searched.
    ''' </summary>
    Private Shared Function IsArrayExpression(oInfo As CParseInfo, ByVal oExpr As CExprBase) As Boolean
        Dim aoArgType As Type()
        Dim oType As Type
        Dim sVarName As String
        Dim oFuncCall As CExprFunctionCall

        If TypeOf oExpr Is CExprVariableReference Then
            sVarName = DirectCast(oExpr, CExprVariableReference).VariableName
            If oInfo.colVars(sVarName).oType.IsArray Then Return True

        ElseIf TypeOf oExpr Is CExprOperator AndAlso
            DirectCast(oExpr, CExprOperator).Operand = CExprOperator.enuOperator.enuBarOffset Then
            Return IsArrayExpression(oInfo, DirectCast(oExpr, CExprOperator).LeftExpression)

        ElseIf TypeOf oExpr Is CExprArrayIndexer Then
            ' Assume any region within a () is not a real array
            Return False

        ElseIf TypeOf oExpr Is CExprFunctionCall Then
            oFuncCall = DirectCast(oExpr, CExprFunctionCall)
            GetArgType(oInfo, oFuncCall, aoArgType, oType)
            If Not oType Is Nothing AndAlso oType.IsArray Then Return True

        End If

        For Each oExpr2 As CExprBase In oExpr.TopExpressions
            If IsArrayExpression(oInfo, oExpr2) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' True when an array variable that is not a parameter is assigned from an expression that
    ''' reads that same variable directly, outside any bar offset or indexer. x = x + Close is such
    ''' a case; x at offset 1 plus Close is not.
    ''' </summary>
    Private Shared Function IsPlainSelfReferer(oInfo As CParseInfo, oAssignment As CStatementAssignment) As Boolean
        If TypeOf oAssignment.LeftExpression Is CExprVariableReference Then
            Dim sVarName As String = DirectCast(oAssignment.LeftExpression, CExprVariableReference).VariableName
            Dim oVarInfo As TypeDeclInfo = oInfo.colVars(sVarName)

            If oVarInfo.oType.IsArray AndAlso Not oVarInfo.bParam Then
                Return IsPlainSelfReferer(oAssignment.RightExpression, sVarName)
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Searches for a direct reference to sVarName, compared case-insensitively. Bar offsets and
    ''' indexers end the search on their branch, and an empty name never matches.
    ''' </summary>
    Private Shared Function IsPlainSelfReferer(oExpr As CExprBase, sVarName As String) As Boolean

        If sVarName Is Nothing OrElse sVarName.Length = 0 Then
            Return False
        ElseIf TypeOf oExpr Is CExprVariableReference Then
            Return (StrComp(DirectCast(oExpr, CExprVariableReference).VariableName, sVarName, CompareMethod.Text) = 0)

        ElseIf TypeOf oExpr Is CExprOperator AndAlso
            DirectCast(oExpr, CExprOperator).Operand = CExprOperator.enuOperator.enuBarOffset Then
            Return False

        ElseIf TypeOf oExpr Is CExprArrayIndexer Then
            ' Assume any region within a () is not a real array
            Return False

        Else
            For Each oExpr2 As CExprBase In oExpr.TopExpressions
                If IsPlainSelfReferer(oExpr2, sVarName) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' True when the statement is a Return or holds one at any depth.
    ''' </summary>
    Private Shared Function IsReturnStatement(oStatement As CStatementBase) As Boolean
        If TypeOf oStatement Is CStatementReturn Then

            Return True

        Else
            For Each oStatement0 As CStatementBase In oStatement.TopStatements
                If IsReturnStatement(oStatement0) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reports whether the statements before index nItem of oStatement mention the variable that
    ''' the assignment oTestExpr writes; nItem of -1 searches every statement. A compound test
    ''' statement is checked through each assignment nested inside it. Any reference counts, read or
    ''' written, and names are compared case-insensitively.
    ''' </summary>
    Private Shared Function PriorCodeUse(oTestExpr As CExprBase,
                                         oStatement As CExprBase,
                                         nItem As Integer) As Boolean
        Dim oAssignment As CStatementAssignment
        Dim aoStatementBase As CStatementBase()
        Dim aoExpr As CExprBase()
        Dim sVarName As String
        Dim nEndPoint As Integer

        If TypeOf oTestExpr Is CStatementAssignment Then
            oAssignment = DirectCast(oTestExpr, CStatementAssignment)

            If TypeOf oAssignment.LeftExpression Is CExprVariableReference Then
                sVarName = DirectCast(oAssignment.LeftExpression, CExprVariableReference).VariableName

                If TypeOf oStatement Is CStatementBase Then
                    aoStatementBase = DirectCast(oStatement, CStatementBase).TopStatements
                    If nItem = -1 Then
                        nEndPoint = aoStatementBase.Length - 1
                    Else
                        nEndPoint = nItem - 1
                    End If

                    For nIndex As Integer = 0 To nEndPoint
                        If PriorCodeUse(oTestExpr, aoStatementBase(nIndex), -1) Then Return True
                    Next
                End If

                ' First check to see of the statement use it in the conditional
                aoExpr = oStatement.TopExpressions
                For n As Integer = 0 To aoExpr.Length - 1
                    If TypeOf aoExpr(n) Is CExprVariableReference Then
                        If StrComp(DirectCast(aoExpr(n), CExprVariableReference).VariableName, sVarName, CompareMethod.Text) = 0 Then
                            Return True
                        End If
                    Else
                        If PriorCodeUse(oTestExpr, aoExpr(n), -1) Then
                            Return True
                        End If
                    End If
                Next

            End If

        End If

        If TypeOf oTestExpr Is CStatementBase Then
            aoStatementBase = DirectCast(oTestExpr, CStatementBase).TopStatements

            For nIndex As Integer = 0 To aoStatementBase.Length - 1
                If PriorCodeUse(aoStatementBase(nIndex), oStatement, nItem) Then
                    Return True
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' True when sVariable occurs as a variable reference in the tree, including nested statements.
    ''' The = comparison ignores case under Option Compare Text, and an empty or Nothing name never
    ''' matches.
    ''' </summary>
    Private Shared Function UsesVariable(oExpr As CExprBase, sVariable As String) As Boolean
        Dim aoExpr As CExprBase()
        Dim aoStatement As CStatementBase()

        If sVariable Is Nothing OrElse sVariable.Length = 0 Then
            Return False
        ElseIf TypeOf oExpr Is CExprVariableReference Then
            Return (DirectCast(oExpr, CExprVariableReference).VariableName = sVariable)
        Else
            aoExpr = oExpr.TopExpressions
            For nIndex As Integer = 0 To aoExpr.Length - 1
                If UsesVariable(aoExpr(nIndex), sVariable) Then Return True
            Next
        End If

        If TypeOf oExpr Is CStatementBase Then
            aoStatement = DirectCast(oExpr, CStatementBase).TopStatements
            For nIndex As Integer = 0 To aoStatement.Length - 1
                If UsesVariable(aoStatement(nIndex), sVariable) Then Return True
            Next
        End If

        Return False
    End Function

#Region " Function Argument Types "

    ''' <summary>
    ''' Get the argument types, returns true if the return data/function is an array
    ''' </summary>
    Private Shared Function GetArgType(oInfo As CParseInfo,
                                       oFunc As CExprFunctionCall,
                                       ByRef aoArgTypes As Type(),
                                       ByRef oReturnType As Type) As Boolean
        ' Wrapper that discards whether the method was found.
        Dim bFoundMethod As Boolean
        Return GetArgTypeEx(oInfo, oFunc, aoArgTypes, oReturnType, bFoundMethod)
    End Function

    ''' <summary>
    ''' Looks up parameter and return types in this order: the native delegate, then the VBA
    ''' delegate, then the built-in IIF. When none of them knows the name, every parameter and the
    ''' return type are Object and the result is False. The first source that reports the method
    ''' found decides the result, and bFoundMethod tells callers whether any source knew the name.
    ''' </summary>
    Private Shared Function GetArgTypeEx(oInfo As CParseInfo,
                                         oFunc As CExprFunctionCall,
                                         ByRef aoArgTypes As Type(),
                                         ByRef oReturnType As Type,
                                         ByRef bFoundMethod As Boolean) As Boolean
        Dim bReturnArray As Boolean
        Dim oReturnType1 As Type
        Dim oReturnType2 As Type

        bFoundMethod = False
        If oInfo.delNativeArgType IsNot Nothing Then
            ReDim aoArgTypes(oFunc.NumParameters - 1)
            For nItem As Integer = 0 To oFunc.NumParameters - 1
                ' Arguments written as string literals are typed String before the native lookup.
                If oFunc.TopExpressions(nItem).GenerateCode.StartsWith("""") Then aoArgTypes(nItem) = GetType(String)
            Next

            bReturnArray = oInfo.delNativeArgType(oInfo.sVBAPath, oFunc.FunctionName, oFunc.NumParameters,
                                                  oInfo.bLinkToCustom, aoArgTypes, oReturnType, bFoundMethod)
            If bFoundMethod Then
                Return bReturnArray
            End If
        End If

        If oInfo.delVBAArgType IsNot Nothing Then
            ' The VBA lookup is consulted only when the native one did not know the name.
            bReturnArray = oInfo.delVBAArgType(oInfo.sVBAPath, oFunc.FunctionName, oFunc.NumParameters,
                                                  oInfo.bLinkToCustom, aoArgTypes, oReturnType, bFoundMethod)
            If bFoundMethod Then
                Return bReturnArray
            End If
        End If

        ' IIF takes a Boolean condition, and its two branches share one type. Equal types are used
        ' as they are. A series paired with a scalar of its element type settles on the scalar, so
        ' Single() and Single give Single. Anything else falls back to Object.
        If StrComp(oFunc.FunctionName, "IIF", CompareMethod.Text) = 0 Then
            bFoundMethod = True
            ' Any other argument count is reported as found but rejected, which
            ' ValidateFunctionCalls turns into an error.
            If Not oFunc.NumParameters = 3 Then Return False

            ReDim aoArgTypes(2)
            aoArgTypes(0) = GetType(Boolean)

            oReturnType1 = DetermineReturnType(oInfo, oFunc.TopExpressions(1))
            oReturnType2 = DetermineReturnType(oInfo, oFunc.TopExpressions(2))
            If oReturnType1 Is oReturnType2 Then
                aoArgTypes(1) = oReturnType1
                aoArgTypes(2) = oReturnType1
                oReturnType = oReturnType1

            ElseIf oReturnType1.IsArray AndAlso Not oReturnType2.IsArray AndAlso
                oReturnType1.GetElementType Is oReturnType2 Then
                aoArgTypes(1) = oReturnType2
                aoArgTypes(2) = oReturnType2
                oReturnType = oReturnType2

            ElseIf oReturnType2.IsArray AndAlso Not oReturnType1.IsArray AndAlso
                oReturnType2.GetElementType Is oReturnType1 Then
                aoArgTypes(1) = oReturnType1
                aoArgTypes(2) = oReturnType1
                oReturnType = oReturnType1

            Else
                aoArgTypes(1) = GetType(Object)
                aoArgTypes(2) = GetType(Object)
                oReturnType = GetType(Object)
            End If
            Return True

        Else
            ' For unknown names, every parameter and the return type become Object.
            ReDim aoArgTypes(oFunc.NumParameters - 1)

            For nParam As Integer = 0 To oFunc.NumParameters - 1
                aoArgTypes(nParam) = GetType(Object)
            Next

            oReturnType = GetType(Object)

            Return False
        End If
    End Function

    ''' <summary>
    ''' Combines two guards: a missing one yields the other, equal ones collapse to one, and
    ''' different ones are joined with AndAlso.
    ''' </summary>
    Private Shared Function GetVarBarOffset(oBarOffset1 As CExprOperator, oBaroffset2 As CExprOperator) As CExprOperator
        If oBarOffset1 Is Nothing Then Return oBaroffset2
        If oBaroffset2 Is Nothing Then Return oBarOffset1

        If oBarOffset1.CompareTo(oBaroffset2) = 0 Then Return oBarOffset1

        Return New CExprOperator(oBarOffset1, CExprOperator.enuOperator.enuANDALSO, oBaroffset2)
    End Function

#End Region

    ''' <summary>
    ''' Builds a name not yet in colVars by appending an underscore and a counter to sBaseName. The
    ''' counter starts just above colVars.Count - 12, never below 1, and rises until the name is
    ''' free; with 20 variables and base afExpr, the first try is afExpr_9. A base that is not a
    ''' valid identifier has its dots replaced by underscores, and becomes afExpr if it is still
    ''' invalid.
    ''' </summary>
    Private Shared Function UniqueName(oInfo As CParseInfo, sBaseName As String) As String
        Dim nIndex As Integer = oInfo.colVars.Count - 12
        If nIndex < 0 Then nIndex = 0
        If Not CTokenize.IsName(sBaseName, False) Then
            sBaseName = Replace(sBaseName, ".", "_")
            If Not CTokenize.IsName(sBaseName, False) Then sBaseName = "afExpr"
        End If

        Do
            nIndex += 1
            UniqueName = sBaseName & "_" & nIndex.ToString
        Loop While oInfo.colVars.ContainsKey(UniqueName)
    End Function

    ''' <summary>
    ''' Lists each variable in key order as its name, then Determined or Undetermined, then Array or
    ''' Non-Array, one variable per line separated by CRLF.
    ''' </summary>
    Private Shared Function DumpVars(colVars As SortedList(Of String, TypeDeclInfo)) As String
        Dim oTypeInfo As TypeDeclInfo
        Dim nItem As Integer

        DumpVars = ""
        For nItem = 0 To colVars.Count - 1
            oTypeInfo = colVars(colVars.Keys(nItem))
            DumpVars &= oTypeInfo.sVarName & " " & IIf(oTypeInfo.bDetermined, "Determined", "Undetermined") & " " &
                IIf(oTypeInfo.oType.IsArray, "Array", "Non-Array") & vbCrLf
        Next
    End Function

End Class
