''' <summary>
''' Holds the context of one parse, built once by CParser.Parse and passed to the tokenizing and
''' transforming steps. It carries the record bounds, script path, expected return type, status
''' object and lookup delegates, which are all fixed at construction. It also holds mutable lists: a
''' variable table, an expression-to-name map and statement groups that the parse can fill.
''' </summary>
Friend Class CParseInfo

    Public ReadOnly sStartRec As String
    Public ReadOnly sEndRec As String
    Public ReadOnly sVBAPath As String
    Public ReadOnly oReturnType As Type
    Public ReadOnly bLinkToCustom As Boolean
    ''' <summary>
    ''' This is the caller's own object, so failures recorded here during parsing are visible to the
    ''' caller after Parse returns.
    ''' </summary>
    Public ReadOnly oStatus As CParseStatus
    Public ReadOnly delTranslate As CParser.DelegateTranslateFunctionName
    Public ReadOnly delNativeArgType As CParser.DelegateGetArgType
    Public ReadOnly delVBAArgType As CParser.DelegateGetArgType
    Public ReadOnly delIsNETConstant As CParser.DelegateIsNETConstant
    Public ReadOnly delIsNETKeyword As CParser.DelegateIsKeyWord
    Public ReadOnly delIsOmniLanguageKeyword As CParser.DelegateIsKeyWord

    ''' <summary>
    ''' Keys are compared case-insensitively under the current culture, so "Total" and "TOTAL" share
    ''' one entry. Adding a duplicate key throws.
    ''' </summary>
    Private mcolVars As SortedList(Of String, TypeDeclInfo)
    ''' <summary>
    ''' Created without a comparer, so keys use CExprBase.CompareTo: type name first, then generated
    ''' code. Two separately built but identical expressions therefore hit the same entry.
    ''' </summary>
    Public ReadOnly colFuncVar As SortedList(Of CExprBase, String)
    Public ReadOnly oDeclarations As New CStatements
    Public ReadOnly oPreamble As New CStatements
    Public ReadOnly oParsed As New CStatements
    Public ReadOnly oLoop As New CStatements
    Public ReadOnly oReturnCode As New CStatements

    Public Sub New( _
        sStartRec As String, _
        sEndRec As String, _
        oReturnType As Type, _
        sVBAPath As String, _
        bLinkToCustom As Boolean, _
        oStatus As CParseStatus, _
        delTranslate As CParser.DelegateTranslateFunctionName, _
        delNativeArgType As CParser.DelegateGetArgType, _
        delVBAArgType As CParser.DelegateGetArgType, _
        delIsNETConstant As CParser.DelegateIsNETConstant, _
        delIsNETKeyword As CParser.DelegateIsKeyWord, _
        delIsOmniLanguageKeyword As CParser.DelegateIsKeyWord _
    )
        Me.sStartRec = sStartRec
        Me.sEndRec = sEndRec
        Me.oReturnType = oReturnType
        Me.sVBAPath = sVBAPath
        Me.bLinkToCustom = bLinkToCustom
        Me.oStatus = oStatus
        Me.delTranslate = delTranslate
        Me.delNativeArgType = delNativeArgType
        Me.delVBAArgType = delVBAArgType
        Me.delIsNETConstant = delIsNETConstant
        Me.delIsNETKeyword = delIsNETKeyword
        Me.delIsOmniLanguageKeyword = delIsOmniLanguageKeyword
        mcolVars = New SortedList(Of String, TypeDeclInfo)(System.StringComparer.CurrentCultureIgnoreCase)
        colFuncVar = New SortedList(Of CExprBase, String)
    End Sub


    Friend ReadOnly Property colVars As SortedList(Of String, TypeDeclInfo)
        Get
            Return mcolVars
        End Get
    End Property

    ''' <summary>
    ''' Stores the reference rather than a copy. The caller's list and its comparer replace the
    ''' case-insensitive list made in New.
    ''' </summary>
    Friend Sub SetVariables(colVars As SortedList(Of String, TypeDeclInfo))
        mcolVars = colVars
    End Sub

End Class
