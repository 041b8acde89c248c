' Declares a scripting environment that shows and hides its editor, compiles projects, binds
' compiled methods to delegates, and builds indicators from formulas.
Imports System.Runtime.InteropServices

<Guid("AB0816D0-D6AA-4E4F-ACC5-3713FB86071F")> _
Public Interface ICIDE

  Sub ShowIDE(ByVal bAuthorizedPro As Boolean)

  Sub HideIDE()

  ''' <summary>
  ''' Returns Boolean success and fills sErrorLog by reference. The inputs are a compile type, a
  ''' project name, four Boolean switches and a known-modified date.
  ''' </summary>
  Function Compile(ByVal nCompileType As enuVBACompileProject, _
                    ByVal sProject As String, _
                    ByVal bDebug As Boolean, _
                    ByVal bStrict As Boolean, _
                    ByVal bAllowPartialCompile As Boolean, _
                    ByVal bForce As Boolean, _
                    ByVal dKnownModified As Date, _
                    ByRef sErrorLog As String) As Boolean

  ''' <summary>
  ''' Names the method by module and method, supplies its parameter and return types, and receives
  ''' the result as a System.Delegate of the requested delegate type, which the caller must convert
  ''' before invoking it.
  ''' </summary>
  Function GetDelegate(ByVal sModuleName As String, _
                       ByVal sMethodName As String, _
                       ByVal typeDelegate As Type, _
                       ByVal atParamType() As Type, _
                       ByVal tReturnType As Type) As System.Delegate

  Function BuildQuickIndicator(ByVal sIndicatorName As String, _
                               ByVal sIndicatorFormula As String, _
                               ByVal bCompile As Boolean) As Boolean

  Function BuildInternalIndicator(ByVal sIndicatorName As String, _
                               ByVal sIndicatorFormula As String, _
                               ByVal bCompile As Boolean, _
                               ByRef sErrors As String) As Boolean

  ''' <summary>
  ''' Produces a name for a formula from a base name and passes it back through sIndicatorName,
  ''' reporting success as a Boolean.
  ''' </summary>
  Function GetInternalIndicatorName(ByVal sIndicatorFormula As String, _
                                    ByVal sIndicatorNameBase As String, _
                                    ByRef sIndicatorName As String) As Boolean

  Sub TouchInternalIndicator(ByVal sIndicatorFormula As String)

End Interface
