' Wraps a compiled Boolean formula that takes no parameters and is found by sUniqueId. The
' constructor registers for compile notifications and fetches the delegate from goIDE.
' UpdateDelegate fetches it again after compiles not on its skip list. Evaluate pushes the data
' context, runs the formula and pops in a Finally. It returns True only when the formula succeeds
' without a script failure.
Imports CallaRo
Imports VelsaNor
Imports DorleRix

Public Class CVBATechnicalFormula
  Inherits CTechnicalFormulaBase
  Implements ICompileNotification

  ' Const strings used for building code string for dynamic compiling
  Private matParamType() As System.Type = {}
  ''' <summary>
  ''' Empty, because the formula takes no parameters.
  ''' </summary>
  Private Const msPARAMID As String = ""
  ''' <summary>
  ''' GetProcInfo swaps "_TechnicalFormula" for the given name, giving for example "Public Function
  ''' F1() As Boolean".
  ''' </summary>
  Private Const msPROCSTOP As String = "Public Function _TechnicalFormula() As Boolean"


  Private Delegate Function DelegateTechnicalFormula() As Boolean

  Private mdelTechnicalFormula As DelegateTechnicalFormula

  Private msUniqueId As String
  Public ReadOnly Property Compiled() As Boolean
    Get
      Return (mdelTechnicalFormula IsNot Nothing)
    End Get
  End Property

  Private Shared ReadOnly moReturnType As Type = GetType(Boolean)

#Region " Interface New "

  ''' <summary>
  ''' Registering before GetDelegate lets later compiles fetch the delegate again.
  ''' </summary>
  Public Sub New(ByVal sUniqueId As String)
    mnNumObjects += 1
    msCompileKey = "CVBATechnicalFormula_" & mnNumObjects.ToString()
    msUniqueId = sUniqueId

    goIDE.AddCompileNotification(Me)
    GetDelegate()
  End Sub 'New

  ''' <summary>
  ''' Only unregisters and clears the key; the delegate stays set, so Compiled can remain True.
  ''' </summary>
  Public Sub Dispose()
    goIDE.RemoveCompileNotification(Me)
    msCompileKey = ""
  End Sub 'Dispose

#End Region

#Region " Interface ICompileNotification "

  ''' <summary>
  ''' Skips fewer compile kinds than CVBASystem; the project-wide variants trigger a new fetch here.
  ''' </summary>
  Private Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
    Select Case nCompileType
      Case enuVBACompileProject.vbacpAddAndCompileAll, enuVBACompileProject.vbacpDelAndCompileAll,
           enuVBACompileProject.vbacpCompileAll, enuVBACompileProject.vbacpCompileAllFromCache
        Return
    End Select
    GetDelegate()
  End Sub 'UpdateDelegate

#Region "Interface IStateBase (??)"
  Private Function Key() As String Implements ICompileNotification.Key
    Return msCompileKey
  End Function

  Private Function StackTrace() As String Implements ICompileNotification.StackTrace
    If moStackTrace IsNot Nothing Then
      Return moStackTrace.ToString
    Else
      Return "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
    End If
  End Function

  Private Shared mnNumObjects As Int32
  Private msCompileKey As String = ""
  Private moStackTrace As System.Diagnostics.StackTrace

#End Region

#End Region



#Region " Member Declarations Used by the Parser "
  Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type)
    sDelegateDeclaration = msPROCSTOP.Replace("_TechnicalFormula", sFileName)
    sParamID = msPARAMID
    oReturnType = moReturnType
  End Sub

#End Region

  ''' <summary>
  ''' Looks up module "_mod" plus the unique id, with a method of the same name and no parameters.
  ''' </summary>
  Private Sub GetDelegate()
    mdelTechnicalFormula = CType(goIDE.GetDelegate("_mod" & msUniqueId, msUniqueId, GetType(DelegateTechnicalFormula), matParamType, moReturnType), DelegateTechnicalFormula)
  End Sub 'GetDelegate

#Region " Populate Methods "


  ''' <summary>
  ''' Returns False when the delegate or the data is missing. bVBAErrors is left untouched in those
  ''' early returns.
  ''' </summary>
  Public Overrides Function Evaluate(ByVal oDP As CNSDPBase, ByVal nStartRec As Int32, ByVal nEndRec As Int32, ByVal oIndicators As CIndicatorLibBase, ByRef bVBAErrors As Boolean) As Boolean
    If mdelTechnicalFormula Is Nothing Then Return False
    If oDP Is Nothing Then Return False

    _PushObjects(enumVBAScriptType.vbastTechnicalFormula, oDP, nStartRec, nEndRec, Nothing, Nothing, enuSignals.all, -1, -1, 0, Nothing, Nothing)
    Try
      Dim bResult As Boolean = mdelTechnicalFormula.Invoke()
      bVBAErrors = _GetVBAFailure()
      ' A True formula result still gives False when _GetVBAFailure reports an error.
      Return bResult And Not bVBAErrors
    Catch ex As Exception
      goIDE.AddRuntimeError(oDP.Symbol, msUniqueId, ex)
      ' On an exception bVBAErrors is set, so the caller sees the failure.
      bVBAErrors = True
      Return False
    Finally
      _PopObjects()
    End Try
  End Function
#End Region

End Class   'CVBATechnicalFormula
