' Abstract base class for all statements, including specific statement types, as well as 
' literal statements.
Friend MustInherit Class CStatementBase
    Inherits CExprBase

    ''' <summary>
    ''' Stored raw. The Comment getter adds the leading space only when the comment is non-empty, so
    ''' statements can append it directly after their code.
    ''' </summary>
    Private msComment As String   ' Comment at end of statement

    ' Statement components: none
    Public Overridable Property TopStatements() As CStatementBase()
        Get
            ' The default has no child statements and its setter discards the value. Compound
            ' statements have to override both for their children to be walked.
            Return {}
        End Get
        Set(aoStatementsNew() As CStatementBase)
            ' Statement components are read-only
        End Set
    End Property

    Public Overridable ReadOnly Property Statements() As CStatementBase()
        Get
            Return {}
        End Get
    End Property

    Public Overrides Function ToString() As String

        ' Passes Nothing as the line-number array. Subclasses such as CStatementAssignment create
        ' their own array with ReDim, and the result is then dropped.
        Return Me.GetType.ToString + ": " + GenerateCode(1, Nothing)

    End Function

    ''' <summary>
    ''' Unlike the base version, this also walks TopStatements, so statements nested in compound
    ''' statements receive the line number as well.
    ''' </summary>
    Public Overrides Sub SetUnassignedLineNumbers(nLineNumber As Integer)
        Dim oExpr As CExprBase
        Dim oStatement As CStatementBase

        If SourceLineNumber = -1 Then
            SourceLineNumber = nLineNumber
        End If
        For Each oExpr In TopExpressions
            oExpr.SetUnassignedLineNumbers(nLineNumber)
        Next
        For Each oStatement In TopStatements
            oStatement.SetUnassignedLineNumbers(nLineNumber)
        Next

    End Sub

    Public Property Comment() As String
        Get
            Dim sComment As String = ""
            If msComment IsNot Nothing AndAlso msComment.Length > 0 Then
                sComment = " " + msComment
            End If
            Return sComment
        End Get
        Set(value As String)
            msComment = value
        End Set
    End Property

    Public Shared Function GetIndentation(nIndent As Integer) As String

        ' Four spaces per level. For example, indent 3 gives 12 spaces.
        Return New String(" "c, nIndent * 4)

    End Function

End Class
