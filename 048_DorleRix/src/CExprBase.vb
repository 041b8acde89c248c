''' <summary>
''' Abstract node of a code tree, used directly by expressions and, through CStatementBase, by
''' statements. Each subclass emits its code as text plus a parallel array holding one source line
''' number per emitted line. TopExpressions gives a node's direct children, and Expressions gives
''' all of them flattened. Setting source text or filling unassigned line numbers walks the tree
''' through TopExpressions. The shared helpers grow node arrays and join line-number arrays for
''' subclasses and the parser. Nodes sort by type name first and then by their generated code.
''' </summary>
Friend MustInherit Class CExprBase
    Implements IComparable(Of CExprBase)
    Implements IComparer(Of CExprBase)

    ''' <summary>
    ''' -1 means "not yet assigned". SetUnassignedLineNumbers overwrites only this value, and it
    ''' flows into the line-number arrays that GenerateCode produces.
    ''' </summary>
    Private mnSourceLineNumber As Integer = -1
    Private msSourceCode As String = ""

    Public MustOverride Overloads Function GenerateCode( _
        nIndent As Integer, _
        ByRef anSourceLineNumbers() As Integer) As String

    ''' <summary>
    ''' Generates at indent 0 and throws the line numbers away. Compare uses this overload, so every
    ''' comparison regenerates both subtrees in full.
    ''' </summary>
    Public Overloads Function GenerateCode() As String

        Dim anSourceLineNums() As Integer = Nothing
        Return GenerateCode(0, anSourceLineNums)

    End Function

    Public Overrides MustOverride Function ToString() As String

    Public MustOverride Function Clone() As CExprBase

    Public Property SourceCode() As String
        Get
            Return msSourceCode
        End Get
        Set(value As String)
            Dim oExpr As CExprBase

            ' The same text is pushed into each direct child, and each child's setter recurses in
            ' turn. Setting it on a root therefore reaches every node reachable through
            ' TopExpressions.
            msSourceCode = value
            For Each oExpr In TopExpressions
                oExpr.SourceCode = value
            Next
        End Set
    End Property

    Public Property SourceLineNumber() As Integer
        Get
            Return mnSourceLineNumber
        End Get
        Set(value As Integer)
            mnSourceLineNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Numbers that are already set are kept. The recursion runs whatever this node's own state is,
    ''' so an unassigned child under an assigned parent still receives nLineNumber.
    ''' </summary>
    Public Overridable Sub SetUnassignedLineNumbers(nLineNumber As Integer)

        If mnSourceLineNumber = -1 Then
            mnSourceLineNumber = nLineNumber
        End If
        Dim aoExpr() As CExprBase = TopExpressions
        For i As Integer = 0 To aoExpr.Length - 1
            aoExpr(i).SetUnassignedLineNumbers(nLineNumber)
        Next

    End Sub

    ''' <summary>
    ''' Subclass Clone methods build the copy with cloned children and then call this. Because the
    ''' SourceCode setter recurses, the clone's children also receive the text.
    ''' </summary>
    Protected Sub InternalClone(oExpr As CExprBase)

        oExpr.SourceCode = SourceCode
        oExpr.SourceLineNumber = SourceLineNumber

    End Sub

    Public Shared Sub AddExpressions( _
        ByRef aoExprFinal() As CExprBase, _
        oExpr As CExprBase)

        Dim nFinal As Integer
        If aoExprFinal Is Nothing Then
            nFinal = 0
        Else
            nFinal = aoExprFinal.Length
        End If
        ' ReDim Preserve on Nothing creates a fresh array. For example, nFinal = 2 gives length 3,
        ' with the new node at index 2.
        ReDim Preserve aoExprFinal(nFinal + 1 - 1)
        aoExprFinal(nFinal) = oExpr

    End Sub

    Public Shared Sub AddExpressions( _
        ByRef aoExprFinal() As CExprBase, _
        aoExpr() As CExprBase)

        Dim nFinal As Integer
        ' A Nothing source leaves the target untouched. An empty source grows the target by zero.
        If aoExpr Is Nothing Then
            Exit Sub
        End If
        If aoExprFinal Is Nothing Then
            nFinal = 0
        Else
            nFinal = aoExprFinal.Length
        End If
        ReDim Preserve aoExprFinal(nFinal + aoExpr.Length - 1)
        Array.Copy(aoExpr, 0, aoExprFinal, nFinal, aoExpr.Length)

    End Sub

    Public Shared Sub AddStatements( _
        ByRef aoStatementsFinal() As CStatementBase, _
        oStatement As CStatementBase)

        Dim nFinal As Integer
        ' Unlike the expression overloads, this reads Length directly, so the target must already
        ' exist, at least as an empty array.
        nFinal = aoStatementsFinal.Length
        ReDim Preserve aoStatementsFinal(nFinal + 1 - 1)
        aoStatementsFinal(nFinal) = oStatement

    End Sub

    Public Shared Sub AddStatements( _
        ByRef aoStatementsFinal() As CStatementBase, _
        aoStatements() As CStatementBase)

        Dim nFinal As Integer
        nFinal = aoStatementsFinal.Length
        ReDim Preserve aoStatementsFinal(nFinal + aoStatements.Length - 1)
        Array.Copy(aoStatements, 0, aoStatementsFinal, nFinal, aoStatements.Length)

    End Sub

    ''' <summary>
    ''' Reverses AddStatements. It reads at cursor nStart and advances the cursor, so calls made in
    ''' packing order unpack the same items back.
    ''' </summary>
    Public Shared Sub SetStatements( _
        aoStatementsFinal() As CStatementBase, _
        ByRef nStart As Integer, _
        ByRef oStatement As CStatementBase)

        oStatement = aoStatementsFinal(nStart)
        nStart += 1

    End Sub

    Public Shared Sub SetStatements( _
        aoStatementsFinal() As CStatementBase, _
        ByRef nStart As Integer, _
        ByRef aoStatements() As CStatementBase)

        ' The caller pre-sizes aoStatements, and its length decides how many items are taken. For
        ' example, nStart = 1 and length 2 copies items 1 and 2 and leaves nStart at 3.
        Array.Copy(aoStatementsFinal, nStart, aoStatements, 0, aoStatements.Length)
        nStart += aoStatements.Length

    End Sub

    Public Shared Function CombineLineNumbers( _
        anLineNumbers1() As Integer, _
        anLineNumbers2() As Integer) As Integer()

        Dim anLineNumbersCombined() As Integer

        ' Plain concatenation with both arrays required. For example, {3, 4} and {-1, -1} give {3,
        ' 4, -1, -1}.
        ReDim anLineNumbersCombined(anLineNumbers1.Length + anLineNumbers2.Length - 1)
        Array.Copy(anLineNumbers1, 0, anLineNumbersCombined, 0, anLineNumbers1.Length)
        Array.Copy(anLineNumbers2, 0, anLineNumbersCombined, anLineNumbers1.Length, anLineNumbers2.Length)
        Return anLineNumbersCombined

    End Function

    Public Shared Sub AddLineNumber( _
        ByRef anSourceLineNumbers() As Integer, _
        nLineNumber As Integer)

        ' Grows the array by one and writes the new last slot. An empty array becomes
        ' {nLineNumber}.
        ReDim Preserve anSourceLineNumbers(anSourceLineNumbers.Length - 1 + 1)
        anSourceLineNumbers(anSourceLineNumbers.Length - 1) = nLineNumber

    End Sub

    ' Implement IComparable (<)
    Public Function CompareTo(oExpr As CExprBase) As Integer _
    Implements IComparable(Of CExprBase).CompareTo

        Return Compare(Me, oExpr)

    End Function

    ' Implement IComparer (Compare)
    Public Function Compare(oExpr1 As CExprBase, oExpr2 As CExprBase) As Integer _
    Implements IComparer(Of CExprBase).Compare

        ' Nodes of different types are ordered by type name, and nodes of the same type by
        ' generated code, respecting case.
        If Not oExpr1.GetType.Equals(oExpr2.GetType) Then
            ' Full type names, namespace included, are compared with String.CompareTo, which is
            ' culture-sensitive.
            Return (oExpr1.GetType.ToString.CompareTo(oExpr2.GetType.ToString))
        Else
            ' Because StrComp is called with CompareMethod.Binary, a literal "X" and a literal "x"
            ' are distinct keys in a SortedList keyed by expressions.
            Return StrComp(oExpr1.GenerateCode, oExpr2.GenerateCode, CompareMethod.Binary)
        End If

    End Function

    ''' <summary>
    ''' Every descendant expression, flattened. Subclasses decide the order.
    ''' </summary>
    Public MustOverride ReadOnly Property Expressions() As CExprBase()

    ''' <summary>
    ''' Direct children only. The setter replaces them in the same order the getter returns them.
    ''' </summary>
    Public MustOverride Property TopExpressions() As CExprBase()

End Class
