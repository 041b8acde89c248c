' Wraps a script Sub, named after the stop file, as a user-defined stop that computes exit records
' and stop and profit levels for trades. GetDelegate resolves two procedures of that name: the
' required stop routine and an optional init routine. The init routine is called with this object
' as IVBAPlottable and sets parameters, line names and descriptions by calling back through the
' Param, InitLineNames, Description and ShortName methods. CalculateExit runs the stop once for
' one open trade and copies the levels it sets on Signal into the exit info. Plot runs the stop
' once per trade with plotting enabled and falls back to CreateDefaultPlot when the script draws
' nothing. Each run sits between _PushObjects and _PopObjects.
Imports System.IO
Imports System.Drawing.Color

Imports CallaRo
Imports VelsaNor
Imports NSEditor

Public NotInheritable Class CVBAStop
    Inherits CStopBase
    Implements IVBAPlottable
    Implements ICompileNotification

    ''' <summary>
    ''' The init procedure takes this object as IVBAPlottable; its return type is Nothing because it
    ''' is a Sub.
    ''' </summary>
    Private ReadOnly matInitType() As Type = {GetType(IVBAPlottable)}
    Private ReadOnly matInitReturnType As Type = Nothing

    ''' <summary>
    ''' Must match DelegateStop, the parameter array followed by the plot flag.
    ''' </summary>
    Private ReadOnly matParamType() As Type = {GetType(Single()), GetType(Boolean)}
    Private Const msPARAMID As String = "ByVal afParam() As Single"
    Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"
    ''' <summary>
    ''' GetProcInfo swaps "_Stop" for the file name, so "Trail.vb" needs "Public Sub Trail(ByVal
    ''' afParam() As Single, ByVal _bPlotFlag As Boolean)"; the plot-flag text is also returned on
    ''' its own as msPLOTFLAG.
    ''' </summary>
    Private Const msPROCSTOP As String = "Public Sub _Stop(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean)"
    ''' <summary>
    ''' Nothing marks the stop procedure as a Sub with no return value.
    ''' </summary>
    Private Shared ReadOnly moReturnType As Type = Nothing

    Private msPath As String

    Private mdelStop As DelegateStop
    Private mdelInit As DelegateInit

    'ICompileNotifiation variables
    Private Shared mnNumObjects As Integer
    Private msCompileKey As String = ""
    Private moStackTrace As Diagnostics.StackTrace

    Public Sub New(ByVal sPath As String)

        ' This counter is separate from CVBAMeasurement's and the prefix differs, so keys such as
        ' "CVBAStop_2" cannot collide between the two classes.
        mnNumObjects += 1
        msCompileKey = "CVBAStop_" & mnNumObjects.ToString

        msPath = sPath

        Dim sName As String = Path.GetFileNameWithoutExtension(sPath)

        'create the default description used, exposed as a property to allow change
        'Next, priceunit always exists, drawbelow and dblShift not used (but can be set in a description file which, 
        '   if write to VBA, can be used by the udiscript, but won't effect the placement of the price data
        'First, drawrelative does not exist, can be set in a description file which, 
        '   if write to VBA, can be used by the udiscript, but won't effect the placement of the price data
        InitializeDescription(sName, sName, sName, "OL")
        InitializeStop(False, True, enuPriceUnit.eUnitPrice, False, True, False, INorriVo.enuEntryCalcOptions.eEntryCalcClose, False)
        InitializeDisplaySettings(1)

        ' Registration comes before the first lookup; if the script is not compiled yet, Compiled
        ' stays False until UpdateDelegate succeeds.
        goIDE.AddCompileNotification(Me)
        GetDelegate()
    End Sub

    Public Overrides Sub Dispose()
        ' Unregistering is skipped when goIDE is Nothing.
        If goIDE IsNot Nothing Then goIDE.RemoveCompileNotification(Me)

        msCompileKey = ""
        msPath = ""
        mdelStop = Nothing
        mdelInit = Nothing

        MyBase.Dispose()
    End Sub

    Private Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        Select Case nCompileType
            ' eVBApcAllIndicators and eVBApcAllMeasurements are 078's other names for eVBApcAllStops,
            ' so listing them would skip the all-stops compile as well.
            Case enuVBACompileProject.eVBApcGlobal, _
                enuVBACompileProject.eVBApcTheAnalyzer, enuVBACompileProject.eVBApcVBAEditor
                Exit Sub
        End Select

        ' Looking the procedures up again also reruns the init procedure, which resets the
        ' parameters.
        GetDelegate()
    End Sub

    Private Function Key() As String Implements ICompileNotification.Key
        Return msCompileKey
    End Function

    Private Function StackTrace() As String Implements ICompileNotification.StackTrace
        If moStackTrace IsNot Nothing Then
            Return moStackTrace.ToString
        End If

        Return "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
    End Function

    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, _
            ByRef sParamID As String, ByRef oReturnType As Type, ByRef sPlotFlag As String)
        sDelegateDeclaration = msPROCSTOP.Replace("_Stop", sFileName)
        sParamID = msPARAMID
        sPlotFlag = msPLOTFLAG
        oReturnType = moReturnType
    End Sub

    Private Sub GetDelegate()
        Dim sFilename As String = Path.GetFileNameWithoutExtension(msPath)

        ' Both lookups use the same module and procedure name; only the parameter types tell the
        ' stop routine from the init routine.
        mdelStop = goIDE.GetDelegate("_mod" & sFilename, sFilename, GetType(DelegateStop), matParamType, moReturnType)

        mdelInit = goIDE.GetDelegate("_mod" & sFilename, sFilename, GetType(DelegateInit), matInitType, matInitReturnType)

        'if there is no init function, leave placeholders
        If mdelInit Is Nothing Then
            ' Without an init procedure the parameters are not reset, so existing values stay in
            ' place.
            Exit Sub
        End If

        ' Parameters are cleared before init, so a recompiled script rebuilds them from scratch
        ' through its Param calls.
        ResetParameters()

        ' During this call the script calls back into SetNumParameters, Param, InitLineNames,
        ' Description and ShortName on this object.
        mdelInit(Me)
    End Sub

    Public Sub SetNumParameters(ByVal nNumParameters As Integer) Implements VelsaNor.IVBAPlottable.SetNumParameters
        NumParameters = nNumParameters
    End Sub

    Public Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String) Implements VelsaNor.IVBAPlottable.InitLineNames
        ' The size test compares nNumLines with the current colour count, not with the number of
        ' names passed in: with 2 existing colours, nNumLines = 2 keeps the colours, styles and
        ' widths, while 3 resets them to defaults.
        If asLineNames Is Nothing Then
            'if input names are nothing, do nothing
        ElseIf nNumLines = ArrLineColor.Length Then
            'if input names are valid and the same size as the member variables,
            'preserve the member variables if they exist, this allows use of description files
            'with the number of line names and size of LineColor.. arrays

            Dim aclrLineColor(ArrLineColor.Length - 1) As System.Drawing.Color
            Dim nLine As Integer

            For nLine = 0 To ArrLineColor.Length - 1
                ' Stored colours are Win32 integers and are turned back into Color values for
                ' InitializeDisplaySettings.
                aclrLineColor(nLine) = System.Drawing.ColorTranslator.FromWin32(ArrLineColor(nLine))
            Next
            InitializeDisplaySettings(nNumLines, asLineNames, aclrLineColor, ArrLineStyle, ArrLineWidth)
        Else
            'if names are input and the size is different, just use the defaults
            InitializeDisplaySettings(nNumLines, asLineNames)
        End If
    End Sub

    Public Sub Description(ByVal sDescription As String) Implements VelsaNor.IVBAPlottable.Description
        ' Rebuilds the description and keeps the library ID, name and short name unchanged.
        InitializeDescription(LibraryID, Name, MyBase.ShortName, sDescription)
    End Sub

    Public Sub ShortName(ByVal sShortName As String) Implements VelsaNor.IVBAPlottable.ShortName
        InitializeDescription(LibraryID, Name, sShortName, MyBase.Description)
    End Sub

    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double) Implements VelsaNor.IVBAPlottable.Param
        ' Double values are narrowed with CSng and forwarded, so they become price parameters like
        ' the Single overload.
        IVBAPlottable_Param(nParamID, sName, CSng(dblFixed))
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single) Implements IVBAPlottable.Param
        ' Single values register as price parameters (ePrice).
        InitializeParameters(nParamID, sName, enuParamType.ePrice, fFixed)
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer) Implements IVBAPlottable.Param
        ' Integer values register as bar parameters (eBar), so the type of the fixed value picks
        ' the kind of parameter.
        InitializeParameters(nParamID, sName, enuParamType.eBar, nFixed)
    End Sub

    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double) Implements VelsaNor.IVBAPlottable.Param
        IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax))
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single) Implements IVBAPlottable.Param
        InitializeParameters(nParamID, sName, enuParamType.ePrice, fFixed)
        ' Sets the parameter's display range as well as its fixed value.
        InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer) Implements IVBAPlottable.Param
        InitializeParameters(nParamID, sName, enuParamType.eBar, nFixed)
        InitializeParameterDisplaySettings(nParamID, nDisplayMin, nDisplayMax)
    End Sub

    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double, ByVal bOptimize As Boolean, ByVal dblMin As Double, ByVal dblMax As Double, ByVal dblIncrement As Double) Implements VelsaNor.IVBAPlottable.Param
        IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax), bOptimize, CSng(dblMin), CSng(dblMax), CSng(dblIncrement))
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single) Implements IVBAPlottable.Param
        InitializeParameters(nParamID, sName, enuParamType.ePrice, fFixed)
        InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
        ' Also sets the optimisation range, step and enabled flag for this parameter.
        InitializeOptimization(nParamID, fMin, fMax, fIncrement, bOptimize)
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer, ByVal bOptimize As Boolean, ByVal nMin As Integer, ByVal nMax As Integer, ByVal nIncrement As Integer) Implements IVBAPlottable.Param
        InitializeParameters(nParamID, sName, enuParamType.eBar, nFixed)
        InitializeParameterDisplaySettings(nParamID, nDisplayMin, nDisplayMax)
        InitializeOptimization(nParamID, nMin, nMax, nIncrement, bOptimize)
    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        If mdelStop Is Nothing Then
            Return
        End If
        If oDP Is Nothing Then
            Return
        End If

        ' An entry record of 0 is treated as 1.
        If lEntryRec = 0 Then lEntryRec = 1

        ' The script receives the trade direction, entry record, current exit bar, entry value and
        ' advisor arrays.
        _PushObjects(enumVBAScriptType.VBAStop, oDP, Nothing, Nothing, IIf(bLong, enuSignals.eLongEntry, enuSignals.eShortEntry), lEntryRec, tExitInfo.nExitBar, fEntryValue, anLongAdvisor, anShortAdvisor)

        Try
            ' A plot flag of False tells the script that this is a calculation run.
            mdelStop(mafParamValue, False)
        Catch ex As Exception
            goIDE.AddRuntimeError(oDP.Symbol, IO.Path.GetFileName(msPath), ex)
            ' This path has no Finally block, so the pop happens here and again at the end of the
            ' method; a new exit path also has to pop.
            _PopObjects()
            Return
        End Try

        ' The exit bar changes only when the script set an exit; otherwise the levels below are
        ' read at the exit bar passed in.
        If Signal._ExitSet Then
            tExitInfo.nExitBar = Signal._StopExitRecord
            tExitInfo.nSigExit = enuStops.eStpUser
        End If

        tExitInfo.fCurrentLossLevel = RoundLevel(Signal._StopLevel(tExitInfo.nExitBar), oDP.TickSize)
        ' The next level is the current level rounded again to the tick size, so both hold the
        ' same value.
        tExitInfo.fNextLossLevel = RoundLevel(tExitInfo.fCurrentLossLevel, oDP.TickSize)
        tExitInfo.fCurrentProfitLevel = RoundLevel(Signal._ProfitLevel(tExitInfo.nExitBar), oDP.TickSize)
        tExitInfo.fNextProfitLevel = RoundLevel(tExitInfo.fCurrentProfitLevel, oDP.TickSize)
        ' The trade is marked active even when the script set no exit.
        tExitInfo.bActive = True
        _PopObjects()
    End Sub


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        If mdelStop Is Nothing Then
            Return
        End If
        If oDP Is Nothing Then
            Return
        End If

        'below are the locals accessed during a GetNext
        Dim bLong As Boolean
        Dim lEntryRecord, lExitRecord As Integer
        Dim lEntrySignal, lExitSignal As Integer
        Dim fEntryPrice As Single

        ' Runs once per trade reported by GetNextTrade, until it returns False.
        While oSignals.GetNextTrade(lExitRecord, lEntryRecord, lExitRecord, lEntrySignal, lExitSignal, fEntryPrice, bLong)
            ' This push also hands over the plot and this object, so the script can draw during
            ' the run.
            _PushObjects(enumVBAScriptType.VBAStop, oDP, oPlot, Nothing, IIf(bLong, enuSignals.eLongEntry, enuSignals.eShortEntry), lEntryRecord, lExitRecord, fEntryPrice, CType(Me, CPlottableBase), anLongAdvisor, anShortAdvisor)
            Try
                mdelStop(mafParamValue, True)

                ' If the script drew nothing, the default stop and profit lines are drawn under a
                ' raised plot flag; the Finally block always lowers the flag again.
                If Not _Plotted Then
                    PushPlotFlag(True)
                    Try
                        CreateDefaultPlot(lEntryRecord, lExitRecord, oDP.TickSize)
                    Finally
                        PopPlotFlag()
                    End Try
                End If

                _PlotMultiple()
            Catch ex As Exception
                ' An error is logged under the file name without its extension, and the loop
                ' carries on with the next trade.
                goIDE.AddRuntimeError(oDP.Symbol, IO.Path.GetFileNameWithoutExtension(msPath), ex)
            Finally
                _PopObjects()
            End Try
        End While
    End Sub

    'emulate the code from the CSystemSignals in case no plot is made
    Private Sub CreateDefaultPlot(ByVal nEntryRec As Integer, ByVal nExitRec As Integer, ByVal dTickSize As Double)
        Dim afPlotData() As Single

        afPlotData = Signal._StopLevels
        ' A line is drawn only when the exit index is inside the array and the level at exit is
        ' above zero.
        If nExitRec < afPlotData.Length AndAlso afPlotData(nExitRec) > 0 Then
            If nEntryRec + 1 < afPlotData.Length Then
                ' The entry record takes the next record's level, so the line starts at the entry
                ' bar.
                afPlotData(nEntryRec) = afPlotData(nEntryRec + 1)
            End If

            Dim n As Integer
            'clear the values after nExitRec up to the next zero
            For n = nExitRec + 1 To afPlotData.Length - 1
                If afPlotData(n) = 0 Then Exit For
                afPlotData(n) = 0
            Next
            'ensure the updated levels are correct
            For n = nEntryRec To nExitRec
                afPlotData(n) = RoundLevel(afPlotData(n), dTickSize)
            Next
            PlotPrice("StopLevels", afPlotData)
        End If

        afPlotData = Signal._ProfitLevels
        ' Profit levels go through the same steps as the stop levels above.
        If nExitRec < afPlotData.Length AndAlso afPlotData(nExitRec) > 0 Then
            If nEntryRec + 1 < afPlotData.Length Then
                afPlotData(nEntryRec) = afPlotData(nEntryRec + 1)
            End If

            Dim n As Integer
            'clear the values after nExitRec up to the next zero
            For n = nExitRec + 1 To afPlotData.Length - 1
                If afPlotData(n) = 0 Then Exit For
                afPlotData(n) = 0
            Next
            'ensure the updated levels are correct
            For n = nEntryRec To nExitRec
                afPlotData(n) = RoundLevel(afPlotData(n), dTickSize)
            Next
            PlotPrice("ProfitLevels", afPlotData)
        End If
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Every parameter set is accepted.
        Return True
    End Function

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            ' Only the stop procedure is required; a missing init procedure still counts as
            ' compiled.
            Return (mdelStop IsNot Nothing)
        End Get
    End Property

    Private Delegate Sub DelegateInit(ByVal oPlottable As IVBAPlottable)
    ''' <summary>
    ''' Signature that the script's stop procedure must have; it must stay in step with
    ''' matParamType.
    ''' </summary>
    Private Delegate Sub DelegateStop(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean)

End Class
