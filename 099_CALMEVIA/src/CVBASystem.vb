' Runs a user script module, named after the file at sPath, as a trading system. The constructor
' registers for compile notifications and fetches two delegates from goIDE: a system procedure
' taking parameter values and a plot flag, and an init procedure that receives this object as
' IVBAPlottable. The init procedure calls back into Param, InitLineNames, Description, ShortName
' and SetNumParameters to declare parameters and display lines. CreateSignals and CreatePlot push
' the data context with _PushObjects, invoke the system delegate with the current parameter
' values, and pop in a Finally. UpdateDelegate fetches the delegates again after compiles not on
' its skip list.
Imports CallaRo
Imports VelsaNor
Imports DorleRix
Imports System.IO
Imports System.Drawing

Public NotInheritable Class CVBASystem
  Inherits CSystemBase
  Implements IVBAPlottable, ICompileNotification

  ' Const strings used for building code string for dynamic compiling
  Private ReadOnly matInitType(), matParamType() As System.Type, matInitReturnType As Type
  Private Const msPARAMID As String = "ByVal afParam() As Single"
  Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"
  ''' <summary>
  ''' GetProcInfo swaps "_System" for the script's file name, so "Trend" gives "Public Sub
  ''' Trend(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean)".
  ''' </summary>
  Private Const msPROCSYSTEM As String = "Public Sub _System(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean)"


  ''' <summary>
  ''' The script's init procedure gets this instance and declares its parameters and lines through
  ''' the IVBAPlottable callbacks.
  ''' </summary>
  Private Delegate Sub DelegateInit(ByVal oPlottable As IVBAPlottable)

  Private Delegate Sub DelegateSystem(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean)

  ''' <summary>
  ''' Compiled depends only on the system delegate; a script without an init procedure still counts
  ''' as compiled.
  ''' </summary>
  Public Overrides ReadOnly Property Compiled() As Boolean
    Get
      Return (mdelSystem IsNot Nothing)
    End Get
  End Property

  Private msPath As String
  ''' <summary>
  ''' Nothing, because the system procedure is a Sub. GetDelegate and GetProcInfo both use it.
  ''' </summary>
  Private Shared ReadOnly moReturnType As Type = Nothing
  Private mdelSystem As DelegateSystem
  Private mdelInit As DelegateInit

#Region " Interface New "

  ''' <summary>
  ''' The type arrays are filled before GetDelegate, which needs them. Registration also comes
  ''' before GetDelegate, so later compiles can fetch the delegates again.
  ''' </summary>
  Public Sub New(ByVal sPath As String)
    matInitType = {GetType(IVBAPlottable)}
    matInitReturnType = Nothing

    matParamType = {GetType(Single()), GetType(Boolean)}

    ' The shared counter is never decremented, so each instance gets its own key. For example, the
    ' third instance gets "CVBASystem_3".
    mnNumObjects += 1
    msCompileKey = "CVBASystem_" & mnNumObjects.ToString()
    msPath = sPath
    ' "Scripts\Trend.vb" gives "Trend", which is used as name, short name and description until
    ' the init script replaces them.
    Dim sName As String = IO.Path.GetFileNameWithoutExtension(sPath)
    InitializeDescription(0, sName, sName, sName)
    InitializeMenuCategory("OmniLanguage")
    InitializeDisplaySettings(1)
    goIDE.AddCompileNotification(Me)
    GetDelegate()
  End Sub 'New

  ''' <summary>
  ''' Unregistering first stops any further UpdateDelegate calls. Clearing the delegates makes
  ''' Compiled false and makes both Create methods return early.
  ''' </summary>
  Public Overrides Sub Dispose()
    goIDE.RemoveCompileNotification(Me)
    msCompileKey = ""
    msPath = ""
    mdelSystem = Nothing
    mdelInit = Nothing
    ' These deletes should be done last!
    MyBase.Dispose()
  End Sub

#End Region

#Region " Interface ICompileNotification "

  ''' <summary>
  ''' Whole-project compile kinds are skipped; every other compile type fetches both delegates
  ''' again.
  ''' </summary>
  Private Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
    Select Case nCompileType
      Case enuVBACompileProject.vbacpAddAndCompileAll, enuVBACompileProject.vbacpDelAndCompileAll,
           enuVBACompileProject.vbacpCompileAll, enuVBACompileProject.vbacpCompileAllFromCache,
           enuVBACompileProject.vbacpCompileAllProjects, enuVBACompileProject.vbacpAddAndCompileAllProjects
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

  ''' <summary>
  ''' Shared by all instances, and used only to build unique compile keys.
  ''' </summary>
  Private Shared mnNumObjects As Int32
  Private msCompileKey As String = ""
  Private moStackTrace As System.Diagnostics.StackTrace

#End Region

#End Region

