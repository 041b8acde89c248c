''' <summary>
''' Binds a compiled user script to an indicator and runs it for data and for plotting. It is built
''' the same way as the float function wrapper: it registers with goIDE for compile notifications,
''' and GetDelegate binds the indicator procedure and an optional init procedure that configures
''' parameters, descriptions and line names through the IVBAPlottable members. Unlike that wrapper,
''' GetDelegate does not reset parameters before running init, and the Param overloads skip
''' reinitializing a parameter that modVBA.IsParameterInitialized reports as set. GetEntryFilterData
''' runs the script with the plot flag False and returns one array for both long and short. Plot
''' runs it with the flag True and draws a default line when the script returned data and
''' _modPlot._Plotted is False.
''' </summary>
Public NotInheritable Class CVBAIndicator
    Inherits CallaRo.CIndicatorBase
    Implements VelsaNor.IVBAPlottable
    Implements ICompileNotification

    '-----------------------
    'Expert Philosophy - old code
    '-----------------------
    Private Delegate Sub DelegateInit(ByVal oPlottable As VelsaNor.IVBAPlottable)
    ''' <summary>
    ''' Single() type from an empty array instance, used as the indicator delegate's required return
    ''' type.
    ''' </summary>
    Private Shared ReadOnly moReturnType As Type = (New Single() {}).GetType
    Private ReadOnly matInitType() As Type = _
    {GetType(VelsaNor.IVBAPlottable)}
    Private ReadOnly matInitReturnType As Type = Nothing
    ''' <summary>
    ''' Must match DelegateIndicator's parameters (Single(), Boolean) for the delegate lookup.
    ''' </summary>
    Private ReadOnly matParamType() As Type = _
    {GetType(Single()), GetType(Boolean)}
    Private Const msPARAMID As String = "ByVal afParam() As Single"
    Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"
    ''' <summary>
    ''' Template declaration whose placeholder "_Indicator" GetProcInfo replaces with the file name.
    ''' </summary>
    Private Const msPROCPLOT As String = "Public Function _Indicator(" & msPARAMID & msPLOTFLAG & ") As Single()"
    Private msPath As String


    '-----------------------
    'EP3.0 Addon Support
    '-----------------------
    Private Delegate Function DelegateIndicator(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Single()
    Private mdelIndicator As DelegateIndicator
    Private mdelInit As DelegateInit

    ''' <summary>
    ''' Shared counter that is only incremented, so compile keys such as "CVBAIndicator_2" are not
    ''' reused in the process.
    ''' </summary>
    Private Shared mnNumObjects As Integer = 0
    Private msCompileKey As String = ""

    Private moStackTrace As Diagnostics.StackTrace

#Region " IVBAPlottable - Expert Philosophy 2.0 Syntax - Backward Compatibility"
    Public Sub SetNumParameters(ByVal nNumParameters As Integer) Implements VelsaNor.IVBAPlottable.SetNumParameters
        NumParameters = nNumParameters
    End Sub
    Public Sub Description(ByVal sDescription As String) Implements VelsaNor.IVBAPlottable.Description
        ' Replaces only the description, keeping the library ID, name and short name.
        InitializeDescription(LibraryID, Name, MyBase.ShortName, sDescription)
    End Sub
    Public Sub ShortName(ByVal sShortName As String) Implements VelsaNor.IVBAPlottable.ShortName
        InitializeDescription(LibraryID, Name, sShortName, MyBase.Description)
    End Sub
    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double) Implements VelsaNor.IVBAPlottable.Param
        Me.IVBAPlottable_Param(nParamID, sName, CSng(dblFixed))
    End Sub
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single) Implements VelsaNor.IVBAPlottable.Param
        ' When the parameter is already reported as initialized, nothing is changed, so rerunning
        ' init after a recompile does not reapply the fixed value or type.
        If (modVBA.IsParameterInitialized(nParamID, sName, Me)) Then Return
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.eREAL, fFixed)
    End Sub
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer) Implements VelsaNor.IVBAPlottable.Param
        If (modVBA.IsParameterInitialized(nParamID, sName, Me)) Then Return
        Me.InitializeParameters(nParamID, sName, CallaRo.enuParamType.eINTEGER, nFixed)
    End Sub
    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double) Implements VelsaNor.IVBAPlottable.Param
        Me.IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax))
    End Sub
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single) Implements VelsaNor.IVBAPlottable.Param
        ' The fixed value and type are applied only for a parameter not yet initialized. The
        ' display range on the next line is applied in either case, so a recompiled script can
        ' still change it.
        Dim bInitializeParameters As Boolean = Not modVBA.IsParameterInitialized(nParamID, sName, Me)
        If (bInitializeParameters) Then InitializeParameters(nParamID, sName, CallaRo.enuParamType.eREAL, fFixed)
        Me.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
    End Sub
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer) Implements VelsaNor.IVBAPlottable.Param
        Dim bInitializeParameters As Boolean = Not modVBA.IsParameterInitialized(nParamID, sName, Me)
        If (bInitializeParameters) Then InitializeParameters(nParamID, sName, CallaRo.enuParamType.eINTEGER, nFixed)
        Me.InitializeParameterDisplaySettings(nParamID, CSng(nDisplayMin), CSng(nDisplayMax))
    End Sub
    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double, ByVal bOptimize As Boolean, ByVal dblMin As Double, ByVal dblMax As Double, ByVal dblIncrement As Double) Implements VelsaNor.IVBAPlottable.Param
        Me.IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax), bOptimize, CSng(dblMin), CSng(dblMax), CSng(dblIncrement))
    End Sub
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single) Implements VelsaNor.IVBAPlottable.Param
        Dim bInitializeParameters As Boolean = Not modVBA.IsParameterInitialized(nParamID, sName, Me)
        ' As above, the optimization range, step and flag are reapplied on every call, while the
        ' fixed value is set only the first time.
        If (bInitializeParameters) Then InitializeParameters(nParamID, sName, CallaRo.enuParamType.eREAL, fFixed)
        Me.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
        Me.InitializeOptimization(nParamID, fMin, fMax, fIncrement, bOptimize)
    End Sub
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer, ByVal bOptimize As Boolean, ByVal nMin As Integer, ByVal nMax As Integer, ByVal nIncrement As Integer) Implements VelsaNor.IVBAPlottable.Param
        Dim bInitializeParameters As Boolean = Not modVBA.IsParameterInitialized(nParamID, sName, Me)
        If (bInitializeParameters) Then InitializeParameters(nParamID, sName, CallaRo.enuParamType.eINTEGER, nFixed)
        Me.InitializeParameterDisplaySettings(nParamID, CSng(nDisplayMin), CSng(nDisplayMax))
        Me.InitializeOptimization(nParamID, CSng(nMin), CSng(nMax), CSng(nIncrement), bOptimize)
    End Sub
    Public Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String) Implements VelsaNor.IVBAPlottable.InitLineNames
        'Note: In Expert Philosophy - this could redim the arrays.
        'In EP3, it is more efficient to fill your own arrays.
        If (asLineNames Is Nothing) Then Return

        ' When the line count matches the existing color array, the current colors, styles and
        ' widths are passed back in with the new names. For example, two existing lines renamed
        ' with InitLineNames(2, "Fast", "Slow") keep their appearance.
        If (nNumLines = ArrLineColor.Length) Then
            Dim acolLines(ArrLineColor.Length - 1) As System.Drawing.Color
            For i As Integer = 0 To ArrLineColor.Length - 1
                ' Stored colors are Win32 color values and are converted to Color one by one.
                acolLines(i) = System.Drawing.ColorTranslator.FromWin32(ArrLineColor(i))
            Next i
            InitializeDisplaySettings(nNumLines, asLineNames, acolLines, ArrLineStyle, ArrLineWidth, Nothing)
            Return
        End If

        'just re-init the lines. This keeps stuff like labels visible.
        'E.g., On Default Chart's - changing the line name from "Default" to something else,
        'makes the label "Default" change as well (unless the user resets it)
        InitializeDisplaySettings(nNumLines, asLineNames)
    End Sub
#End Region


#Region " Bookkeeping "
    Public Sub New(ByVal sPath As String, ByVal bQuickIndicator As Boolean, ByVal bInternalIndicator As Boolean)
        mnNumObjects += 1
        msCompileKey = "CVBAIndicator_" & mnNumObjects.ToString
        msPath = sPath
        Dim sName As String = IO.Path.GetFileNameWithoutExtension(sPath)
        InitializeDescription(0, sName, sName, sName)
        ' The quick flag wins over the internal flag: with both True the category is "Quick
        ' Indicators", yet Hidden is still set True below.
        InitializeMenuCategory(If(bQuickIndicator, "Quick Indicators", If(bInternalIndicator, "Internal Indicators", "OmniLanguage")))
        ' Starts with one display line and a price-type indicator; the init procedure run by
        ' GetDelegate can change these.
        InitializeDisplaySettings(1)
        InitializeIndicator(CallaRo.enuIndicatorType.ePrice)

        goIDE.AddCompileNotification(Me)
        GetDelegate()
        ' Hidden is set after GetDelegate, so init runs before the internal flag is applied.
        Hidden = bInternalIndicator
    End Sub
    Public Overrides Sub Dispose()
        ' Unregisters before clearing fields, so no compile callback can rebind delegates on a
        ' disposed object.
        goIDE.RemoveCompileNotification(Me)
        msCompileKey = ""
        msPath = ""
        mdelIndicator = Nothing
        mdelInit = Nothing
        MyBase.Dispose()
    End Sub
    ''' <summary>
    ''' Besides library and module recompiles, quick indicator, resource file, system and rule
    ''' recompiles also leave the delegates untouched; any other type rebinds them and reruns init.
    ''' </summary>
    Private Sub UpdateDelegate(ByVal nCompileType As CallaRo.enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        Select Case nCompileType
            Case CallaRo.enuVBACompileProject.eLibrary, CallaRo.enuVBACompileProject.eModule, CallaRo.enuVBACompileProject.eQuickIndicator,
                CallaRo.enuVBACompileProject.eResourceFile, CallaRo.enuVBACompileProject.eSystem, CallaRo.enuVBACompileProject.eRule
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
        ' For file name "MyInd" this gives "Public Function MyInd(ByVal afParam() As Single, ByVal
        ' _bPlotFlag As Boolean) As Single()".
        sDelegateDeclaration = msPROCPLOT.Replace("_Indicator", sFileName) 'hacky, but 100% pragmatic
        sParamID = msPARAMID
        sPlotFlag = msPLOTFLAG
        oReturnType = CVBAIndicator.moReturnType
    End Sub
    Private Sub GetDelegate()
        Dim sName As String = IO.Path.GetFileNameWithoutExtension(msPath)
        ' For "MyInd", both delegates are looked up as procedure "MyInd" in module "_modMyInd",
        ' told apart by delegate type, parameter types and return type.
        mdelIndicator = DirectCast(goIDE.GetDelegate("_mod" & sName, sName, GetType(DelegateIndicator), matParamType, moReturnType), DelegateIndicator)
        mdelInit = DirectCast(goIDE.GetDelegate("_mod" & sName, sName, GetType(DelegateInit), matInitType, matInitReturnType), DelegateInit)
        ' Init runs without resetting parameters or lines; the IsParameterInitialized checks in
        ' the Param overloads control what it changes.
        If (mdelInit IsNot Nothing) Then mdelInit(Me)
    End Sub
#End Region


#Region " CallaRo Licensed Functionality "
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        If ((mdelIndicator Is Nothing) OrElse (oDP Is Nothing)) Then Return False
        ' Pushes the indicator context with no plot object. Finally pops it on every path,
        ' including the error return.
        VelsaNor._modMain._PushObjects(CallaRo.enumVBAScriptType.eScriptType_Indicator, oDP, Nothing, Nothing, CallaRo.enuSignals.eNULL, -1, -1, 0.0F, Nothing, Nothing)
        Try
            ' Runs the script with the stored parameters and the plot flag False.
            afLongIndicator = mdelIndicator(mafParamValue, False)
        Catch ex As Exception
            goIDE.AddRuntimeError(oDP.Symbol, IO.Path.GetFileName(msPath), ex)
            Return False
        Finally
            VelsaNor._modMain._PopObjects()
        End Try
        ' Long and short share one array, and bSeperateArrays = False tells the caller they are
        ' not separate.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return (afLongIndicator IsNot Nothing) AndAlso (afLongIndicator.Length > 0)
    End Function
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        If ((mdelIndicator Is Nothing) OrElse (oDP Is Nothing)) Then Return
        ' Unlike the data path, this push also passes the plot object and this indicator, so the
        ' script can draw while it runs.
        VelsaNor._modMain._PushObjects(CallaRo.enumVBAScriptType.eScriptType_Indicator, oDP, oPlot, Nothing, CallaRo.enuSignals.eNULL, -1, -1, 0.0F, Me, Nothing, Nothing)

        Dim afData() As Single
        Try
            ' The plot flag is True here, so the script knows it is being run for plotting.
            afData = mdelIndicator(mafParamValue, True)
        Catch ex As Exception
            goIDE.AddRuntimeError(oDP.Symbol, IO.Path.GetFileName(msPath), ex)
            ' This Try has no Finally, so the context is popped here by hand before returning on
            ' an error.
            VelsaNor._modMain._PopObjects()
            Return
        End Try

        Try
        ' A default line is drawn only when _modPlot._Plotted is False and the script returned a
        ' non-empty array.
        If (VelsaNor._modPlot._Plotted = False) AndAlso (afData IsNot Nothing) AndAlso (afData.Length > 0) Then
            ' The plot flag pushed here is popped in the inner Finally, even if a plot call
            ' throws.
            VelsaNor._modPlot.PushPlotFlag(True)
            Try
                ' Price and oscillator types go through PlotPrice, volume through PlotVolume, and
                ' every other type through Plot, all under the line name "Default".
                If (IndicatorType = CallaRo.enuIndicatorType.ePrice) OrElse (IndicatorType = CallaRo.enuIndicatorType.eOscillator) Then
                    VelsaNor._modPlot.PlotPrice("Default", afData)
                ElseIf (IndicatorType = CallaRo.enuIndicatorType.eVolume) Then
                    VelsaNor._modPlot.PlotVolume("Default", afData)
                Else
                    VelsaNor._modPlot.Plot("Default", afData)
                End If
            Finally
                VelsaNor._modPlot.PopPlotFlag()
            End Try
        End If
        ' Runs whether or not the default line was drawn; the outer Finally then pops the context
        ' pushed at the start.
        VelsaNor._modPlot._PlotMultiple()
        Finally
            VelsaNor._modMain._PopObjects()
        End Try
    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Every parameter set is accepted, and sErrorDescription is left unchanged.
        Return True
    End Function
#End Region


    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            ' True only when the indicator delegate was found; an init delegate alone does not
            ' count.
            Return (mdelIndicator IsNot Nothing)
        End Get
    End Property
End Class
