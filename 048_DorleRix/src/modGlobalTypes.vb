''' <summary>
''' Shared support for the parser's variable handling and error reporting. TypeDeclInfo records each
''' variable's type and assignment state, and SetDefaultVariables seeds a name-keyed table with
''' built-in price series, bar counters, signal variables and an optional return variable. The
''' return variable's name comes from GetReturnVarName, which prefixes "Return" with
''' HungarianPrefix's type code. SetStatus keeps only the first error reported on a CParseInfo.
''' </summary>
Friend Module modGlobalTypes
    Friend Const NUMRECVAR As String = "NumRec"

    Friend Const ALIGNVARSAT As Integer = 48

    ''' <summary>
    ''' One entry per variable in the table keyed by name; oType may be Nothing when the type is not
    ''' yet known.
    ''' </summary>
    Friend Structure TypeDeclInfo
        Public sVarName As String
        Public oType As Type
        Public bDetermined As Boolean
        Public bReassign As Boolean
        Public bNeverAssigned As Boolean
        Public bParam As Boolean
        Public oBarOffsetExpr As CExprOperator

        Public Sub New(sVarName As String, bDetermined As Boolean, bReassign As Boolean, bNeverAssigned As Boolean,
                       oType As Type, oBarOffsetExpr As CExprOperator)
            Me.sVarName = sVarName
            Me.bDetermined = bDetermined
            Me.bReassign = bReassign
            Me.bNeverAssigned = bNeverAssigned
            ' The constructor always clears bParam, so a parameter entry must have it set after
            ' construction.
            Me.bParam = False
            Me.oType = oType
            Me.oBarOffsetExpr = oBarOffsetExpr
        End Sub
    End Structure

    ''' <summary>
    ''' Only the first failure is kept: once bOK is False, later calls change nothing. The
    ''' zero-based line index is stored and reported one-based, e.g. 4 becomes "Line: 5; ...". It
    ''' always returns False so callers can return its result directly as a failure.
    ''' </summary>
    Friend Function SetStatus(ByVal oInfo As CParseInfo,
    ByVal nLineNumber As Integer, ByVal sMessage As String) As Boolean
        If oInfo.oStatus.bOK Then
            oInfo.oStatus.bOK = False
            oInfo.oStatus.nLineNumber = nLineNumber + 1
            oInfo.oStatus.sErrorMsg = "Line: " & (nLineNumber + 1).ToString & "; " & sMessage
        End If

        Return False
    End Function

    ''' <summary>
    ''' Assigning through Item adds a missing key or overwrites an existing one, so calling this
    ''' again resets these entries; a Nothing table makes it a no-op.
    ''' </summary>
    Friend Sub SetDefaultVariables(ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oReturnType As Type)
        If Not colVars Is Nothing Then
            colVars.Item("Open") = New TypeDeclInfo("Open", True, False, False, GetType(Single()), Nothing)
            colVars.Item("High") = New TypeDeclInfo("High", True, False, False, GetType(Single()), Nothing)
            colVars.Item("Low") = New TypeDeclInfo("Low", True, False, False, GetType(Single()), Nothing)
            colVars.Item("Close") = New TypeDeclInfo("Close", True, False, False, GetType(Single()), Nothing)
            colVars.Item("Volume") = New TypeDeclInfo("Volume", True, False, False, GetType(Single()), Nothing)
            colVars.Item("Bar") = New TypeDeclInfo("Bar", True, False, False, GetType(Integer), Nothing)
            colVars.Item(NUMRECVAR) = New TypeDeclInfo(NUMRECVAR, True, False, False, GetType(Integer), Nothing)

            colVars.Item("LongSignal") = New TypeDeclInfo("LongSignal", True, False, False, GetType(Integer), Nothing)
            colVars.Item("ShortSignal") = New TypeDeclInfo("ShortSignal", True, False, False, GetType(Integer), Nothing)
            colVars.Item("ExitSignal") = New TypeDeclInfo("ExitSignal", True, False, False, GetType(Integer), Nothing)

            ' With no return type, no return variable is added; e.g. Single adds "fReturn" typed
            ' Single.
            If Not oReturnType Is Nothing Then
                colVars.Item(GetReturnVarName(oReturnType)) =
                    New TypeDeclInfo(GetReturnVarName(oReturnType), True, False, False, oReturnType, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing is tested first so IsArray is never read on a null Type. The exact array types come
    ''' before IsArray, so Single() yields "af", while an unlisted array such as Date() falls
    ''' through to "ao".
    ''' </summary>
    Friend Function HungarianPrefix(oType As Type) As String
        Select Case True
            Case oType Is Nothing
                Return ""
            Case oType Is GetType(Single)
                Return "f"
            Case oType Is GetType(Single())
                Return "af"
            Case oType Is GetType(Boolean)
                Return "b"
            Case oType Is GetType(Boolean())
                Return "ab"
            Case oType Is GetType(Integer)
                Return "n"
            Case oType Is GetType(Integer())
                Return "an"
            Case oType Is GetType(Double)
                Return "dbl"
            Case oType Is GetType(Double())
                Return "adbl"
            Case oType Is GetType(String)
                Return "s"
            Case oType.IsArray
                Return "ao"
            Case Else
                Return "o"
        End Select
    End Function

    ''' <summary>
    ''' Integer() gives "anReturn"; Nothing gives an empty name.
    ''' </summary>
    Friend Function GetReturnVarName(oReturnType As Type) As String
        If oReturnType Is Nothing Then
            Return ""
        Else
            Return HungarianPrefix(oReturnType) & "Return"
        End If
    End Function
End Module