#Region " Member Declarations Used by the Parser "
  ''' <summary>
  ''' Gives the parser the procedure header, parameter text, plot-flag text and return type for a
  ''' script file named sFileName.
  ''' </summary>
  Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type, ByRef sPlotFlag As String)
    sDelegateDeclaration = msPROCSYSTEM.Replace("_System", sFileName)
    sParamID = msPARAMID
    sPlotFlag = msPLOTFLAG
    oReturnType = moReturnType
  End Sub 'GetProcInfo

#End Region

  ''' <summary>
  ''' The module is looked up as "_mod" plus the file's base name, and the procedure by that base
  ''' name. The init delegate runs on every fetch, so the Param overloads must tolerate parameters
  ''' that already exist. In both branches, a script that declares no parameters gets an empty
  ''' parameter set.
  ''' </summary>
  Private Sub GetDelegate()
    Dim sModName As String = Path.GetFileNameWithoutExtension(msPath)
    mdelSystem = CType(goIDE.GetDelegate("_mod" & sModName, sModName, GetType(DelegateSystem), matParamType, moReturnType), DelegateSystem)
    mdelInit = CType(goIDE.GetDelegate("_mod" & sModName, sModName, GetType(DelegateInit), matInitType, matInitReturnType), DelegateInit)
    If mdelInit IsNot Nothing Then
      mdelInit.Invoke(Me)
      If NumParameters = 0 Then
        ' No parameters where initialized - this is also legal.
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
      End If
    Else
      If NumParameters = 0 Then
        ' No parameters where initialized - this is also legal.
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
      End If
    End If
  End Sub 'GetDelegate

#Region " Populate Methods "

  ''' <summary>
  ''' Returns silently when there is no compiled delegate or no data. Records nStartRec to nEndRec
  ''' are pushed, and the plot flag is False. The Finally keeps push and pop balanced even when the
  ''' script throws.
  ''' </summary>
  Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
    If mdelSystem Is Nothing Then Return
    If oDP Is Nothing Then Return

    _PushObjects(enumVBAScriptType.vbastSystem, oDP, Nothing, oSignals, enuSignals.all, nStartRec, nEndRec, 0, Me, Nothing, Nothing)
    Try
      mdelSystem.Invoke(mafParamValue, False)
    Catch ex As Exception
      ' A script exception is logged against the symbol and the file name, and is not rethrown.
      goIDE.AddRuntimeError(oDP.Symbol, Path.GetFileName(msPath), ex)
    Finally
      _PopObjects()
    End Try
  End Sub 'CreateSignals

  ''' <summary>
  ''' Always covers the full data range; 500 records give 0 to 499. The plot flag is True.
  ''' </summary>
  Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
    If mdelSystem Is Nothing Then Return
    If oDP Is Nothing Then Return

    _PushObjects(enumVBAScriptType.vbastSystem, oDP, oPlot, oSignals, enuSignals.all, 0, oDP.NumRec - 1, 0, Me, Nothing, Nothing)
    Try
      mdelSystem.Invoke(mafParamValue, True)
    Catch ex As Exception
      goIDE.AddRuntimeError(oDP.Symbol, Path.GetFileNameWithoutExtension(msPath), ex)
      ' On a script failure, the method pops and returns before _PlotMultiple, so nothing is
      ' plotted.
      _PopObjects()
      Return
    End Try
    ' _PlotMultiple runs only after a successful invoke. Its exceptions are not caught here, but
    ' the Finally still pops.
    Try
      _PlotMultiple()
    Finally
      _PopObjects()
    End Try
  End Sub 'CreatePlot

#End Region

