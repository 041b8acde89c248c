''' <summary>
''' Binds a compiled user script to a float function and runs it on request. On construction it
''' registers with goIDE for compile notifications and looks up two delegates in the script's
''' module: the function itself and an optional init procedure that receives this object as
''' IVBAPlottable. The init procedure calls back into the Param, Description and ShortName members
''' to define parameters and labels, and GetDelegate clears parameters and lines before each such
''' call. GetFloatData and GetFloatDataWithParameters run the function between _PushObjects and
''' _PopObjects, report exceptions to goIDE, and count only a non-empty result as success.
''' </summary>
Public NotInheritable Class CVBAFuncFloat
    Inherits CallaRo.CFloatFunctionBase
    Implements VelsaNor.IVBAPlottable
    Implements ICompileNotification

    Private Delegate Sub DelegateInit(ByVal oPlottable As VelsaNor.IVBAPlottable)
    ''' <summary>
    ''' The Single() type is taken from an empty array instance, so it is the same Type as
    ''' GetType(Single()). It is the return type required when looking up the function delegate.
    ''' </summary>
    Private Shared ReadOnly moReturnType As Type = (New Single() {}).GetType
    ''' <summary>
    ''' Parameter list of the init procedure, a single IVBAPlottable, matching DelegateInit.
    ''' </summary>
    Private ReadOnly matInitType() As Type = {GetType(VelsaNor.IVBAPlottable)}
    ''' <summary>
    ''' Paired with the Sub signature of DelegateInit when asking goIDE for the init delegate.
    ''' </summary>
    Private ReadOnly matInitReturnType As Type = Nothing
    ''' <summary>
    ''' Must match DelegateFloatFunction's parameters (Single(), Boolean), or the lookup cannot
    ''' produce that delegate type.
    ''' </summary>
    Private ReadOnly matParamType() As Type = _
    {GetType(Single()), GetType(Boolean)}
    Private Const msPARAMID As String = "ByVal afParam() As Single"
    Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"
    ''' <summary>
    ''' Template declaration whose placeholder name "_FloatFunction" GetProcInfo replaces with the
    ''' script's file name.
    ''' </summary>
    Private Const msPROCPLOT As String = "Public Function _FloatFunction(" & msPARAMID & msPLOTFLAG & ") As Single()"
    Private mdelInit As DelegateInit
    Private msPath As String

    '-----------------------
    'EP3.0 Addon Support
    '-----------------------
    Private Delegate Function DelegateFloatFunction(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Single()
    Private mdelFloatFunction As DelegateFloatFunction

    ''' <summary>
    ''' Shared by all instances and only ever incremented, so each instance gets a distinct compile
    ''' key for the life of the process.
    ''' </summary>
    Private Shared mnNumObjects As Integer = 0
    Private msCompileKey As String = ""

    Private moStackTrace As Diagnostics.StackTrace

#Region " IVBAPlottable - Expert Philosophy 2.0 Syntax - Backward Compatibility"
    Public Sub SetNumParameters(ByVal nNumParameters As Integer) Implements VelsaNor.IVBAPlottable.SetNumParameters
        NumParameters = nNumParameters
    End Sub
    ''' <summary>
    ''' Line names are ignored for float functions; the call is accepted only so that init scripts
    ''' written for the interface still run.
    ''' </summary>
    Public Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String) Implements VelsaNor.IVBAPlottable.InitLineNames
        'nop
    End Sub
    ''' <summary>
    ''' Replaces only the description and keeps the current library ID, name and short name.
    ''' </summary>
    Public Sub Description(ByVal sDescription As String) Implements VelsaNor.IVBAPlottable.Description
        InitializeDescription(LibraryID, Name, MyBase.ShortName, sDescription)
    End Sub
    Public Sub ShortName(ByVal sShortName As String) Implements VelsaNor.IVBAPlottable.ShortName
        InitializeDescription(LibraryID, Name, sShortName, MyBase.Description)
    End Sub
    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double) Implements VelsaNor.IVBAPlottable.Param
        ' Double values are narrowed to Single and forwarded to the Single overload, so the
        ' parameter is registered as eREAL.
        Me.IVBAPlottable_Param(nParamID, sName, CType(dblFixed, Single))
    End Sub
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single) Implements VelsaNor.IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.eREAL, fFixed)
    End Sub
    ''' <summary>
    ''' Integer overloads register the parameter as eINTEGER, and any display or optimization bounds
    ''' are converted to Single.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer) Implements VelsaNor.IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.eINTEGER, nFixed)
    End Sub
    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double) Implements VelsaNor.IVBAPlottable.Param
        Me.IVBAPlottable_Param(nParamID, sName, CType(dblFixed, Single), CType(dblDisplayMin, Single), CType(dblDisplayMax, Single))
    End Sub
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single) Implements VelsaNor.IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.eREAL, fFixed)
        Me.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
    End Sub
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer) Implements VelsaNor.IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.eINTEGER, nFixed)
        Me.InitializeParameterDisplaySettings(nParamID, CType(nDisplayMin, Single), CType(nDisplayMax, Single))
    End Sub
    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double, ByVal bOptimize As Boolean, ByVal dblMin As Double, ByVal dblMax As Double, ByVal dblIncrement As Double) Implements VelsaNor.IVBAPlottable.Param
        Me.IVBAPlottable_Param(nParamID, sName, CType(dblFixed, Single), CType(dblDisplayMin, Single), CType(dblDisplayMax, Single), bOptimize, CType(dblMin, Single), CType(dblMax, Single), CType(dblIncrement, Single))
    End Sub
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single) Implements VelsaNor.IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.eREAL, fFixed)
        Me.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
        ' Optimization range and step are applied after the parameter exists, because
        ' InitializeParameters runs first in this method.
        Me.InitializeOptimization(nParamID, fMin, fMax, fIncrement, bOptimize)
    End Sub
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer, ByVal bOptimize As Boolean, ByVal nMin As Integer, ByVal nMax As Integer, ByVal nIncrement As Integer) Implements VelsaNor.IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.eINTEGER, nFixed)
        Me.InitializeParameterDisplaySettings(nParamID, CType(nDisplayMin, Single), CType(nDisplayMax, Single))
        Me.InitializeOptimization(nParamID, CType(nMin, Single), CType(nMax, Single), CType(nIncrement, Single), bOptimize)
    End Sub
#End Region


#Region " Bookkeeping "
    Public Sub New(ByVal sPath As String)
        mnNumObjects += 1
        ' For example, the third instance built in the process gets the key "CVBAFuncFloat_3".
        msCompileKey = "CVBAFuncFloat_" & mnNumObjects.ToString
        msPath = sPath
        Dim sName As String = IO.Path.GetFileNameWithoutExtension(sPath)
        ' Default name, short name and description all come from the file name, e.g.
        ' "C:\x\MyFunc.vb" gives "MyFunc". They are set before GetDelegate so the init script's
        ' Description and ShortName calls can override them.
        InitializeDescription(0, sName, sName, sName)

        goIDE.AddCompileNotification(Me)
        ' Runs the init procedure right away, so parameters exist before the first data request.
        GetDelegate()
    End Sub
    Public Overrides Sub Dispose()
        ' Unregistering comes first, so a later compile cannot call GetDelegate on this object
        ' after its path and delegates are cleared.
        goIDE.RemoveCompileNotification(Me)
        msCompileKey = ""
        msPath = ""
        mdelFloatFunction = Nothing
        mdelInit = Nothing
        MyBase.Dispose()
    End Sub
    ''' <summary>
    ''' Recompiles of library or module projects leave the delegates as they are; any other compile
    ''' type looks them up again and reruns init.
    ''' </summary>
    Private Sub UpdateDelegate(ByVal nCompileType As CallaRo.enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        Select Case nCompileType
            Case CallaRo.enuVBACompileProject.eLibrary, CallaRo.enuVBACompileProject.eModule
                Return
            Case Else
                GetDelegate()
        End Select
    End Sub
    Private Function Key() As String Implements ICompileNotification.Key
        Return msCompileKey
    End Function
    Private Function StackTrace() As String Implements ICompileNotification.StackTrace
        If (moStackTrace IsNot Nothing) Then
            Return moStackTrace.ToString
        End If
        ' Fixed text returned when no stack trace object is held.
        Return "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
    End Function
    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, ByRef sParamID As String, ByRef oReturnType As System.Type, ByRef sPlotFlag As String)
        ' For file name "MyFunc" this yields "Public Function MyFunc(ByVal afParam() As Single,
        ' ByVal _bPlotFlag As Boolean) As Single()".
        sDelegateDeclaration = msPROCPLOT.Replace("_FloatFunction", sFileName) 'hacky, but 100% pragmatic
        sParamID = msPARAMID
        sPlotFlag = msPLOTFLAG
        oReturnType = CVBAFuncFloat.moReturnType
    End Sub
    Private Sub GetDelegate()
        Dim sName As String = IO.Path.GetFileNameWithoutExtension(msPath)
        ' Both lookups use module "_mod" plus the file name and a procedure with the file name
        ' itself. For "MyFunc", that is procedure "MyFunc" in "_modMyFunc", matched by delegate
        ' type, parameter types and return type.
        mdelFloatFunction = DirectCast(goIDE.GetDelegate("_mod" & sName, sName, GetType(DelegateFloatFunction), matParamType, moReturnType), DelegateFloatFunction)
        mdelInit = DirectCast(goIDE.GetDelegate("_mod" & sName, sName, GetType(DelegateInit), matInitType, matInitReturnType), DelegateInit)
        ' Without an init delegate, existing parameters and lines are left untouched. With one,
        ' they are reset first so that parameters dropped from the script do not survive a
        ' recompile.
        If (mdelInit IsNot Nothing) Then
            ResetParameters()
            ResetLines()
            mdelInit(Me)
        End If
    End Sub
#End Region


#Region " CallaRo Licensed Functionality "
    Public Overrides Function GetFloatData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afData() As Single) As Boolean
        ' A function that is not bound, or a missing data object, fails quietly without running
        ' the script.
        If ((mdelFloatFunction Is Nothing) OrElse (oDP Is Nothing)) Then Return False
        ' Sets up the script's context (script type and data object) for the duration of the call.
        ' The Finally block always pops it, so the push and pop stay balanced even on the error
        ' return.
        VelsaNor._modMain._PushObjects(CallaRo.enumVBAScriptType.eScriptType_FloatFunction, oDP, Nothing, Nothing, CallaRo.enuSignals.eNULL, -1, -1, 0.0F, Nothing, Nothing)
        Try
            ' Uses the stored parameter values, with the plot flag False.
            afData = mdelFloatFunction(mafParamValue, False)
        Catch ex As Exception
            ' The error is reported with the symbol and the script's file name, and the caller
            ' gets False instead of the exception.
            goIDE.AddRuntimeError(oDP.Symbol, IO.Path.GetFileName(msPath), ex)
            Return False
        Finally
            VelsaNor._modMain._PopObjects()
        End Try
        ' Nothing or an empty array counts as failure, even though afData has already been
        ' assigned.
        Return (afData IsNot Nothing) AndAlso (afData.Length > 0)
    End Function
    Public Overrides Function GetFloatDataWithParameters(ByVal oDP As CallaRo.CNSDPBase, ByVal afParams() As Single, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afData() As Single) As Boolean
        If ((mdelFloatFunction Is Nothing) OrElse (oDP Is Nothing)) Then Return False

        VelsaNor._modMain._PushObjects(CallaRo.enumVBAScriptType.eScriptType_FloatFunction, oDP, Nothing, Nothing, CallaRo.enuSignals.eNULL, -1, -1, 0.0F, Nothing, Nothing)
        Try
            ' The caller's parameters drive this call and are then copied into mafParamValue, so
            ' later GetFloatData calls reuse them. The copy happens only if the script returned
            ' without an exception, and the array is allocated again when its length differs.
            afData = mdelFloatFunction(afParams, False)
            If (afParams IsNot Nothing) Then
                If (mafParamValue Is Nothing) OrElse (mafParamValue.Length <> afParams.Length) Then ReDim mafParamValue(afParams.Length - 1)
                Array.Copy(afParams, mafParamValue, afParams.Length)
            End If
        Catch ex As Exception
            goIDE.AddRuntimeError(oDP.Symbol, IO.Path.GetFileName(msPath), ex)
            Return False
        Finally
            VelsaNor._modMain._PopObjects()
        End Try

        Return (afData IsNot Nothing) AndAlso (afData.Length > 0)
    End Function
#End Region

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            ' True only when the function delegate was found; an init delegate alone does not
            ' count.
            Return (mdelFloatFunction IsNot Nothing)
        End Get
    End Property
End Class
