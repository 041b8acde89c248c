Option Explicit On
Option Strict On

Imports CallaRo
Imports DorleRix.mod_Library
Imports VelsaNor.CALMEVIACompiler
Imports System.Drawing.Design
Imports VelsaNor
Imports System.ComponentModel
Imports NSEditor

''' <summary>
''' A Boolean plottable backed by a compiled script function named after its file. It relinks to
''' that function after compiles and returns one true/false value per bar.
''' </summary>
Public NotInheritable Class CVBAFilter
    Inherits CBoolFunctionBase
    Implements IVBAPlottable
    Implements ICompileNotification

    'property setting vars for initialize
    'fixed length values: indicator collection
    Private ReadOnly matInitType() As System.Type = New System.Type() {GetType(IVBAPlottable)}
    ''' <summary>
    ''' Nothing means the init routine is a Sub.
    ''' </summary>
    Private ReadOnly matInitReturnType As System.Type = Nothing         'delegate calls return nothing
    Private ReadOnly matParamType() As System.Type = New System.Type() {GetType(Single()), GetType(Boolean)} 'user function returns a single value, val Parameters is a single array
    Private ReadOnly moReturnType As System.Type = GetType(Boolean())

    Private Const msPARAMID As String = "ByVal afParam() As Single"
    Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"
    Private Const msPROCPLOT As String = "Public Function _BooleanFunction(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Boolean()"

    'Paramete and Plot function delegates
    Private Delegate Function DelegateBooleanFunction(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Boolean()
    ''' <summary>
    ''' The script's init routine receives this object and configures it through the
    ''' IVBAPlottable calls.
    ''' </summary>
    Private Delegate Sub DelegateInit(ByVal oPlottable As IVBAPlottable)


    Private mdelInit As DelegateInit
    Private msPath As String
    Private mdelBooleanFunction As DelegateBooleanFunction

    'utility function used by idebase to extract the function delegate/param info
    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, ByRef sParamID As String, ByRef bProcIsFunction As Boolean, ByRef sPlotFlag As String) 'utility function for plotting only params and strings returned, rest initialized here
        ' The placeholder name is replaced by the file name. Example: file "Breakout" gives
        ' "Public Function Breakout(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As
        ' Boolean()".
        sDelegateDeclaration = msPROCPLOT.Replace("_BooleanFunction", sFileName)
        sParamID = msPARAMID
        sPlotFlag = msPLOTFLAG
        bProcIsFunction = True
    End Sub
    Private Shared mnNumObjects As Integer
    Private msCompileKey As String = ""
    Private moStackTrace As System.Diagnostics.StackTrace

    Public Sub SetNumParameters(ByVal nNumParameters As Integer) Implements IVBAPlottable.SetNumParameters
        Me.NumParameters = nNumParameters
    End Sub

    Public Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String) Implements IVBAPlottable.InitLineNames
        ' A call with no names leaves the display settings untouched.
        If asLineNames Is Nothing Then Return 'it's legal to call this function with no paramters, line names will be given LineNum syntax

        ' When the line count is unchanged, the existing colours, styles and widths are kept.
        ' Any other count falls back to default display settings.
        If nNumLines = Me.ArrLineColor.Length Then
            'set user defined line color, style, and width to values already initialized
            Dim oColor(Me.ArrLineColor.Length - 1) As Color
            Dim k As Integer 'copy ArrLinColor to Color array for initialization (calls to translate are inefficient, so we only do it once here)
            For k = 0 To Me.ArrLineColor.Length - 1
                ' The stored Win32 colour values are converted once here instead of on each
                ' use.
                oColor(k) = ColorTranslator.FromWin32(Me.ArrLineColor(k))
            Next
            Me.InitializeDisplaySettings(nNumLines, asLineNames, oColor, Me.ArrLineStyle, Me.ArrLineWidth, Nothing)
        Else
            Me.InitializeDisplaySettings(nNumLines, asLineNames)
        End If
    End Sub

    Public Sub Description(ByVal sDescription As String) Implements IVBAPlottable.Description
        InitializeDescription(MyBase.LibraryID, MyBase.Name, MyBase.ShortName, sDescription)
    End Sub

    Public Sub ShortName(ByVal sShortName As String) Implements IVBAPlottable.ShortName
        InitializeDescription(MyBase.LibraryID, MyBase.Name, sShortName, MyBase.Description)
    End Sub

    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double) Implements IVBAPlottable.Param
        ' Double values are narrowed to Single, so a parameter keeps about 7 significant
        ' digits.
        IVBAPlottable_Param(nParamID, sName, CSng(dblFixed))
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single) Implements VelsaNor.IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.standard, fFixed)
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer) Implements VelsaNor.IVBAPlottable.Param
        ' Integer parameters are stored as Single with the int type tag. Values above
        ' 16,777,216 (2^24) are no longer exact.
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.int, CSng(nFixed))
    End Sub

    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double) Implements IVBAPlottable.Param
        IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax))
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single) Implements VelsaNor.IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.standard, fFixed)
        Me.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer) Implements VelsaNor.IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.int, CSng(nFixed))
        Me.InitializeParameterDisplaySettings(nParamID, CSng(nDisplayMin), CSng(nDisplayMax))
    End Sub

    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double, ByVal bOptimize As Boolean, ByVal dblMin As Double, ByVal dblMax As Double, ByVal dblIncrement As Double) Implements IVBAPlottable.Param
        IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax), bOptimize, CSng(dblMin), CSng(dblMax), CSng(dblIncrement))
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single) Implements VelsaNor.IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.standard, fFixed)
        Me.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
        ' Order matters: the parameter is created first, then its display range and
        ' optimisation range are attached by nParamID.
        Me.InitializeOptimization(nParamID, fMin, fMax, fIncrement, bOptimize)
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer, ByVal bOptimize As Boolean, ByVal nMin As Integer, ByVal nMax As Integer, ByVal nIncrement As Integer) Implements VelsaNor.IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.int, CSng(nFixed))
        Me.InitializeParameterDisplaySettings(nParamID, CSng(nDisplayMin), CSng(nDisplayMax))
        Me.InitializeOptimization(nParamID, CSng(nMin), CSng(nMax), CSng(nIncrement), bOptimize)
    End Sub

    Public Overrides ReadOnly Property PlotType() As CallaRo.enuPlotType
        Get
            Return CallaRo.enuPlotType.Booleans
        End Get
    End Property

    Public Sub New(ByVal sPath As String)
        ' The counter is shared and never decremented, so each instance gets a unique key such
        ' as "CVBAFilter_1" or "CVBAFilter_2", even after others are disposed.
        mnNumObjects += 1
        msCompileKey = "CVBAFilter_" & mnNumObjects.ToString
        msPath = sPath
        'set initial values
        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(sPath)
        ' LibraryID is 0, and the file name serves as long name, short name and description
        ' until the script overrides them.
        Me.InitializeDescription(0, sName, sName, sName) 'by default have same short name, long name, etc.

        'getting of delegates is done in compiler, but after CVBAFunctions are all Created
        'the compiler compiles these functions only after they have been added the the IDE VBAFunctions collection
        'so compile notification is done after this is created/added to the VBAFunctions collection
        'here we just create it, add notice event, and get the delegates ourselves (at least the new ones)
        goIDE.AddCompileNotification(Me)
        ' The script may not be compiled yet, in which case both delegates stay Nothing until
        ' a compile notification relinks them.
        GetDelegate()
    End Sub

    Public Overrides Sub Dispose()
        goIDE.RemoveCompileNotification(Me)
        ' The compile notification is removed before the key is cleared, so the registration
        ' is looked up under its original key.
        msCompileKey = ""
        MyBase.Dispose()
    End Sub

    'handle compile notification, refresh the delegates so that fxn calls will 
    'return new values for "old" instances
    Private Overloads Sub UpdateDelegate(ByVal nCompileType As CallaRo.enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        'this can/should be called more efficiently - should get something in compile event that tells how much needs to be compiled
        If nCompileType = CallaRo.enuVBACompileProject.Script OrElse nCompileType = CallaRo.enuVBACompileProject.DateRange Then Return 'if script is just compiled, don't need to reget delegate/init yet
        GetDelegate()
    End Sub

    Private Function Key() As String Implements ICompileNotification.Key
        Return msCompileKey
    End Function
    Private Function StackTrace() As String Implements ICompileNotification.StackTrace
        If moStackTrace IsNot Nothing Then
            Return moStackTrace.ToString
        Else
            ' Placeholder text is returned when no trace was captured.
            Return "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
        End If
    End Function
    Private Sub GetDelegate()
        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(msPath)
        ' The script function must live in module "_mod" + file name and take (Single(),
        ' Boolean) returning Boolean(), the same shape as msPROCPLOT. A mismatch leaves the
        ' delegate Nothing, so data and plot calls return early.
        mdelBooleanFunction = DirectCast(goIDE.GetDelegate("_mod" & sName, sName, GetType(DelegateBooleanFunction), matParamType, moReturnType), DelegateBooleanFunction)
        mdelInit = DirectCast(goIDE.GetDelegate("_mod" & sName, sName, GetType(DelegateInit), matInitType, matInitReturnType), DelegateInit)
        ' If the script has no init routine, the previous parameters stay as they are.
        ' Otherwise they are cleared first, because init calls back into this object's Param,
        ' SetNumParameters, InitLineNames, Description and ShortName members.
        If mdelInit IsNot Nothing Then
            ResetParameters() 'reset the parameters for the function
            mdelInit.Invoke(Me)
        End If
    End Sub

    Public Overloads Overrides Function GetBooleanDataWithParameters(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afParams() As Single, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef abData() As Boolean) As Boolean
        If mdelBooleanFunction Is Nothing Then Return False
        If oDP Is Nothing Then Return False 'trap for stand alone

        ' The data series and record range are pushed as script context before the call.
        ' Finally pops them even when the Catch returns early, so the context stack stays
        ' balanced.
        _PushObjects(CallaRo.enumVBAScriptType.object_SystemID, oDP, nStartRec, nEndRec, Nothing, Nothing, CallaRo.enuSignals.None, -1, -1, 0.0F, Nothing, Nothing)
        Try
            Try
                abData = mdelBooleanFunction.Invoke(afParams, False)
                ' A Nothing afParams leaves the saved parameter values unchanged.
                If afParams IsNot Nothing Then
                    ' The buffer is resized to match every call, so later GetBooleanData and
                    ' Plot calls reuse exactly these values. An empty afParams gives ReDim
                    ' (-1), which is a zero-length array.
                    ReDim mafParamValue(afParams.Length - 1)
                    Array.Copy(afParams, mafParamValue, afParams.Length)
                End If
            Catch ex As Exception
                ' Script exceptions are reported against the symbol and file name and never
                ' propagate. abData then keeps whatever the caller passed in.
                goIDE.AddRuntimeError(oDP.Symbol, System.IO.Path.GetFileName(msPath), ex)
                Return False
            End Try
        Finally
            _PopObjects()
        End Try

        ' True only when the script returned at least one value. Nothing or an empty array
        ' counts as failure.
        Return (abData IsNot Nothing AndAlso abData.Length > 0)
    End Function
    Public Overloads Overrides Function GetBooleanData(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef abData() As Boolean) As Boolean
        ' This reruns the script with the parameter values saved by the last successful
        ' parameterised call.
        Return GetBooleanDataWithParameters(oDP, nStartRec, nEndRec, mafParamValue, anLongScore, anShortScore, abData)
    End Function
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
        If mdelBooleanFunction Is Nothing Then Return
        If oDP Is Nothing Then Return 'trap for stand alone usage (no DP) - we assume plots are turned off also so there is no problem 
        ' Me is pushed so the script can plot through this object. The plot flag is True here,
        ' as opposed to False for data requests.
        _PushObjects(CallaRo.enumVBAScriptType.object_SystemID, oDP, oPlot, Nothing, CallaRo.enuSignals.None, -1, -1, 0.0F, Me, Nothing, Nothing)
        Try
            Try
                Dim abData() As Boolean = mdelBooleanFunction.Invoke(mafParamValue, True)  'bPlotFlag is hardcoded to True (actually True for Plot call)
                _PlotMultiple()
            Catch ex As Exception
                goIDE.AddRuntimeError(oDP.Symbol, System.IO.Path.GetFileName(msPath), ex)
                Return
            End Try
        Finally
            _PopObjects()
        End Try
    End Sub

End Class

''' <summary>
''' The same as CVBAFilter except that it accepts "ColorCharts__" file names, relinks on every
''' compile, also resets lines, passes score arrays to the script, and exposes Compiled.
''' </summary>
Public NotInheritable Class CVBAFuncBool
    Inherits CBoolFunctionBase
    Implements IVBAPlottable
    Implements ICompileNotification


    'property setting vars for initialize
    'fixed length values: indicator collection
    Private ReadOnly matInitType() As System.Type = New System.Type() {GetType(IVBAPlottable)}
    Private ReadOnly matInitReturnType As System.Type = Nothing         'delegate calls return nothing
    Private ReadOnly matParamType() As System.Type = New System.Type() {GetType(Single()), GetType(Boolean)} 'user function returns a single value, val Parameters is a single array
    ''' <summary>
    ''' This must be Shared because the Shared GetProcInfo hands it out.
    ''' </summary>
    Private Shared ReadOnly moReturnType As System.Type = GetType(Boolean())

    Private Const msPARAMID As String = "ByVal afParam() As Single"
    Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"
    Private Const msPROCPLOT As String = "Public Function _BooleanFunction(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Boolean()"

    'Paramele and Plot function delegates
    Private Delegate Function DelegateBooleanFunction(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Boolean()
    Private Delegate Sub DelegateInit(ByVal oPlottable As IVBAPlottable)

    Private mdelInit As DelegateInit
    Private msPath As String
    Private mdelBooleanFunction As DelegateBooleanFunction

    'utility function used by idebase to extract the function delegate/param info
    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, ByRef sParamID As String, ByRef oReturnType As System.Type, ByRef sPlotFlag As String) 'utility function for plotting only params and strings returned, rest initialized here
        sDelegateDeclaration = msPROCPLOT.Replace("_BooleanFunction", sFileName)
        sParamID = msPARAMID
        sPlotFlag = msPLOTFLAG
        oReturnType = moReturnType
    End Sub
    Private Shared mnNumObjects As Integer
    Private msCompileKey As String = ""
    Private moStackTrace As System.Diagnostics.StackTrace

    Public Sub SetNumParameters(ByVal nNumParameters As Integer) Implements IVBAPlottable.SetNumParameters
        Me.NumParameters = nNumParameters
    End Sub

    Public Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String) Implements IVBAPlottable.InitLineNames
        If asLineNames Is Nothing Then Return 'it's legal to call this function with no paramters, line names will be given LineNum syntax

        If nNumLines = Me.ArrLineColor.Length Then
            'set user defined line color, style, and width to values already initialized
            Dim oColor(Me.ArrLineColor.Length - 1) As Color
            Dim k As Integer 'copy ArrLinColor to Color array for initialization (calls to translate are inefficient, so we only do it once here)
            For k = 0 To Me.ArrLineColor.Length - 1
                oColor(k) = ColorTranslator.FromWin32(Me.ArrLineColor(k))
            Next
            Me.InitializeDisplaySettings(nNumLines, asLineNames, oColor, Me.ArrLineStyle, Me.ArrLineWidth, Nothing)
        Else
            Me.InitializeDisplaySettings(nNumLines, asLineNames)
        End If
    End Sub

    Public Sub Description(ByVal sDescription As String) Implements IVBAPlottable.Description
        InitializeDescription(MyBase.LibraryID, MyBase.Name, MyBase.ShortName, sDescription)
    End Sub

    Public Sub ShortName(ByVal sShortName As String) Implements IVBAPlottable.ShortName
        InitializeDescription(MyBase.LibraryID, MyBase.Name, sShortName, MyBase.Description)
    End Sub

    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double) Implements IVBAPlottable.Param
        IVBAPlottable_Param(nParamID, sName, CSng(dblFixed))
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single) Implements IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.standard, fFixed)
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer) Implements IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.int, CSng(nFixed))
    End Sub

    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double) Implements IVBAPlottable.Param
        IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax))
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single) Implements IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.standard, fFixed)
        Me.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer) Implements IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.int, CSng(nFixed))
        Me.InitializeParameterDisplaySettings(nParamID, CSng(nDisplayMin), CSng(nDisplayMax))
    End Sub

    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double, ByVal bOptimize As Boolean, ByVal dblMin As Double, ByVal dblMax As Double, ByVal dblIncrement As Double) Implements IVBAPlottable.Param
        IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax), bOptimize, CSng(dblMin), CSng(dblMax), CSng(dblIncrement))
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single) Implements IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.standard, fFixed)
        Me.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
        Me.InitializeOptimization(nParamID, fMin, fMax, fIncrement, bOptimize)
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer, ByVal bOptimize As Boolean, ByVal nMin As Integer, ByVal nMax As Integer, ByVal nIncrement As Integer) Implements IVBAPlottable.Param
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.int, CSng(nFixed))
        Me.InitializeParameterDisplaySettings(nParamID, CSng(nDisplayMin), CSng(nDisplayMax))
        Me.InitializeOptimization(nParamID, CSng(nMin), CSng(nMax), CSng(nIncrement), bOptimize)
    End Sub

    Public Sub New(ByVal sPath As String)
        mnNumObjects += 1
        ' Keys use the "CVBAFuncBool_" prefix so they cannot collide with CVBAFilter keys.
        msCompileKey = "CVBAFuncBool_" & mnNumObjects.ToString
        msPath = sPath
        'set initial values
        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(sPath)
        If sName.StartsWith("ColorCharts__") Then
            Dim sDir As String = System.IO.Path.GetDirectoryName(sPath)
            ' When the directory contains no backslash, LastIndexOf returns -1, so
            ' Substring(0) keeps the whole string.
            sDir = sDir.Substring(sDir.LastIndexOf("\") + 1)
            sName = sName.Remove(0, 13) 'remove color charts
            ' Precondition: after the 13-character "ColorCharts__" prefix is removed, the rest
            ' of the name must still contain "__". Otherwise IndexOf returns -1 and Remove
            ' throws. Example: "ColorCharts__Foo__Bar" in folder "...\MyDir" becomes
            ' "Foo__Bar", then "__Bar", then "ColorCharts__" & ScriptNameFix("MyDir") &
            ' "__Bar".
            sName = sName.Remove(0, sName.IndexOf("__"))
            sName = "ColorCharts__" & CIDE.ScriptNameFix(sDir) & sName
        End If
        Me.InitializeDescription(0, sName, sName, sName) 'by default have same short name, long name, etc.

        'getting of delegates is done in compiler, but after CVBAFunctions are all Created
        'the compiler compiles these functions only after they have been added the the IDE VBAFunctions collection
        'so compile notice is done after this is created/added to the VBAFunctions collection
        'here we just create it, add notice event, and get the delegates (at least the new ones)
        goIDE.AddCompileNotification(Me)
        GetDelegate()
    End Sub

    Public Overrides Sub Dispose()
        goIDE.RemoveCompileNotification(Me)
        msCompileKey = ""
        msPath = ""
        ' Clearing the delegates makes Compiled report False and makes data and plot calls
        ' return early.
        mdelBooleanFunction = Nothing
        mdelInit = Nothing
        MyBase.Dispose()
    End Sub

    'handle compile notice, refresh the delegates so that fxn calls will 
    'return new values for "old" instances
    Private Overloads Sub UpdateDelegate(ByVal nCompileType As CallaRo.enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        ' Unlike CVBAFilter, this relinks on every compile type, so each compile reruns init
        ' and resets parameters and lines.
        GetDelegate()
    End Sub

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
    Private Sub GetDelegate()
        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(msPath)
        ' This must build exactly the same name as the constructor does. The "_mod" & sName
        ' module lookup below only finds the compiled script if both computations agree.
        If sName.StartsWith("ColorCharts__") Then
            Dim sDir As String = System.IO.Path.GetDirectoryName(msPath)
            sDir = sDir.Substring(sDir.LastIndexOf("\") + 1)
            sName = sName.Remove(0, 13) 'remove color charts
            sName = sName.Remove(0, sName.IndexOf("__"))
            sName = "ColorCharts__" & CIDE.ScriptNameFix(sDir) & sName
        End If
        mdelBooleanFunction = DirectCast(goIDE.GetDelegate("_mod" & sName, sName, GetType(DelegateBooleanFunction), matParamType, moReturnType), DelegateBooleanFunction)
        mdelInit = DirectCast(goIDE.GetDelegate("_mod" & sName, sName, GetType(DelegateInit), matInitType, matInitReturnType), DelegateInit)
        If mdelInit IsNot Nothing Then
            ResetParameters() 'reset the parameters for the function
            ' Lines are also cleared so that InitLineNames calls from init start from a clean
            ' state.
            ResetLines()
            mdelInit.Invoke(Me)
        End If
    End Sub

    Public Overloads Overrides Function GetBooleanDataWithParameters(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afParams() As Single, ByVal anLongScore() As Short, ByVal anShortscore() As Short, ByRef abData() As Boolean) As Boolean
        If mdelBooleanFunction Is Nothing Then Return False
        ' This also requires close prices and a non-negative start record before running the
        ' script.
        If oDP Is Nothing OrElse oDP.ArrClose Is Nothing OrElse nStartRec < 0 Then Return False 'trap for stand alone usage (no DP) - we assume plots are turned off also so there is no problem 

        ' Unlike CVBAFilter, the long and short score arrays are passed into the script
        ' context here.
        _PushObjects(CallaRo.enumVBAScriptType.object_SystemID, oDP, nStartRec, nEndRec, Nothing, Nothing, CallaRo.enuSignals.None, -1, -1, 0.0F, anLongScore, anShortscore)
        Try
            Try
                abData = mdelBooleanFunction.Invoke(afParams, False)
                If afParams IsNot Nothing Then
                    ' The buffer is reallocated whenever its length differs from afParams, so
                    ' later GetBooleanData and Plot calls reuse exactly these values.
                    If mafParamValue Is Nothing OrElse mafParamValue.Length <> afParams.Length Then ReDim mafParamValue(afParams.Length - 1)
                    Array.Copy(afParams, mafParamValue, afParams.Length)
                End If
            Catch ex As Exception
                goIDE.AddRuntimeError(oDP.Symbol, System.IO.Path.GetFileName(msPath), ex)
                Return False
            End Try
        Finally
            _PopObjects()
        End Try

        Return (abData IsNot Nothing AndAlso abData.Length > 0)
    End Function
    Public Overloads Overrides Function GetBooleanData(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef abData() As Boolean) As Boolean
        Return GetBooleanDataWithParameters(oDP, nStartRec, nEndRec, mafParamValue, anLongScore, anShortScore, abData)
    End Function
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
        If mdelBooleanFunction Is Nothing Then Return
        If oDP Is Nothing Then Return 'trap for stand alone usage (no DP) - we assume plots are turned off also so there is no problem 
        _PushObjects(CallaRo.enumVBAScriptType.object_SystemID, oDP, oPlot, Nothing, CallaRo.enuSignals.None, -1, -1, 0.0F, Me, Nothing, Nothing)
        Try
            Try
                Dim abData() As Boolean = mdelBooleanFunction.Invoke(mafParamValue, True)  'plot flag hardcoded to True
                _PlotMultiple()
            Catch ex As Exception
                goIDE.AddRuntimeError(oDP.Symbol, System.IO.Path.GetFileName(msPath), ex)
                Return
            End Try
        Finally
            _PopObjects()
        End Try
    End Sub

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            ' True only while the script function is linked.
            Return (mdelBooleanFunction IsNot Nothing)
        End Get
    End Property

End Class