#Region " Populate Properties"

  ''' <summary>
  ''' Always reports valid parameters and never sets sErrorDescription.
  ''' </summary>
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
    Return True
  End Function 'ValidParameters

#End Region

#Region " Testing "

  Public Sub SetNumParameters(ByVal nNumParameters As Int32) Implements VelsaNor.IVBAPlottable.SetNumParameters
    NumParameters = nNumParameters
  End Sub 'SetNumParameters

  ''' <summary>
  ''' When nNumLines equals the current colour count, the existing colours (converted from Win32
  ''' values), styles and widths are kept. Otherwise only the count and names are set; for example,
  ''' 2 lines against 3 colours take the names-only path.
  ''' </summary>
  Public Sub InitLineNames(ByVal nNumLines As Int32, ParamArray asLineNames() As String) Implements VelsaNor.IVBAPlottable.InitLineNames
    If asLineNames Is Nothing Then Return
    If nNumLines = ArrLineColor.Length Then
      Dim aoColor(ArrLineColor.Length - 1) As Color
      For n As Int32 = 0 To ArrLineColor.Length - 1
        aoColor(n) = ColorTranslator.FromWin32(ArrLineColor(n))
      Next n
      InitializeDisplaySettings(nNumLines, asLineNames, aoColor, ArrLineStyle, ArrLineWidth, Nothing)
    Else
      InitializeDisplaySettings(nNumLines, asLineNames)
    End If
  End Sub 'InitLineNames

  ''' <summary>
  ''' Keeps the current name and short name and replaces only the description.
  ''' </summary>
  Public Shadows Sub Description(ByVal sDescription As String) Implements VelsaNor.IVBAPlottable.Description
    InitializeDescription(LibraryID, [Name], MyBase.ShortName, sDescription)
  End Sub 'Description

  ''' <summary>
  ''' Keeps the current name and description and replaces only the short name.
  ''' </summary>
  Public Shadows Sub ShortName(ByVal sShortName As String) Implements VelsaNor.IVBAPlottable.ShortName
    InitializeDescription(LibraryID, [Name], sShortName, MyBase.Description)
  End Sub 'ShortName

  ''' <summary>
  ''' The Double overloads narrow each value with CSng and forward to the Single overloads.
  ''' </summary>
  Public Sub Param(ByVal nParamID As Int32, ByVal sName As String, ByVal dblFixed As Double) Implements VelsaNor.IVBAPlottable.Param
    IVBAPlottable_Param(nParamID, sName, CSng(dblFixed))
  End Sub

  ''' <summary>
  ''' A parameter that already exists keeps its first default, so running init again does not reset
  ''' it.
  ''' </summary>
  Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single) Implements IVBAPlottable.Param

    'Testing if Parameter is not already created - Error for next Statement
    If IsParameterInitialized(nParamID, sName, Me) Then Return

    InitializeParameters(nParamID, sName, enuParamType.Float, fFixed)
  End Sub 'IVBAPlottable_Param

  Public Sub IVBAPlottable_Param(ByVal nParamID As Int32, ByVal sName As String, ByVal nFixed As Int32) Implements IVBAPlottable.Param

    'Testing if Parameter is not already created - Error for next Statement
    If IsParameterInitialized(nParamID, sName, Me) Then Return

    InitializeParameters(nParamID, sName, enuParamType.Int, nFixed)
  End Sub 'IVBAPlottable_Param
  Public Sub Param(ByVal nParamID As Int32, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double) Implements VelsaNor.IVBAPlottable.Param
    IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax))
  End Sub

  ''' <summary>
  ''' The display range is applied even to an existing parameter, so a new init run updates the
  ''' range but not the default.
  ''' </summary>
  Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single) Implements IVBAPlottable.Param

    Dim bNotInitialized As Boolean = Not IsParameterInitialized(nParamID, sName, Me)
    'Testing if Parameter is not already created - Error for next Statement
    If bNotInitialized Then InitializeParameters(nParamID, sName, enuParamType.Float, fFixed)

    InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
  End Sub 'IVBAPlottable_Param

  Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer) Implements IVBAPlottable.Param

    Dim bNotInitialized As Boolean = Not IsParameterInitialized(nParamID, sName, Me)
    'Testing if Parameter is not already created - Error for next Statement
    If bNotInitialized Then InitializeParameters(nParamID, sName, enuParamType.Int, nFixed)

    InitializeParameterDisplaySettings(nParamID, nDisplayMin, nDisplayMax)
  End Sub 'IVBAPlottable_Param

  Public Sub Param(ByVal nParamID As Int32, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double, ByVal bOptimize As Boolean, ByVal dblMin As Double, ByVal dblMax As Double, ByVal dblIncrement As Double) Implements VelsaNor.IVBAPlottable.Param
    IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax), bOptimize, CSng(dblMin), CSng(dblMax), CSng(dblIncrement))
  End Sub

  ''' <summary>
  ''' Besides the display range, this sets the optimization range and step, and whether the
  ''' parameter is optimized, on every call.
  ''' </summary>
  Public Sub IVBAPlottable_Param(ByVal nParamID As Int32, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single) Implements IVBAPlottable.Param

    Dim bNotInitialized As Boolean = Not IsParameterInitialized(nParamID, sName, Me)
    'Testing if Parameter is not already created - Error for next Statement
    If bNotInitialized Then InitializeParameters(nParamID, sName, enuParamType.Float, fFixed)

    InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
    InitializeOptimization(nParamID, fMin, fMax, fIncrement, bOptimize)
  End Sub 'IVBAPlottable_Param

  ''' <summary>
  ''' Integer version of the optimizing overload, stored as enuParamType.Int.
  ''' </summary>
  Public Sub IVBAPlottable_Param(ByVal nParamID As Int32, ByVal sName As String, ByVal nFixed As Int32, ByVal nDisplayMin As Int32, ByVal nDisplayMax As Int32, ByVal bOptimize As Boolean, ByVal nMin As Int32, ByVal nMax As Int32, ByVal nIncrement As Int32) Implements IVBAPlottable.Param

    Dim bNotInitialized As Boolean = Not IsParameterInitialized(nParamID, sName, Me)
    'Testing if Parameter is not already created - Error for next Statement
    If bNotInitialized Then InitializeParameters(nParamID, sName, enuParamType.Int, nFixed)

    InitializeParameterDisplaySettings(nParamID, nDisplayMin, nDisplayMax)
    InitializeOptimization(nParamID, nMin, nMax, nIncrement, bOptimize)
  End Sub 'IVBAPlottable_Param
#End Region

End Class 'CVBASystem
