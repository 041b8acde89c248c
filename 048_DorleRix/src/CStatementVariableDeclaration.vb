''' <summary>
''' Holds one Dim or Const declaration: a name, a .NET Type, an optional initializer, and array
''' bounds text. GenerateCode builds one source line from these. It writes the keyword and the name,
''' adds bounds in parentheses for array types, pads to a fixed column, then adds "As" with the type
''' name, an optional "= initializer", and the statement's comment. The MakeArrayType overloads turn
''' the declared type into an array after construction. One of them also takes the initializer off
''' the declaration and hands it back to the caller.
''' </summary>
Friend Class CStatementVariableDeclaration
  Inherits CStatementBase

  Enum enuAccess
    enuDim
    enuConst
  End Enum

  Private mnAccess As enuAccess
  Private msVariableName As String
  Private moType As Type
  Private moInitExpr As CExprBase
  ''' <summary>
  ''' The bounds text goes inside the parentheses only when the type is an array. An empty value
  ''' produces "()".
  ''' </summary>
  Private msArraySize As String = ""

  Public Sub New(ByVal sVariableName As String, ByVal oType As Type)
    Me.New(sVariableName, oType, enuAccess.enuDim, Nothing, "")
  End Sub
  Public Sub New(ByVal sVariableName As String, ByVal oType As Type, ByVal nAccess As enuAccess)
    Me.New(sVariableName, oType, nAccess, Nothing, "")
  End Sub
  Public Sub New(ByVal sVariableName As String, ByVal oType As Type, ByVal nAccess As enuAccess, ByVal oInitExpr As CExprBase)
    Me.New(sVariableName, oType, nAccess, oInitExpr, "")
  End Sub
  Public Sub New(ByVal sVariableName As String, ByVal oType As Type, ByVal nAccess As enuAccess, ByVal oInitExpr As CExprBase, ByVal sArraySize As String)
    MyBase.New()

    Me.mnAccess = nAccess
    Me.msVariableName = sVariableName
    Me.moType = oType
    Me.moInitExpr = oInitExpr
    Me.msArraySize = sArraySize

  End Sub

  Public Overrides Function Clone() As CExprBase
    Dim oThis As CExprBase

    If Me.moInitExpr Is Nothing Then
      oThis = New CStatementVariableDeclaration(Me.msVariableName, Me.moType, Me.mnAccess, Nothing, Me.msArraySize)
    Else
      oThis = New CStatementVariableDeclaration(Me.msVariableName, Me.moType, Me.mnAccess, Me.moInitExpr.Clone, Me.msArraySize)
    End If

    Me.InternalClone(oThis)

    Return oThis
  End Function

  Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
    Dim sCode As String

    ' A declaration is always a single line, so exactly one line number is reported.
    ReDim anSourceLineNumbers(0)
    anSourceLineNumbers(0) = Me.SourceLineNumber

    sCode = CStatementBase.GetIndentation(nIndent)

    Select Case mnAccess
      Case enuAccess.enuDim
        sCode = sCode & "Dim "
      Case enuAccess.enuConst
        sCode = sCode & "Const "
      Case Else
        sCode = sCode & ""
    End Select

    sCode = sCode & Me.msVariableName

    If Me.moType.IsArray Then
      sCode = sCode & "(" & Me.msArraySize & ")"
    End If

    ' Pads to 48 characters so the "As" clauses line up. For example, "Dim x" gains 43 spaces,
    ' while a longer prefix is left as it is.
    sCode = sCode.PadRight(48)

    ' Array types are written as their element type, because the bounds already follow the name.
    ' For example, Int32[] has the Name "Int32[]", which becomes "As Int32".
    If Me.moType.FullName.EndsWith("[]") Then
      sCode = sCode & " As " & moType.Name.Substring(0, moType.Name.Length - 2)
    Else
      sCode = sCode & " As " & Me.moType.Name
    End If

    If Me.moInitExpr IsNot Nothing Then
      sCode = sCode & " = " & Me.moInitExpr.GenerateCode
    End If

    Return sCode & Me.Comment & vbNewLine

  End Function

  Public Overrides Property TopExpressions() As CExprBase()
    Get
      If Me.moInitExpr Is Nothing Then
        Return New CExprBase() {}
      Else
        Return New CExprBase() {Me.moInitExpr}
      End If
    End Get
    Set(ByVal value As CExprBase())
      ' With no initializer the assignment is ignored, so a value can replace an existing
      ' initializer but never add one.
      If Me.moInitExpr Is Nothing Then
      Else
        Me.moInitExpr = value(0)
      End If
    End Set
  End Property

  Public Overrides ReadOnly Property Expressions() As CExprBase()
    Get
      Dim aoExprs() As CExprBase = {}

      If Me.moInitExpr IsNot Nothing Then
        CExprBase.AddExpressions(aoExprs, Me.moInitExpr)
        CExprBase.AddExpressions(aoExprs, Me.moInitExpr.Expressions)
      End If

      Return aoExprs
    End Get
  End Property

  Public ReadOnly Property VariableName() As String
    Get
      Return Me.msVariableName
    End Get
  End Property

  Public ReadOnly Property IsBeingInitialized() As Boolean
    Get
      Return Me.moInitExpr IsNot Nothing
    End Get
  End Property

  Public ReadOnly Property IsConstant() As Boolean
    Get
      Return mnAccess = enuAccess.enuConst
    End Get
  End Property

  ''' <summary>
  ''' Only the type changes, so the bounds text and any initializer stay as they were.
  ''' </summary>
  Public Sub MakeArrayType()
    Me.moType = Me.moType.MakeArrayType
  End Sub
  ''' <summary>
  ''' Makes the declaration an array with the given bounds and detaches the initializer, returning
  ''' it, or Nothing if there was none. For example, "Dim x As Int32 = 5" becomes "Dim x(3) As
  ''' Int32" for bounds "3", and the expression for 5 is returned.
  ''' </summary>
  Public Function MakeArrayType(sArraySize As String) As CExprBase
    Me.moType = Me.moType.MakeArrayType
    Me.msArraySize = sArraySize

    Dim oExpr As CExprBase

    oExpr = moInitExpr
    Me.moInitExpr = Nothing

    Return oExpr
  End Function

  Public ReadOnly Property VariableType() As Type
    Get
      Return Me.moType
    End Get
  End Property


End Class
