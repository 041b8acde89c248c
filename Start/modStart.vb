Option Strict Off
Option Explicit On

Imports System.IO
Imports CallaRo

''' <summary>
''' The program's start: initialises the error log, opens the profile, finds the plug-in libraries
''' where the program looks for them (\Dlls\NSIndicators.dll, BraveLor.dll, NorriVo.dll,
''' \Plugins\*.nsl*) and takes typed commands:
'''   list                                   the libraries and their plottables with parameters
'''   run Namespace.Class bars.csv [p1 p2 ...] [entry=N] [short] [strategy=file.ots]
'''                                          runs a system, indicator, stop or pattern on the bars
'''   show Namespace.Class [Strategy [Block]] opens that form, or that control on a plain form (the
'''                                          strategy engine's on a strategy: modScreens)
'''   patterns bars.csv [edit]               analyses the bars with the pattern engine (089)
'''   symbol Symbol Type [Field=value ...]   adds the symbol to the symbols database, sets its fields (CBarFileDPMgr.Symbol)
'''   data Reader [path [Symbol [save bars.csv | delete]]]
'''                                          a data reader's lists, symbols, bars (CBarFileDPMgr.Data)
'''   strategy file.ots [file.ots ...] bars.csv
'''                                          runs a strategy, or the strategy manager over several (modStrategies)
''' </summary>
Public Module modStart

    ''' <summary>A plottable or library class that the start found: its assembly file</summary>
    Private ReadOnly moClasses As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Each file's library classes, as 100's GetLibraryByPath takes them (three files hold an ElbeLor.CSystemsLib)</summary>
    Private ReadOnly moLibraries As New HashSet(Of Tuple(Of String, String))
    ''' <summary>The errors of the last compile of the user's scripts, as CIDE gives them (VBAErrorMsg)</summary>
    Private msScriptErrors As String = ""
    Private ReadOnly moBaseTypes() As Type = {GetType(CLibraryBase), GetType(CSystemBase), GetType(CIndicatorBase), GetType(CStopBase), GetType(CPatternBase), GetType(CStrategyBlockBase), GetType(CMeasurementBase), GetType(CSimulationMethodBase)}
    ''' <summary>The kinds that the engine loads and creates</summary>
    Private ReadOnly moEngineKinds() As Type = {GetType(CSystemBase), GetType(CIndicatorBase), GetType(CStopBase), GetType(CStrategyBlockBase)}

    Public Function Main(ByVal asArgs() As String) As Integer
        Dim sAppPath As String = AppDomain.CurrentDomain.BaseDirectory
        modOTError.InitError(Path.Combine(sAppPath, "Logs"), "OT.log")
        modOTError.SilentReport = True
        OpenProfile(sAppPath)
        FindPlugins(sAppPath)
        Dim oDataLib As PrilaVik.CNSDataLib = InitDataLibrary(sAppPath)
        Try
            If asArgs.Length > 0 Then Return RunLine(asArgs)
            ' No arguments: typed commands, one a line, until an empty line; an error ends only its line
            Dim sLine As String = Console.ReadLine()
            While Not String.IsNullOrEmpty(sLine)
                RunLine(sLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
                sLine = Console.ReadLine()
            End While
            Return 0
        Finally
            ' As the platform ended them on closing (OmniScans' lists, the library's threads)
            TryCast(PelviLix.modUtilityMain.goOmniScans, PrilaVik.COmniScans)?.Terminate()
            If oDataLib IsNot Nothing Then oDataLib.Terminate()
        End Try
    End Function

    ' Runs one command: 0, or 1 where it ends in an error, which it reports
    Private Function RunLine(ByVal asArgs() As String) As Integer
        Try
            Return RunCommand(asArgs, Console.Out)
        Catch ex As Exception
            Console.Error.WriteLine("Error: " & ex.Message)
            modOTError.LogException(ex)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Creates the globals and opens the profile PROFILES\Start.otp (its settings database, which
    ''' CIni makes where it is missing), as the platform did before it ran anything
    ''' </summary>
    Public Sub OpenProfile(ByVal sAppPath As String)
        PelviLix.modAppUtils.AppPath = sAppPath.TrimEnd("/"c, "\"c)
        PelviLix.modAppUtils.UserAppPath = sAppPath.TrimEnd("/"c, "\"c)
        Directory.CreateDirectory(Path.Combine(sAppPath, "PROFILES"))
        PelviLix.modUtilityMain.goGlobals = New PelviLix.CGlobals
        PelviLix.modUtilityMain.goGlobals.OTSignalWatch = modBrokerEngine.ShellSignalWatch()
        ' The symbols database that the program keeps (each symbol's record: a future's margin and price factor)
        PelviLix.modUtilityMain.goGlobals.gdbSymbols = PelviLix.goDBEngine().OpenDatabase(Path.Combine(sAppPath, "Database", "Symbols.otd"))
        ' The busy pointer and progress line, as the shell handed them to CBaseLib.InitError
        Dim oBusy As New PelviLix.CBusy
        modMain.goMouse = oBusy : modMain.goProcess = oBusy
        PelviLix.modUtilityMain.goProfileIni = New PelviLix.CIni(Path.Combine(sAppPath, "PROFILES", "Start.otp"), "Ini")
        PelviLix.modUtilityMain.goProfile = New PelviLix.CProfile("Start")
        PelviLix.modUtilityMain.goProfile.SetProfileIni(PelviLix.modUtilityMain.goProfileIni)
    End Sub

    ''' <summary>
    ''' The data library (082) set going as the platform did: its data under OmniData, the start's
    ''' data manager and indicator library, and its OmniScans (the fundamentals)
    ''' </summary>
    Public Function InitDataLibrary(ByVal sAppPath As String) As PrilaVik.CNSDataLib
        Dim oDataLib As New PrilaVik.CNSDataLib
        Try
            oDataLib.Initialize(sAppPath.TrimEnd("/"c, "\"c), Path.Combine(sAppPath, "OmniData"), New CBarFileDPMgr(sAppPath), New GartaRa.CIndicatorLib, Nothing)
            ' The platform's data feed setting: OmniData (the scans load their bars from its local database)
            PelviLix.modUtilityMain.goGlobals.OmniDataFeedSelected = True
            ' The library's reader of its database, which the indicators ask for a symbol's group (008)
            PelviLix.modUtilityMain.goGlobals.goLSNSData = New PrilaVik.CLSNSData
            ' No user to ask for the Dow Jones indexes' agreement: it stays unsigned (their history is cut at its date)
            PelviLix.modUtilityMain.goGlobals.AskedForDJAgreement = True
            PelviLix.modUtilityMain.goOmniScans = New PrilaVik.COmniScans
            PelviLix.modUtilityMain.goOmniScans.Initialize(PelviLix.modUtilityMain.goProfile.ProfileDatabase, enuSymbolType.STOCK, False)
        Catch ex As Exception
            ' Without its databases beside the start (Database\Vendors.otd ...) it stays out; the other commands run
            modOTError.LogException(ex)
            oDataLib.Terminate()
            Return Nothing
        End Try
        Return oDataLib
    End Function

    ''' <summary>
    ''' The strategy engine (100's CVotingEngineLib), which loads the plug-ins as the platform had it
    ''' do at its start: late bound, from the Dlls folder where the plug-ins that use it find it
    ''' </summary>
    Private moEngine As Object
    ''' <summary>The classes the engine loaded and creates (its indicators, systems, stops and blocks), and its blocks</summary>
    Private ReadOnly moEngineClasses As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly moBlocks As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Loads the plug-ins through the strategy engine: its indicators, systems, stops and strategy
    ''' blocks (\Dlls\NSIndicators.dll, BraveLor.dll, NorriVo.dll, NSVotingEngine.dll, \Plugins\*.nsl*,
    ''' the SDK folder's), while it hands the libraries and the language (085) what they create
    ''' plottables with. The user's scripts are compiled first. The files are read for what the list
    ''' shows of them (each class's file, the libraries) and for the kinds the engine leaves to others
    ''' (the pattern libraries' patterns, which 089's pattern engine loads, the simulation methods and
    ''' measurements); a class the engine left out is not offered
    ''' </summary>
    Public Sub FindPlugins(ByVal sAppPath As String)
        Dim sEngine As String = Path.Combine(sAppPath, "Dlls", "NSVotingEngine.dll")
        Dim colFiles As New List(Of String)
        FindScripts(sAppPath)
        If File.Exists(sEngine) Then
            Dim asIndicators() As String = Nothing, asIndicatorNames() As String = Nothing, asStops() As String = Nothing, asStopNames() As String = Nothing
            Dim asSystems() As String = Nothing, asSystemNames() As String = Nothing, asBlocks() As String = Nothing, asBlockNames() As String = Nothing
            moEngine = Activator.CreateInstanceFrom(sEngine, "NSVotingEngine.CVotingEngineLib").Unwrap()
            moEngine.InitError(Path.Combine(sAppPath, "Logs"), "OT.log")
            ' The engine's licence check, which the host creates before the engine starts (no licence
            ' service answers it here: it refuses every feature)
            Activator.CreateInstanceFrom(sEngine, "NSVotingEngine.CSecurity")
            moEngine.Initialize()
            moEngine.InitVotingEngine(PelviLix.modAppUtils.AppPath)
            Dim sFailed As String = moEngine.WaitInitVotingEngine()
            If sFailed IsNot Nothing Then modOTError.Log("Start: the plug-in {0} could not be loaded", sFailed)
            moEngine.GetSDKProgIDs(asIndicators, asIndicatorNames, asStops, asStopNames, asSystems, asSystemNames, asBlocks, asBlockNames)
            moEngineClasses.UnionWith(asIndicators.Concat(asStops).Concat(asSystems).Concat(asBlocks))
            moBlocks.UnionWith(asBlocks)
        End If
        For Each sDll As String In {"NSIndicators.dll", "BraveLor.dll", "NorriVo.dll", "NSVotingEngine.dll", "SeldaTia.dll", "SeldaTiaThree.dll", "TorveRo.dll"}
            If File.Exists(Path.Combine(sAppPath, "Dlls", sDll)) Then colFiles.Add(Path.Combine(sAppPath, "Dlls", sDll))
        Next
        If Directory.Exists(Path.Combine(sAppPath, "Plugins")) Then colFiles.AddRange(Directory.GetFiles(Path.Combine(sAppPath, "Plugins"), "*.nsl*"))
        For Each sFile As String In colFiles
            For Each oBaseType As Type In moBaseTypes
                Dim asNames() As String = Nothing
                Dim nCount As Short
                Try
                    If PelviLix.modTypeLibUtils.GetObjectsByBaseTypeNET(sFile, oBaseType, asNames, nCount) Then
                        For n As Integer = 0 To nCount - 1
                            If Array.IndexOf(moEngineKinds, oBaseType) >= 0 AndAlso Not moEngineClasses.Contains(asNames(n)) Then Continue For
                            moClasses(asNames(n)) = sFile
                            If oBaseType Is GetType(CLibraryBase) Then moLibraries.Add(Tuple.Create(sFile, asNames(n)))
                        Next
                    End If
                Catch ex As Exception
                    modOTError.Log("Start: {0} not loaded: {1}", sFile, ex.Message)
                End Try
            Next
        Next
        ' The engine's classes of other files (the SDK folder's)
        For Each sProgID As String In moEngineClasses
            If Not moClasses.ContainsKey(sProgID) Then moClasses(sProgID) = sEngine
        Next
    End Sub

    ''' <summary>
    ''' The user's scripts (UserAppPath\VBA), compiled as the platform did at its start (076's
    ''' VBAIDEManager) and found as 100's modSDK finds them: VBAIndicator.file, VBASystem.file, VBAStop.file
    ''' </summary>
    Private Sub FindScripts(ByVal sAppPath As String)
        If Not Directory.Exists(Path.Combine(sAppPath, "VBA")) Then Exit Sub
        Try
            If CALMEVIA.CIDE.GetInstance() Is Nothing Then CALMEVIA.modGlobals.goIDE = New CALMEVIA.CIDE
            CALMEVIA.CIDE.GetInstance().Compile(enuVBACompileProject.enuGlobalAndCustom, "", False, False, False, False, Nothing, msScriptErrors)
            For Each nType As enumVBAScriptType In {enumVBAScriptType.enuIndicators, enumVBAScriptType.enuSystems, enumVBAScriptType.enuStops}
                For Each sFile As String In CALMEVIA.CIDE.GetScriptFiles(nType)
                    moClasses(CALMEVIA.CIDE.GetVBAProgID(sFile, nType)) = sFile
                Next
            Next
        Catch ex As Exception
            modOTError.LogException(ex)
        End Try
    End Sub

    Public Function RunCommand(ByVal asArgs() As String, ByVal oOut As TextWriter) As Integer
        Select Case asArgs(0).ToLowerInvariant()
            Case "list"
                List(oOut)
            Case "run"
                If asArgs.Length < 3 Then Throw New ArgumentException("usage: run Namespace.Class bars.csv [p1 p2 ...] [entry=N] [short] [strategy=file.ots]")
                Run(asArgs(1), asArgs(2), asArgs.Skip(3).ToArray(), oOut)
            Case "show"
                If asArgs.Length < 2 Then Throw New ArgumentException("usage: show Namespace.Class [Strategy [Block]]")
                Show(asArgs(1), asArgs.Skip(2).ToArray())
            Case "download"
                If asArgs.Length < 2 Then Throw New ArgumentException("usage: download symbols.txt")
                Download(asArgs(1), oOut)
            Case "patterns"
                If asArgs.Length < 2 Then Throw New ArgumentException("usage: patterns bars.csv [edit]")
                Patterns(asArgs(1), asArgs.Skip(2).Contains("edit"), oOut)
            Case "broker"
                modBrokerEngine.Broker(asArgs.Skip(1).ToArray(), oOut)
            Case "symbol"
                If asArgs.Length < 3 Then Throw New ArgumentException("usage: symbol Symbol Type [Field=value ...]")
                CBarFileDPMgr.Symbol(asArgs(1), asArgs(2), asArgs.Skip(3).ToArray(), oOut)
            Case "data"
                If asArgs.Length < 2 Then Throw New ArgumentException("usage: data Reader [path [Symbol [save bars.csv | delete]]]")
                CBarFileDPMgr.Data(asArgs.Skip(1).ToArray(), oOut)
            Case "strategy"
                If asArgs.Length < 3 Then Throw New ArgumentException("usage: strategy file.ots [file.ots ...] bars.csv")
                Strategy(asArgs.Skip(1).Take(asArgs.Length - 2).ToArray(), asArgs.Last(), oOut)
            Case "portsim"
                If asArgs.Length < 4 Then Throw New ArgumentException("usage: portsim <simulation method | ITS method> file.ots bars.csv [bars.csv ...] [bar=N]")
                Dim sBar As String = asArgs.FirstOrDefault(Function(s) s.StartsWith("bar="))
                PortfolioSimulation(asArgs(1), asArgs(2), asArgs.Skip(3).Where(Function(s) Not s.StartsWith("bar=")).ToArray(), If(sBar Is Nothing, -1, CInt(sBar.Substring(4))), 100000D, oOut)
            Case "dss"
                If asArgs.Length < 3 Then Throw New ArgumentException("usage: dss file.ots bars.csv")
                DSS(asArgs(1), asArgs(2), oOut)
            Case Else
                Throw New ArgumentException("unknown command '" & asArgs(0) & "': list, run, show, patterns, symbol, data, strategy, portsim or dss")
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' The platform's data update of a list of symbols (one a line, an index with a leading $): each
    ''' downloaded from the data server into the local database (082's CBatchDownload.DownloadSymbol)
    ''' </summary>
    Private Sub Download(ByVal sListFile As String, ByVal oOut As TextWriter)
        Dim oBatch As New PrilaVik.CBatchDownload
        oBatch.Initialize(Path.Combine(PelviLix.modAppUtils.AppPath, "OmniData"), "OMNIDATA_USER", "OMNIDATA_PASSWORD", False)
        PelviLix.modUtilityMain.goOmniDataDownload = New PrilaVik.CEODNSData
        PelviLix.modUtilityMain.goOmniDataDownload.Initialize("OMNIDATA_USER", "OMNIDATA_PASSWORD", 15, 1, 1)
        For Each sSymbol As String In File.ReadAllLines(sListFile).Select(Function(s) s.Trim()).Where(Function(s) s <> "")
            Dim nType As enuSymbolType = If(sSymbol.StartsWith("$"), enuSymbolType.INDEX, enuSymbolType.STOCK)
            ' Symbols come one by one, without the history packages installed (the platform's partial batch download of the symbol's type)
            If Not oBatch.IsSetForPartialBatchDownload("US", nType) Then oBatch.SetForPartialBatchDownload("US", nType, True)
            ' The symbol is added to the symbols database where it lacks it, so that its last bar is kept there (the lists' scans read it):
            ' the stock database's, which keeps the symbols table of an index too, as the platform's lists add theirs
            Dim oSymbols As PrilaVik.CClientDatabase = PrilaVik.modDataGlobal.goDBCD.GetSymbolsDatabase("US", enuSymbolType.STOCK)
            Dim bAdded As Boolean = oSymbols.CheckAddSymbol(New PrilaVik.TypeSymbol(sSymbol, "US", "", nType), False, 0)
            Dim bDone As Boolean = oBatch.DownloadSymbol(sSymbol, "US", "", nType)
            If bAdded AndAlso Not bDone Then oSymbols.DeleteSymbol(New PrilaVik.TypeSymbol(sSymbol, "US", "", nType))
            oOut.WriteLine("{0} {1}", sSymbol, If(bDone, "downloaded", "not downloaded"))
        Next
    End Sub

    ''' <summary>Creates a class the start found, the way the strategy engine creates plottables</summary>
    Public Function CreateObject(ByVal sProgID As String) As Object
        Dim sFile As String = Nothing
        ' The language's (085) NSIndi.* classes are the engine's to name (078's INDI_NAMESPACE)
        If moEngine IsNot Nothing AndAlso sProgID.StartsWith(INDI_NAMESPACE & ".", StringComparison.OrdinalIgnoreCase) Then Return moEngine.CreatePlottableObject(sProgID)
        If Not moClasses.TryGetValue(sProgID, sFile) Then Throw New ArgumentException("unknown class '" & sProgID & "' (see list)")
        ' The engine's classes and the user's scripts are created by the engine
        If moEngineClasses.Contains(sProgID) Then Return If(moBlocks.Contains(sProgID), moEngine.CreateStrategyBlock(sProgID), moEngine.CreatePlottableObject(sProgID))
        If {CALMEVIA.CIDE.VBAINDICATORID, CALMEVIA.CIDE.VBASYSTEMID, CALMEVIA.CIDE.VBASTOPID}.Any(Function(s) sProgID.StartsWith(s, StringComparison.OrdinalIgnoreCase)) Then Return moEngine.CreateVBAPlottableObject(sFile, sProgID, False)
        Return Activator.CreateInstanceFrom(sFile, sProgID).Unwrap()
    End Function

    Private Sub List(ByVal oOut As TextWriter)
        For Each sFile As String In moClasses.Values.Distinct()
            oOut.WriteLine(Path.GetFileName(sFile))
            For Each tLibrary As Tuple(Of String, String) In moLibraries.Where(Function(t) t.Item1 = sFile)
                Dim oLibrary As CLibraryBase = Activator.CreateInstanceFrom(sFile, tLibrary.Item2).Unwrap()
                oOut.WriteLine("  Library {0} ""{1}"" ({2})", oLibrary.LibraryID, oLibrary.Name, tLibrary.Item2)
            Next
            For Each sProgID As String In moClasses.Keys.Where(Function(s) moClasses(s) = sFile)
                Dim oObject As Object = CreateObject(sProgID)
                If TypeOf oObject Is CStrategyBlockBase Then oOut.WriteLine("  Block {0} ""{1}""", sProgID, oObject.Name())
                Dim oPlottable As CPlottableBase = TryCast(oObject, CPlottableBase)
                If oPlottable Is Nothing Then Continue For
                oOut.WriteLine("  {0} {1} ""{2}"" ({3})", Kind(oPlottable), sProgID, oPlottable.ShortName, oPlottable.Name)
                For n As Integer = 0 To oPlottable.NumParameters - 1
                    oOut.WriteLine("    {0} = {1}", oPlottable.ParameterName(n), If(oPlottable.ParameterType(n) = enuParamType.enuParamTypeString, oPlottable.ParameterValueString(n), CObj(oPlottable.ParameterValue(n))))
                Next
            Next
        Next
    End Sub

    Private Function Kind(ByVal oPlottable As CPlottableBase) As String
        If TypeOf oPlottable Is CSystemBase Then Return "System"
        If TypeOf oPlottable Is CIndicatorBase Then Return "Indicator"
        If TypeOf oPlottable Is CStopBase Then Return "Stop"
        If TypeOf oPlottable Is CPatternBase Then Return "Pattern"
        Return oPlottable.GetType().BaseType.Name
    End Function

    ' Whether the stop's own class (not CStopBase) writes that method
    Private Function OwnMethod(ByVal oStop As CStopBase, ByVal sMethod As String) As Boolean
        Return oStop.GetType().GetMethods().Any(Function(m) m.Name = sMethod AndAlso m.DeclaringType IsNot GetType(CStopBase))
    End Function

    ''' <summary>Runs a plottable on the bars of a file and prints its result per bar</summary>
    Public Sub Run(ByVal sProgID As String, ByVal sBarFile As String, ByVal asParams() As String, ByVal oOut As TextWriter)
        Dim oMgr As New CBarFileDPMgr(Path.GetDirectoryName(Path.GetFullPath(sBarFile)))
        modMain.goIOTDPMgr = oMgr
        Dim oDP As CDP = oMgr.LoadBarFile(sBarFile)
        If File.Exists(sProgID) Then sProgID = CALMEVIA.CIDE.GetVBAProgID(Path.GetFullPath(sProgID))
        ' A script project is built whole or not at all (the global folders' scripts, Indicators, Systems, Stops ..., are one, each
        ' other folder one): a script whose project did not build ends with that project's errors
        Dim asProject() As String = If(moClasses.ContainsKey(sProgID), {CALMEVIA.CIDE.GetScriptFilesForProject(enuVBACompileProject.enuGlobal, ""), CALMEVIA.CIDE.GetScriptFilesForProject(enuVBACompileProject.enuCustom, Path.GetFileName(Path.GetDirectoryName(moClasses(sProgID))))}.FirstOrDefault(Function(a) a.Any(Function(s) Path.GetFullPath(s) = Path.GetFullPath(moClasses(sProgID)))), Nothing)
        Dim aoErrors() As CALMEVIA.CIDE.VBAErrorMsg = CALMEVIA.CIDE.GetFailedFileVBAErrorMsg(msScriptErrors).Where(Function(t) asProject IsNot Nothing AndAlso asProject.Any(Function(s) String.Equals(Path.GetFileName(s), t.sName, StringComparison.OrdinalIgnoreCase))).ToArray()
        If aoErrors.Length > 0 Then Throw New ArgumentException(CALMEVIA.CIDE.ConvertErrorMsgIntoString(aoErrors, True, True, "Script").Trim())
        Dim oPlottable As CPlottableBase = TryCast(CreateObject(sProgID), CPlottableBase)
        If oPlottable Is Nothing Then Throw New ArgumentException("'" & sProgID & "' is not a plottable")
        Dim nEntry As Integer = 0
        Dim bLong As Boolean = True
        Dim oVoteLine As CVoteLineBase = Nothing
        Dim nParam As Integer = 0
        For Each sParam As String In asParams
            If sParam.StartsWith("entry=", StringComparison.OrdinalIgnoreCase) Then
                nEntry = CInt(sParam.Substring(6))
            ElseIf String.Equals(sParam, "short", StringComparison.OrdinalIgnoreCase) Then
                bLong = False
            ElseIf sParam.StartsWith("strategy=", StringComparison.OrdinalIgnoreCase) Then
                ' The voted signals of a strategy, run on the same bars as `strategy` runs it (a vote line's indicator draws them)
                oVoteLine = modStrategies.Strategy({sParam.Substring(9)}, sBarFile, TextWriter.Null)
            Else
                Dim fValue As Single
                ' A string parameter (a reference symbol, a strategy's name) takes its text, as the platform's parameter editor set it
                Dim bString As Boolean = nParam < oPlottable.NumParameters AndAlso oPlottable.ParameterType(nParam) = enuParamType.enuParamTypeString
                If Not bString AndAlso Not Single.TryParse(sParam, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, fValue) Then Throw New ArgumentException("parameter '" & sParam & "' is not a number")
                If nParam >= oPlottable.NumParameters Then Throw New ArgumentException(String.Format("{0} takes {1} parameters (see list)", sProgID, oPlottable.NumParameters))
                If bString Then oPlottable.ParameterValueString(nParam) = sParam Else oPlottable.ParameterValue(nParam) = fValue
                nParam += 1
            End If
        Next
        ' The platform's parameter editor asked the plottable whether its parameters are valid
        Dim sError As String = ""
        If Not oPlottable.ValidParameters(sError) Then Throw New ArgumentException(sError)
        Dim oIndicators As New GartaRa.CIndicatorLib
        Dim oPlot As New ChartPlot.CChartPlot
        ' The chart's graph manager, 098's CGDIPlus on a picture of the chart (027's pairs chart measures its labels on it)
        Dim oGraph As New PelviLix.CGDIPlus
        oGraph.Initialize(New Windows.Forms.PictureBox With {.Width = 800, .Height = 600})
        oPlot.Initialize(oGraph, oDP, oDP.Periodicity, oDP.Compression, oPlottable.Name, oPlottable.PlotType, enuPCDChartZone.enuChartZonePricePlot)

        If TypeOf oPlottable Is CSystemBase Then
            ' A system whose library runs its pattern through the pattern engine (089) finds it going, as in the platform
            If oPlottable.GetType().Assembly.GetReferencedAssemblies().Any(Function(a) a.Name = "JalmeRo") Then StartPatternEngine()
            Dim oSignals As New PelviLix.CSignals
            CType(oPlottable, IOTSystem).CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators)
            For n As Integer = 0 To oSignals.NumberOfSignals - 1
                Dim nRec As Integer = oSignals.ArrRecordNumbers(n)
                oOut.WriteLine("{0} {1:yyyy-MM-dd} {2}", nRec, oDP.Date(nRec), ChartPlot.CChartPlot.SignalName(oSignals.ArrSignals(n)))
            Next
        ElseIf TypeOf oPlottable Is CIndicatorBase Then
            CType(oPlottable, CIndicatorBase).Plot(oDP, oIndicators, oPlot, oVoteLine)
            PrintPlot(oPlot, oDP, oOut)
        ElseIf TypeOf oPlottable Is CStopBase Then
            Dim oStop As CStopBase = CType(oPlottable, CStopBase)
            ' A stop that works through the exit scan (CalculateExit) gives its level as the scan up to
            ' each bar leaves it, and ends on the bar that the scan exits on (its CalculateParam, where
            ' it writes one, works back from a level to its parameter, and changes the stop)
            Dim bExitScan As Boolean = OwnMethod(oStop, "CalculateExit")
            ' A stop on positions is handed them, as the trade plans hand theirs (096's TestStop): one
            ' share of the bar file's symbol, bought (or shorted) at bar entry=N's close, quoted at the last bar's
            Dim aoPositions() As CPositionInfo = Nothing
            Dim fLast As Single = oDP.Close(oDP.NumRec - 1)
            If oStop.PositionBased Then aoPositions = {New CPositionInfo(oDP, False) With {.Symbol = oDP.Symbol, .Country = oDP.Country, .Exchange = oDP.Exchange, .SymbolType = oDP.SymbolType, .Quantity = If(bLong, 1, -1), .EntryPrice = oDP.Close(nEntry), .Bid = fLast, .Ask = fLast, .Last = fLast}}
            For n As Integer = nEntry To oDP.NumRec - 1
                Dim fLevel As Single = 0
                If bExitScan Then
                    Dim tExit As New INorriVo.TypeExitInfo With {.nExitBar = n}
                    oStop.CalculateExit(bLong, oDP, oIndicators, nEntry, oDP.Close(nEntry), False, Nothing, Nothing, aoPositions, tExit)
                    fLevel = If(tExit.fCurrentLossLevel <> 0, tExit.fCurrentLossLevel, tExit.fCurrentProfitLevel)
                    If tExit.nSigExit <> 0 Then
                        oOut.WriteLine("{0} {1:yyyy-MM-dd} {2} exit", tExit.nExitBar, oDP.Date(tExit.nExitBar), fLevel)
                        Exit For
                    End If
                Else
                    oStop.CalculateParam(oDP.Close(nEntry), fLevel, oDP, oIndicators, nEntry, n, bLong)
                End If
                oOut.WriteLine("{0} {1:yyyy-MM-dd} {2}", n, oDP.Date(n), fLevel)
            Next
            If Not bExitScan Then
                ' The exit: the stop moves the exit bar back from the last bar to where it closes the position
                Dim tExit As New INorriVo.TypeExitInfo With {.nExitBar = oDP.NumRec - 1}
                oStop.CalculateExit(bLong, oDP, oIndicators, nEntry, oDP.Close(nEntry), False, Nothing, Nothing, aoPositions, tExit)
                If tExit.nSigExit <> 0 Then oOut.WriteLine("exit {0} {1:yyyy-MM-dd} {2}", tExit.nExitBar, oDP.Date(tExit.nExitBar), tExit.nSigExit)
            End If
        ElseIf TypeOf oPlottable Is CPatternBase Then
            Dim atPatterns() As CPatternBase.TypePatternData = CType(oPlottable, CPatternBase).FindAllPatterns(oDP, oIndicators)
            If atPatterns IsNot Nothing Then
                For Each t As CPatternBase.TypePatternData In atPatterns
                    oOut.WriteLine("{0} {1:yyyy-MM-dd} {2} {3:yyyy-MM-dd} {4}-{5}-{6} {7} {8} {9}", t.nStartRec, t.dStartDate, t.nEndRec, t.dEndDate, t.sPatternCode, t.sSlopeCode, t.sTimeCode, FirstName(t.nTerm), FirstName(t.nDirection), FirstName(t.nType))
                Next
            End If
        Else
            Throw New ArgumentException("'" & sProgID & "' is a " & Kind(oPlottable) & ": run takes systems, indicators, stops and patterns")
        End If
    End Sub

    ' An enum value by the first of its names, without "enu"
    Private Function FirstName(ByVal oValue As [Enum]) As String
        Dim oField As Reflection.FieldInfo = oValue.GetType().GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).FirstOrDefault(Function(f) f.GetValue(Nothing).Equals(oValue))
        Return If(oField Is Nothing, oValue.ToString(), oField.Name.Replace("enu", ""))
    End Function

    Private Sub PrintPlot(ByVal oPlot As ChartPlot.CChartPlot, ByVal oDP As CDP, ByVal oOut As TextWriter)
        For Each oLine As ChartPlot.CChartPlot.CLine In oPlot.Lines
            oOut.WriteLine(oLine.Name)
            For Each oValue As KeyValuePair(Of Integer, Single) In oLine.Values
                Dim nColor As Integer
                ' A line drawn ahead of the bars (a cloud led forward) names its records past the last bar +1, +2 ...
                oOut.WriteLine("{0} {1} {2}{3}", oValue.Key, If(oValue.Key < oDP.NumRec, oDP.Date(oValue.Key).ToString("yyyy-MM-dd"), "+" & (oValue.Key - oDP.NumRec + 1)), oValue.Value, If(oLine.Colors.TryGetValue(oValue.Key, nColor), " colour " & Hex(nColor), ""))
            Next
        Next
        For Each oMark As ChartPlot.CChartPlot.CMark In oPlot.Marks
            oOut.WriteLine("{0} {1} {2}", oMark.Record, oMark.Name, oMark.Text)
        Next
    End Sub

    ''' <summary>Opens a form, or a control on a plain form, until it is closed</summary>
    Public Sub Show(ByVal sClass As String, Optional ByVal asArgs() As String = Nothing)
        ' The strategy engine's screens open on a strategy (modScreens)
        If asArgs IsNot Nothing AndAlso asArgs.Length > 0 Then modScreens.ShowStrategyScreen(sClass, asArgs) : Return
        If sClass.StartsWith("NSVotingEngine.") Then modScreens.InitSettings()
        ' The trade-period manager's forms open as the program opens them, through the manager on its
        ' exchange database: the exchanges (and from there an exchange's sessions, the symbols
        ' database's country) and the holidays
        Select Case sClass
            Case "TalleVan.frmExchangeEdit"
                CBarFileDPMgr.TradePeriodMgr().DoExchangeSettings(True)
                Return
            Case "TalleVan.frmExchangeHolidayEdit"
                CBarFileDPMgr.TradePeriodMgr().DoHolidaySettings()
                Return
            Case "CyleZa.frmFileImportData"
                ' The CSV import (086) opens its form, then imports the file it names
                CBarFileDPMgr.Import(Console.Out)
                Return
            Case "CyleZa.frmFileImportDataAdvanced"
                CBarFileDPMgr.TradePeriodMgr()
                Using oImport As New CyleZa.CLSCSV
                    oImport.ShowSettings()
                End Using
                Return
            Case "LanbeRa.frmTradeManager", "LanbeRa.frmTradeQuick", "LanbeRa.frmTemplateManager", "LanbeRa.frmTradeBasket", "LanbeRa.frmFulcrumList", "LanbeRa.ctlOptionFinder"
                ShowTrading(sClass)
                Return
        End Select
        ' The brokerage screens open as the paper broker opened them, on the brokerage database
        If modBrokerage.Show(sClass, Console.Out) Then Return
        Dim oType As Type = Nothing
        For Each oAssembly As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
            oType = oAssembly.GetType(sClass)
            If oType IsNot Nothing Then Exit For
        Next
        ' A class of an assembly beside the start that is named as its namespace (Editor.dll)
        If oType Is Nothing Then oType = Type.GetType(sClass & ", " & sClass.Split("."c)(0))
        Dim oObject As Object
        If oType Is GetType(CALMEVIA.frmIDE) Then
            ' The script IDE is opened by its compiler, set up with the scripts (CIDE.ShowIDE; the Pro
            ' folders as the licence service answers: no), and is hidden, not closed, when closed
            CALMEVIA.CIDE.GetInstance().ShowIDE(False)
            oObject = Application.OpenForms.OfType(Of CALMEVIA.frmIDE)().First()
            AddHandler CType(oObject, Form).VisibleChanged, Sub(oSender, e) If Not CType(oSender, Form).Visible Then Application.ExitThread()
        ElseIf oType Is Nothing Then
            oObject = CreateObject(sClass)
        Else
            ' A form that takes what it starts from (frmSymbolsInput's symbol) is given none
            Dim oConstructor As Reflection.ConstructorInfo = oType.GetConstructors().OrderBy(Function(o) o.GetParameters().Length).First()
            oObject = oConstructor.Invoke(oConstructor.GetParameters().Select(Function(o) If(o.ParameterType.IsValueType, Activator.CreateInstance(o.ParameterType), Nothing)).ToArray())
        End If
        Dim oForm As Form = TryCast(oObject, Form)
        If oForm Is Nothing Then
            Dim oControl As Control = CType(oObject, Control)
            oForm = New Form With {.Text = sClass, .Width = Math.Max(oControl.Width + 20, 300), .Height = Math.Max(oControl.Height + 40, 200)}
            oControl.Dock = DockStyle.Fill
            oForm.Controls.Add(oControl)
        End If
        ' OmniScans' screen is set going by its host, as the platform set it going (its lists, menus and handlers),
        ' and its messages (compile errors, questions) are shown by the host, whose answer it takes
        If TypeOf oObject Is PrilaVik.ctlOmniScans Then CType(oObject, PrilaVik.ctlOmniScans).Initialize(IntPtr.Zero)
        If TypeOf oObject Is PrilaVik.ctlOmniScans Then AddHandler CType(oObject, PrilaVik.ctlOmniScans).MessageBox, Sub(sMessage As String, nButtons As Integer, sTitle As String, ByRef nResult As Integer) nResult = MsgBox(sMessage, CType(nButtons, MsgBoxStyle), sTitle)
        Application.Run(oForm)
    End Sub

    ''' <summary>
    ''' The trading windows (096) open as the platform opened them, through the trade-plan manager
    ''' (the brokerage engine's, started where it does not run, for its connected broker; else one of the templates and the brokerage database
    ''' alone) on the start's bars (bars.csv beside it): the trade manager on a plan from the default template, quick trade,
    ''' the template manager, the basket of the bars' symbol, the fulcrum list, the option finder
    ''' </summary>
    Private Sub ShowTrading(ByVal sClass As String)
        Dim oDP As CDP = New CBarFileDPMgr(PelviLix.modAppUtils.AppPath).LoadBarFile(Path.Combine(PelviLix.modAppUtils.AppPath, "bars.csv"))
        Dim oManager As ITradePlanManager = modBrokerEngine.BrokerManager().TradePlanManager
        ' The program's settings, which the shell set and the windows keep (the basket's amounts)
        If PelviLix.modUtilityMain.goGlobals.goIni Is Nothing Then PelviLix.modUtilityMain.goGlobals.goIni = PelviLix.modUtilityMain.goProfileIni
        ' The shell's main periodicity (its chart's), of which the windows ask the symbols' data: the start's bars'
        PelviLix.modUtilityMain.goGlobals.MainPeriodicity = oDP.Period.Periodicity : PelviLix.modUtilityMain.goGlobals.MainCompression = oDP.Period.Compression
        If oManager Is Nothing Then oManager = New LanbeRa.CTradePlanManager(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, PelviLix.goDBEngine().OpenDatabase(QuariRex.CDBUtils.BrokerageDBPath()), False)
        Dim sError As String = ""
        Select Case sClass
            Case "LanbeRa.frmTradeManager" : oManager.CreateTradePlan(oDP, oDP.NumRec - 1, oDP.Close(oDP.NumRec - 1), IOrder.enuOrderAction.Buy, "Start", False, False, sError)
            Case "LanbeRa.frmTradeQuick" : oManager.ShowQuickTrade(oDP)
            Case "LanbeRa.frmTemplateManager" : oManager.ManageTemplates(False, sError)
            Case "LanbeRa.frmTradeBasket" : oManager.DisplayBasketUI("Start", {oDP.Symbol}, {oDP.Country}, {oDP.Exchange}, {oDP.SymbolType}, {oDP.Symbol})
            Case "LanbeRa.frmFulcrumList" : oManager.FulcrumManager.ShowFulcrumList()
            Case "LanbeRa.ctlOptionFinder"
                ' The bars' options data, the options data manager's (082), as the platform gave a profile's
                oDP.OptionData = PelviLix.modUtilityMain.goOptionsDataManager.LoadOptionable(oDP.Symbol, oDP.Country, oDP.Exchange, enuSymbolType.enuSymbolTypeStock)
                oManager.ShowOptionFinder(oDP, Nothing)
        End Select
        If Application.OpenForms.Count = 0 Then Throw New ArgumentException(sClass & " did not open: " & sError)
        ' Closed (or submitted), a trading window is hidden, as the manager keeps it: that ends it here
        RunUntilHidden(Application.OpenForms(Application.OpenForms.Count - 1))
    End Sub

    ''' <summary>Shows the window until it is closed or hidden (a window that the program keeps is hidden when closed)</summary>
    Friend Sub RunUntilHidden(ByVal oForm As Form)
        AddHandler oForm.VisibleChanged, Sub(oSender, e) If Not oForm.Visible Then Application.ExitThread()
        Application.Run(oForm)
    End Sub

    ''' <summary>
    ''' The trade-plan manager: the brokerage engine's where it runs (as the trading windows start
    ''' it), else one of the templates and the brokerage database alone; the strategy engine is handed it and its fulcrum manager (the
    ''' "TradePlans" and "Fulcrum" blocks work through them)
    ''' </summary>
    Friend Function TradePlanManager() As ITradePlanManager
        Dim oManager As ITradePlanManager = If(PelviLix.modUtilityMain.goBrokerManager IsNot Nothing, PelviLix.modUtilityMain.goBrokerManager.TradePlanManager, Nothing)
        If oManager Is Nothing Then oManager = New LanbeRa.CTradePlanManager(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, PelviLix.goDBEngine().OpenDatabase(QuariRex.CDBUtils.BrokerageDBPath()), False)
        If moEngine IsNot Nothing Then moEngine.SetTradePlanManager(oManager) : moEngine.SetFulcrumManager(oManager.FulcrumManager)
        Return oManager
    End Function

End Module
