' Compiles the user's script folders into assemblies and tells the rest of the program about the
' result. Compile and InitCompileGlobals pass a project kind to CompileDLLs, which expands it into
' projects and calls CompileDLL for each one. CompileDLL asks IsOutdatedDLL whether the saved
' build still fits; it reloads that build through LoadLastGoodProjectDll, or else parses every
' script with ParseDLL and compiles the generated code. A stats INI file has one section per
' project that records the DLL, references, source times, path hash and version, and these records
' decide what is rebuilt, reused or deleted. The global project must build before the projects
' that link to it, and UpdateDelegates and NotifyAllChanges then inform subscribers in priority
' order.
Option Explicit On
Imports System.Collections.Generic
Imports System.IO
Imports CallaRo
Imports System.Reflection
Imports VelsaNor
Imports Editor
Imports System.Text.RegularExpressions
Imports DorleRix
Imports PelviLix
Imports System.Windows.Forms

<ComClass("F2E313D8-FA2B-4240-AF13-98DABA19E55C", "7586A6D8-316C-4B60-96C2-5596EC0AD331", "22AA1D43-191B-4039-82CD-84055B444E7E")> _
Partial Public Class CIDE
  Implements ICIDE, IDisposable
#Region "Declarations"
  ''' <summary>
  ''' Holds one compiler object per project, keyed by namespace name with culture-aware,
  ''' case-insensitive comparison. CompileDLL and MustCompileProject add or reuse entries and only
  ''' Dispose empties the list, so a project's compiler lives for the session. The sorted keys also
  ''' set the order in which GetDelegate and GetVBAArgType search.
  ''' </summary>
  Private mcolVBCompilers As SortedList(Of String, CVBCompiler)
  ''' <summary>
  ''' Holds the objects whose delegates must be refreshed after a build, keyed by their own Key. A
  ''' second object with the same Key makes Hashtable.Add throw.
  ''' </summary>
  Private mcolCompileNotification As New Hashtable
  ''' <summary>
  ''' Holds the output paths of DLLs built successfully in this session. Every build gets a new
  ''' numbered path, so the count grows by one for each successful build.
  ''' </summary>
  Private mcolCompiledDlls As New HashSet(Of String)
  ''' <summary>
  ''' Holds the file names, compared without case, of reference assemblies that
  ''' LoadLastGoodProjectDll has already loaded, so each one is loaded at most once per session.
  ''' </summary>
  Private mcolLoadedReferences As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
  ''' <summary>
  ''' Holds the last ID given out by AddVBAScriptNotification. IDs start at 1 and only grow, so 0
  ''' can mark an object that is not registered.
  ''' </summary>
  Private mnNotifyUniqueID As Integer
  Private moListener As CListener
  Private WithEvents moIDE As frmIDE
  Private mbEnableCancelation As Boolean
  ''' <summary>
  ''' Holds script subscribers keyed by unique ID, so within one priority they are called in the
  ''' order they registered.
  ''' </summary>
  Private mcolNotify As New SortedList(Of Integer, IOTVBAScriptNotify)
  ''' <summary>
  ''' Maps each script file name to the line map from its last parse; AddRuntimeError uses it to
  ''' replace a line number reported in a stack frame with the number stored for it.
  ''' </summary>
  Private moHashNameLineTable As Dictionary(Of String, SortedList(Of Integer, Integer))
  ''' <summary>
  ''' Holds the path of the stats INI file. Only the constructor sets it, so IsOutdatedDLL,
  ''' SetCompiledStats and the other shared stats readers need an instance to exist first.
  ''' </summary>
  Private Shared msStatsFile As String
  ''' <summary>
  ''' Lists the projects whose old numbered DLLs were already pruned this session, so
  ''' LoadLastGoodProjectDll prunes each project at most once.
  ''' </summary>
  Private mcolProjectsCleanup As New Specialized.StringCollection
  ''' <summary>
  ''' When False, NotifySubscribers does nothing. InitCompileGlobals ignores this flag and always
  ''' updates delegates and notifies.
  ''' </summary>
  Private mbUpdateDelegatesAndNotifyChanges As Boolean
  ''' <summary>
  ''' Maps internal indicator script text to the indicator name, so an equal formula reuses the name
  ''' already built for it.
  ''' </summary>
  Private mcolInternalIndicators As Dictionary(Of String, String)
  ''' <summary>
  ''' Holds the internal indicator names already taken; GetInternalIndicatorName counts past them.
  ''' </summary>
  Private mcolInternalIndicatorNames As HashSet(Of String)
  ''' <summary>
  ''' Set on the first GetInternalIndicatorName call, so LoadInternalIndicators runs only once.
  ''' </summary>
  Private mbInternalIndicatorsLoaded As Boolean
#End Region

#Region "Constructors"
  ''' <summary>
  ''' Registers this instance as the global IDE, points the stats file into the user folder, creates
  ''' the keyed collections and initializes the editor and language libraries. The handler on
  ''' AssemblyResolve, which the runtime calls when it can't find a referenced assembly on its own,
  ''' is CVBCompiler.ResolveReferences.
  ''' </summary>
  Sub New()
    ' This check throws before any global is assigned, so a failed construction leaves goIDE and
    ' PelviLix.goCIDE as they were.
    If Not VelsaNor._modConstants.gsIndicatorLib.EndsWith(GartaRa.CIndicatorLib.gsVERSION) Then
      Log("*********************** Language.modConstants.gsIndicatorLib has not been updated with the correct version numbers!")
      Throw New TypeLoadException("Language.modConstants.gsIndicatorLib has not been updated with the correct version numbers!")
    End If
    goIDE = Me
    mbUpdateDelegatesAndNotifyChanges = True
    PelviLix.goCIDE = Me
    CIDE.msStatsFile = UserAppPath() & "\VBA\CompileStats.txt"

    ' Script file names and project namespace keys are compared ignoring case under the current
    ' culture. Internal indicator texts and names use ordinal case-insensitive comparison.
    moHashNameLineTable = New Dictionary(Of String, SortedList(Of Integer, Integer))(StringComparer.CurrentCultureIgnoreCase)
    mcolVBCompilers = New SortedList(Of String, CVBCompiler)(StringComparer.CurrentCultureIgnoreCase)
    mcolInternalIndicators = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    mcolInternalIndicatorNames = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    TextEditorControlBase.sAppPath = AppPath()
    TextEditorControlBase.sOTLanguagePath = msLanguageDll
    TextEditorControl.InitializeCollections()
    VelsaNor._modMain._Initialize(Nothing)
    VelsaNor._modIndicators._Initialize(New GartaRa.CIndicatorLib())

    AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CVBCompiler.ResolveReferences

    ' The temp folder holds parsed scripts and numbered DLLs. CleanupUnusedGlobalReferences, which
    ' InitCompileGlobals runs first, may list this folder without checking that it exists.
    If Not Directory.Exists(UserAppPath() & "\VBA\Temp") Then Directory.CreateDirectory(UserAppPath() & "\VBA\Temp")
  End Sub

  ''' <summary>
  ''' Builds at startup. It prunes stale files first, then builds the global and custom projects,
  ''' and returns the compile result. Delegates are updated and subscribers notified even when
  ''' compiling failed, so they see whatever builds were loaded or rebuilt.
  ''' </summary>
  Public Function InitCompileGlobals() As Boolean
    'Delete all unused global references, so they are not considered when deleting the actual unused files
    CleanupUnusedGlobalReferences()

    ' Removes the project folders and temp files of strategy, ITS, setup and chart projects whose
    ' source files are gone.
    CleanupUnusedScripts()

    'Upgrade some of the scripts that have been replaced by better ones
    UpdateDalrizaScripts()

    ' A new program version wipes the temp folder, stats file included (third argument True). Each
    ' project's next IsOutdatedDLL then finds no saved DLL and reports the project outdated.
    ' DeleteAllVBAFiles writes the new version straight back, and UpdateVersion writes it once
    ' more.
    If Directory.Exists(UserAppPath() & "\VBA\Temp") Then
      'Delete temp DLLs if the Version has changed (New release)
      If VersionChanged() Then
        goProcess.ProcessMajor = "Cleaning up temporary files..."

        DeleteAllVBAFiles(UserAppPath() & "\VBA\Temp", "*", True)

        UpdateVersion()

        goProcess.ProcessMajor = ""
      End If
    End If

    'Compile the global and custom scripts
    Dim fOK As Boolean
    Dim sErrorLog As String
    Dim bCompiled As Boolean = False
    ' dKnownModified is passed as Nothing, which is Date.MinValue with 0 ticks, so IsOutdatedDLL
    ' skips the user-modified comparison. The changed-global-functions list is read before the
    ' global project rebuilds, so dependent projects are judged against the global scripts edited
    ' since its last recorded build.
    fOK = CompileDLLs(enuVBACompileProject.enuGlobalAndCustom, String.Empty, False, False, False, Nothing, GetFunctionsChangedSinceLastBuild(enuVBACompileProject.enuGlobal, CIDE.msGLOBAL), False, bCompiled, sErrorLog)
    UpdateDelegates(enuVBACompileProject.enuGlobalAndCustom)
    NotifyAllChanges()
    Return fOK
  End Function

  ''' <summary>
  ''' Terminates the language module and drops the compilers and subscribers by replacing their
  ''' collections. mcolCompileNotification becomes Nothing, so AddCompileNotification,
  ''' NumNotifyObjects and UpdateDelegates must not be called afterwards.
  ''' </summary>
  Public Sub Dispose() Implements System.IDisposable.Dispose
    VelsaNor._modMain._Terminate()

    ' This clears all references
    mcolVBCompilers = New SortedList(Of String, CVBCompiler)(StringComparer.CurrentCultureIgnoreCase)
    mcolCompileNotification = Nothing

    mcolNotify = New SortedList(Of Integer, IOTVBAScriptNotify)
    goIDE = Nothing
  End Sub

  Private Function DumpNotifyObjects() As Boolean
    For Each oNotify As ICompileNotification In mcolCompileNotification.Values
      If TypeOf oNotify Is CTechnicalFormulaBase Then
      Else
      End If
    Next

    Return True
  End Function

  Public Function NumNotifyObjects() As Integer
    Return mcolCompileNotification.Count
  End Function

  ''' <summary>
  ''' Builds one block per compile-notification object with its name, key and stack trace. Each
  ''' object is cast to CPlottableBase, so an object of any other kind raises InvalidCastException
  ''' here.
  ''' </summary>
  Public Function NotifyObjectsStackTrace() As String
    Dim sInfo As String = ""

    For Each oNotify As ICompileNotification In mcolCompileNotification.Values
      sInfo += "--- " + CType(oNotify, CPlottableBase).Name + "; " + oNotify.Key + " ---------------------------------------" + vbCrLf + oNotify.StackTrace + vbCrLf + vbCrLf
    Next

    Return sInfo
  End Function

  Public ReadOnly Property NumCompiledDlls() As Integer
    Get
      Return mcolCompiledDlls.Count
    End Get
  End Property

  Public Property UpdateDelegatesAndNotifyChanges() As Boolean
    Get
      Return mbUpdateDelegatesAndNotifyChanges
    End Get
    Set(ByVal Value As Boolean)
      mbUpdateDelegatesAndNotifyChanges = Value
    End Set
  End Property

  Public Sub UpdateEditorCollection(ByVal sDllPath As String)
  End Sub

  ''' <summary>
  ''' Gives the subscriber the next unique ID and stores it under that ID; Nothing is ignored.
  ''' Adding the same object twice gives it a second entry under a new ID, and the object's property
  ''' then holds only the newer ID.
  ''' </summary>
  Public Sub AddVBAScriptNotification(ByVal oNotify As IOTVBAScriptNotify)
    If oNotify Is Nothing Then
      Exit Sub
    End If

    mnNotifyUniqueID += 1
    oNotify.VBAScriptNotifyUniqueID = mnNotifyUniqueID
    mcolNotify.Add(oNotify.VBAScriptNotifyUniqueID, oNotify)
  End Sub

  ''' <summary>
  ''' Removes the entry by the ID stored on the object and resets that ID to 0. An ID not in the
  ''' list only fails a debug assertion and changes nothing.
  ''' </summary>
  Public Sub RemoveVBAScriptNotification(ByVal oNotify As IOTVBAScriptNotify)
    If mcolNotify Is Nothing Then
      Exit Sub
    End If

    If mcolNotify.ContainsKey(oNotify.VBAScriptNotifyUniqueID) Then
      mcolNotify.Remove(oNotify.VBAScriptNotifyUniqueID)
      oNotify.VBAScriptNotifyUniqueID = 0
    Else
      Debug.Fail("Invalid Notification object to be removed")
      Exit Sub
    End If
  End Sub

  ''' <summary>
  ''' Written for this project (the bodies were in no file): opens the script IDE, made once and
  ''' hidden when closed, with the scripts' folders (the default ones only with bAuthorizedPro) and
  ''' its trace output on its Debug tab.
  ''' </summary>
  Public Sub ShowIDE(ByVal bAuthorizedPro As Boolean) Implements ICIDE.ShowIDE
    If moIDE Is Nothing Then
      moIDE = New frmIDE
      moIDE.InitializeEditorControl()
      moListener = New CListener(moIDE)
      Trace.Listeners.Add(moListener)
    End If
    moIDE.Initialize(bAuthorizedPro)
    moIDE.SetFiles(GetScriptFiles(enumVBAScriptType.enuAll), bAuthorizedPro)
    moIDE.Show()
  End Sub

  Public Sub HideIDE() Implements ICIDE.HideIDE
    If moIDE IsNot Nothing Then moIDE.Hide()
  End Sub

  ' The IDE's build: the scripts compiled and the errors on its Build tab, one line each, which opens
  ' the script at its line
  Private Sub moIDE_Compile(ByVal sender As Object, ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal bForce As Boolean, ByRef sErrors As String) Handles moIDE.Compile
    ' Builds without debug info, strict checking or partial compile. The errors come back through
    ' the ByRef sErrors to the form as well as being shown.
    Compile(nCompileType, sProject, False, False, False, bForce, Nothing, sErrors)
    moIDE.ShowBuildMessage(sErrors, False)
  End Sub

  ' A script deleted in the IDE, with its parsed copy
  Private Sub moIDE_Delete(ByVal sFileName As String) Handles moIDE.Delete
    DeleteScriptWithFullPath(sFileName)
  End Sub

  Public Sub InitializeEditorControl()
  End Sub
#End Region

#Region "Called by outside"
  ''' <summary>
  ''' Hashtable.Add throws ArgumentException when an object with the same Key is already registered.
  ''' Removing a key that is absent does nothing.
  ''' </summary>
  Friend Sub AddCompileNotification(ByVal oNotify As ICompileNotification)
    mcolCompileNotification.Add(oNotify.Key, oNotify)
  End Sub
  Friend Sub RemoveCompileNotification(ByVal oNotify As ICompileNotification)
    mcolCompileNotification.Remove(oNotify.Key)
  End Sub

  ''' <summary>
  ''' Returns the first non-Nothing delegate that any compiled project yields, searching compilers
  ''' in key order. Projects that failed to build or were never loaded are skipped. Nothing means no
  ''' compiled project has a matching method.
  ''' </summary>
  Friend Function GetDelegate(ByVal sModuleName As String, ByVal sMethodName As String, _
                              ByVal typeDelegate As Type, ByVal atParamType As Type(), _
                              ByVal tReturnType As Type) As [Delegate] Implements ICIDE.GetDelegate
    Dim oVB As CVBCompiler
    Dim oDelegate As [Delegate]

    For Each oVB In mcolVBCompilers.Values
      If oVB.Compiled Then
        oDelegate = oVB.GetDelegateFromAssembly(sModuleName, sMethodName, typeDelegate, atParamType, tReturnType)
        If Not oDelegate Is Nothing Then
          Return oDelegate
        End If
      End If
    Next

    Return Nothing
  End Function

  ''' <summary>
  ''' Reports an exception raised in script code. Frames are read from the innermost outward and
  ''' reported until the first frame whose method's reflected type has a full name containing this
  ''' class's namespace, so only the script-side frames reach the text. Each reported line takes
  ''' sName as its file name and maps its line number through the table ParseDLL stored for that
  ''' file.
  ''' </summary>
  Friend Sub AddRuntimeError(ByVal sSymbol As String, ByVal sName As String, ByVal oEx As Exception)
    Dim sStackTrace As String = ""
    Dim oSt As StackFrame
    Dim fNoCIDE As Boolean = True
    Dim idx As Integer
    Dim nLineNum As Integer
    Dim colLineNumbers As SortedList(Of Integer, Integer)

    ' The second argument True asks for file and line information, which frames only carry when
    ' debug symbols are available.
    Dim st As New StackTrace(oEx, True)

    If moHashNameLineTable.ContainsKey(sName) Then
      colLineNumbers = moHashNameLineTable.Item(sName)
    Else
      ' An empty map leaves every line number as the frame reports it.
      colLineNumbers = New SortedList(Of Integer, Integer)
    End If

    ' Example: for frames script, script, host, the first two add one line each and the third
    ' clears fNoCIDE and ends the loop, giving two lines.
    While fNoCIDE And idx < st.FrameCount
      oSt = st.GetFrame(idx)

      fNoCIDE = fNoCIDE And (oSt.GetMethod.ReflectedType.FullName.IndexOf(Me.GetType.Namespace) < 0)

      If fNoCIDE Then
        sStackTrace += "FileName: " + sName + "; "
        nLineNum = oSt.GetFileLineNumber
        If colLineNumbers.ContainsKey(nLineNum) Then
          nLineNum = colLineNumbers(nLineNum)
        End If
        sStackTrace += "Line: " & nLineNum & "; "
        sStackTrace += " Symbol :" + sSymbol + ";  "
        sStackTrace += oEx.Message + vbCrLf
      End If
      idx += 1
    End While

    ' If we try to access the thread synchronization control from a seperate thread,
    ' that has to be taken care of here
    If gfrmThreadSynch.InvokeRequired Then
      ' BeginInvoke queues the display on the form's thread and returns at once, so the throwing
      ' thread does not wait for the IDE.
      gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubString(AddressOf DisplayRuntimeError), New Object() {sStackTrace})
    Else
      DisplayRuntimeError(sStackTrace)
    End If
  End Sub

  Private Sub DisplayRuntimeError(ByVal sStackTrace As String)
    If moIDE IsNot Nothing Then moIDE.ShowRuntimeMessage(sStackTrace, True)
  End Sub
#End Region

#Region "Compiling Code"
  ''' <summary>
  ''' Builds every project kind. With bForce, Compile first wipes the temp folder and stats file, so
  ''' every project rebuilds.
  ''' </summary>
  Public Function CompileAll(ByVal bDebug As Boolean, ByVal bForce As Boolean) As Boolean
    Dim sDummy As String
    Return Compile(enuVBACompileProject.enuAll, "", bDebug, False, False, bForce, Nothing, sDummy)
  End Function

  ''' <summary>
  ''' Public entry for a build; it returns the CompileDLLs result and gathers parse errors from
  ''' every project into sErrorLog. A forced enuAll build first deletes the stats file and every
  ''' temp DLL, PDB and script that no registered compiler has in use, which makes every project
  ''' outdated. A missing \VBA folder throws DirectoryNotFoundException after that cleanup and
  ''' before any compiling.
  ''' </summary>
  Public Function Compile(ByVal nCompileType As enuVBACompileProject, _
                          ByVal sProject As String, _
                          ByVal bDebug As Boolean, _
                          ByVal bStrict As Boolean, _
                          ByVal bAllowPartialCompile As Boolean, _
                          ByVal bForce As Boolean, _
                          ByVal dKnownModified As Date, _
                          ByRef sErrorLog As String) As Boolean Implements ICIDE.Compile

    Dim oAllBuildTimer As Stopwatch = Stopwatch.StartNew()
    Dim oSetupTimer As Stopwatch = Stopwatch.StartNew

    sErrorLog = ""

    goMouse.Busy()

    If nCompileType = enuVBACompileProject.enuAll Then
      If bForce Then
        If Directory.Exists(UserAppPath() & "\VBA\Temp") Then
          Me.DeleteAllVBAFiles(UserAppPath() & "\VBA\Temp", "*", True, Me.mcolVBCompilers)
        End If
      Else
      End If
    End If

    If Not Directory.Exists(UserAppPath() & "\VBA") Then
      Throw New DirectoryNotFoundException(modLocalize.TL("Directory '%1' does not exist!", UserAppPath() & "\VBA"))
    End If

    TraceVerbose("CIDE.Compile: Initial Prep for " & nCompileType.ToString & " took: " & oSetupTimer.ElapsedMilliseconds & " ms")
    oSetupTimer.Restart()
    Dim bCompiled As Boolean
    ' NotifySubscribers runs whether compiling succeeded or not, so subscribers also learn of
    ' builds that were only reloaded.
    Dim fSucceeded As Boolean = Me.CompileDLLs(nCompileType, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, GetFunctionsChangedSinceLastBuild(enuVBACompileProject.enuGlobal, CIDE.msGLOBAL), bForce, bCompiled, sErrorLog)

    Dim bReCompiled As Boolean = NotifySubscribers(nCompileType)

    goMouse.Done()
    ' The progress text is cleared only when something was rebuilt or subscribers were told.
    If bReCompiled OrElse bCompiled Then
      goProcess.ProcessMajor = String.Empty
    End If
    TraceVerbose("CIDE.Compile: Total build time for " & nCompileType.ToString & " took: " & oAllBuildTimer.ElapsedMilliseconds & " ms")
    Return fSucceeded
  End Function

  ''' <summary>
  ''' Tells the rest of the program about a finished build, but only while
  ''' mbUpdateDelegatesAndNotifyChanges is set. Delegates are refreshed for every kind except the
  ''' single-project kinds listed first, and the full change notice goes out only for the broad
  ''' kinds in the second list. enuQuickIndicators is in both lists, so it gets the change notice
  ''' without a delegate refresh. The result is True if either step ran.
  ''' </summary>
  Public Function NotifySubscribers(ByVal nCompileType As enuVBACompileProject) As Boolean
    Dim fCompiled As Boolean
    Dim oSetupTimer As Stopwatch = Stopwatch.StartNew()

    ' Make sure we go through everything
    If mbUpdateDelegatesAndNotifyChanges Then
      Select Case nCompileType
        Case enuVBACompileProject.enuColorChart, enuVBACompileProject.enuSetup, _
             enuVBACompileProject.enuDynamicTrend, enuVBACompileProject.enuList, _
             enuVBACompileProject.enuDSSMarketFilter, enuVBACompileProject.enuDSSSignalRank, _
             enuVBACompileProject.enuOptionTargets, enuVBACompileProject.enuAlerts, _
             enuVBACompileProject.enuQuickIndicators, enuVBACompileProject.enuTradeScopes, _
             enuVBACompileProject.enuITS_Specific, enuVBACompileProject.enuStrategyWizard
        Case Else
          oSetupTimer.Restart()

          UpdateDelegates(nCompileType)
          fCompiled = True

          TraceVerbose("CIDE.Compile: UpdateDelegates for " & nCompileType & " took: " & oSetupTimer.ElapsedMilliseconds & " ms")
      End Select

      Select Case nCompileType
        Case enuVBACompileProject.enuAll, enuVBACompileProject.enuAllCustom, _
             enuVBACompileProject.enuGlobalAndCustom, enuVBACompileProject.enuGlobal, _
             enuVBACompileProject.enuQuickIndicators, enuVBACompileProject.enuCustom
          oSetupTimer.Restart()

          NotifyAllChanges()
          fCompiled = True

          TraceVerbose("CIDE.Compile: NotifyAllChanges for " & nCompileType.ToString & " took: " & oSetupTimer.ElapsedMilliseconds & " ms")
        Case Else
      End Select
    End If
    Return fCompiled
  End Function

  ''' <summary>
  ''' Looks up the global compiler under ScriptNameFix of an app-name-based key. For an app name X,
  ''' the text "X_tmpVBAX_Global" becomes "X__tmpVBAX__Global" because each underscore is doubled.
  ''' The result is False when no compiler is stored under that key.
  ''' </summary>
  Public Function GlobalCompiled() As Boolean
    Dim sGlobal As String = ScriptNameFix(AppName() & "_tmpVBA" & AppName() & "_Global")

    If mcolVBCompilers.ContainsKey(sGlobal) Then
      Dim oVB As CVBCompiler = CType(mcolVBCompilers.Item(sGlobal), CVBCompiler)

      Return oVB.Compiled
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Returns the global compiler's error text, or an empty string when nothing is stored under the
  ''' key GlobalCompiled uses.
  ''' </summary>
  Public Function GlobalErrorString() As String
    Dim sGlobal As String = ScriptNameFix(AppName() & "_tmpVBA" & AppName() & "_Global")

    If mcolVBCompilers.ContainsKey(sGlobal) Then
      Dim oVB As CVBCompiler = CType(mcolVBCompilers.Item(sGlobal), CVBCompiler)

      Return oVB.CompileErrorString()
    Else
      Return ""
    End If
  End Function

  ''' <summary>
  ''' This flag is only stored and returned here.
  ''' </summary>
  Public Property EnableCancelation() As Boolean
    Get
      Return mbEnableCancelation
    End Get
    Set(ByVal Value As Boolean)
      mbEnableCancelation = Value
    End Set
  End Property

  ''' <summary>
  ''' Expands a project kind into the projects it covers and builds each one with CompileDLL. Single
  ''' kinds pass a project name (usually prefixed with the kind), a display name, the kind's script
  ''' list and two link flags. The global and TorbeTo projects link to nothing, custom projects link
  ''' only to the global project, and all other kinds also link to every compiled custom project.
  ''' Results are combined with the non-short-circuit And, so one failure doesn't stop the remaining
  ''' projects. enuNone and unlisted kinds return False.
  ''' </summary>
  Private Function CompileDLLs(ByVal nCompileType As enuVBACompileProject, _
                               ByVal sProject As String, _
                               ByVal bDebug As Boolean, _
                               ByVal bStrict As Boolean, _
                               ByVal bAllowPartialCompile As Boolean, _
                               ByVal dKnownModified As Date, _
                               ByVal globalFunctionsChanged As List(Of String), _
                               ByVal bForce As Boolean, _
                               ByRef bCompiled As Boolean, _
                               ByRef sErrorLog As String) As Boolean
    Dim fOK As Boolean = True
    Dim nPathIdx As Integer
    ' Cleared on entry; CompileDLL sets it whenever it rebuilds a project.
    bCompiled = False

    Select Case nCompileType
      Case enuVBACompileProject.enuGlobal 'global script(s)
        ' Only the global project asks for the no-files message.
        fOK = CompileDLL(CIDE.msGLOBAL, CIDE.msGLOBAL, GetScriptFilesForProject(nCompileType, sProject), nCompileType, False, False, bDebug, bStrict, bAllowPartialCompile, True, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuOmni_Online
        fOK = CompileDLL("TorbeTo", "TorbeTo", GetScriptFilesForProject(nCompileType, sProject), nCompileType, False, False, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuCustom
        fOK = CompileDLL(sProject, sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, False, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuStrategy
        fOK = CompileDLL("Strategies" & sProject, "Strategies - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuList
        ' List projects keep their encoded folder name as the project name and display the decoded
        ' form; see RestoreFromUniqueVBAIdentifier.
        fOK = CompileDLL(sProject, RestoreFromUniqueVBAIdentifier(sProject), GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuColorChart
        fOK = CompileDLL("ColorCharts" & sProject, "ColorCharts - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuTradePlan
        fOK = CompileDLL("TradePlans" & sProject, "TradePlans - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuSetup
        fOK = CompileDLL("Setups" & sProject, "Setups - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuDynamicTrend
        fOK = CompileDLL("DynamicTrends" & sProject, "DynamicTrends - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuDSSSignalRank
        fOK = CompileDLL("DSSSignalRanks" & sProject, "SignalRanks - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuDSSMarketFilter
        fOK = CompileDLL("DSSMarketFilters" & sProject, "MarketFilters - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuOptionTargets
        fOK = CompileDLL(sProject, sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuTradeScopes
        fOK = CompileDLL("TradeScopes" & sProject, "TradeScopes - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuAlerts
        fOK = CompileDLL("Alerts" & sProject, "Alerts - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuQuickIndicators
        fOK = CompileDLL("QuickIndicators" & sProject, "QuickIndicators - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuInternalIndicators
        fOK = CompileDLL("InternalIndicators" & sProject, "InternalIndicators - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuITS_Specific
        fOK = CompileDLL("ITS" & sProject, "ITS - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuStrategyWizard
        fOK = CompileDLL("StrategyWizard" & sProject, "StrategyWizard - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      ' Each first-level folder under \VBA that IsReservedDirectory doesn't claim is a custom
      ' project named after the folder. Quick and internal indicators follow, without partial
      ' compile and with no known modification date.
      Case enuVBACompileProject.enuAllCustom
        Dim asaDirectory() As String = Directory.GetDirectories(UserAppPath() & VBA_DIRECTORY)
        For nPathIdx = 0 To asaDirectory.Length - 1
          If Not IsReservedDirectory(asaDirectory(nPathIdx)) Then
            sProject = Path.GetFileNameWithoutExtension(asaDirectory(nPathIdx))

            fOK = fOK And CompileDLL(sProject, sProject, GetScriptFilesForProject(enuVBACompileProject.enuCustom, sProject), enuVBACompileProject.enuCustom, True, False, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
          End If
        Next
        fOK = fOK And CompileDLLs(enuVBACompileProject.enuQuickIndicators, String.Empty, bDebug, bStrict, False, Nothing, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

        fOK = fOK And CompileDLLs(enuVBACompileProject.enuInternalIndicators, String.Empty, bDebug, bStrict, False, Nothing, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuStrategies
        If Directory.Exists(UserAppPath() & "\VBA\Strategies") Then 'Check for Strategies directory
          Dim asaDirectory() As String = Directory.GetDirectories(UserAppPath() & "\VBA\Strategies")
          For nPathIdx = 0 To asaDirectory.Length - 1
            sProject = Path.GetFileNameWithoutExtension(asaDirectory(nPathIdx))

            fOK = fOK And CompileDLL("Strategies" & sProject, "Strategies - " & sProject, GetScriptFilesForProject(enuVBACompileProject.enuStrategy, sProject), enuVBACompileProject.enuStrategy, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
          Next
        End If
      Case enuVBACompileProject.enuLists
        If Directory.Exists(UserAppPath() & "\VBA\Lists") Then 'Check for Lists directory
          Dim asaDirectory() As String = Directory.GetDirectories(UserAppPath() & "\VBA\Lists")
          For nPathIdx = 0 To asaDirectory.Length - 1
            sProject = Path.GetFileNameWithoutExtension(asaDirectory(nPathIdx))
            fOK = fOK And CompileDLL(sProject, RestoreFromUniqueVBAIdentifier(sProject), GetScriptFilesForProject(enuVBACompileProject.enuList, sProject), enuVBACompileProject.enuList, True, True, bDebug, bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
          Next
        End If
      Case enuVBACompileProject.enuColorCharts
        If Directory.Exists(UserAppPath() & "\VBA\ColorCharts") Then
          Dim asaDirectory() As String = Directory.GetDirectories(UserAppPath() & "\VBA\ColorCharts")
          For nPathIdx = 0 To asaDirectory.Length - 1
            sProject = Path.GetFileNameWithoutExtension(asaDirectory(nPathIdx))
            fOK = fOK And CompileDLLs(enuVBACompileProject.enuColorChart, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
          Next
        End If
      Case enuVBACompileProject.enuTradePlans
        If Directory.Exists(UserAppPath() & "\VBA\TradePlans") Then
          Dim asaDirectory() As String = Directory.GetDirectories(UserAppPath() & "\VBA\TradePlans")
          For nPathIdx = 0 To asaDirectory.Length - 1
            sProject = Path.GetFileNameWithoutExtension(asaDirectory(nPathIdx))
            fOK = fOK And CompileDLLs(enuVBACompileProject.enuTradePlan, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
          Next
        End If
      Case enuVBACompileProject.enuSetups
        If Directory.Exists(UserAppPath() & "\VBA\Setups") Then
          Dim asaDirectory() As String = Directory.GetDirectories(UserAppPath() & "\VBA\Setups")
          For nPathIdx = 0 To asaDirectory.Length - 1
            sProject = Path.GetFileNameWithoutExtension(asaDirectory(nPathIdx))
            fOK = fOK And CompileDLLs(enuVBACompileProject.enuSetup, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
          Next
        End If
      Case enuVBACompileProject.enuITS
        If Directory.Exists(UserAppPath() & "\VBA\ITS") Then
          Dim asaDirectory() As String = Directory.GetDirectories(UserAppPath() & "\VBA\ITS")
          For nPathIdx = 0 To asaDirectory.Length - 1
            sProject = Path.GetFileNameWithoutExtension(asaDirectory(nPathIdx))
            fOK = fOK And CompileDLLs(enuVBACompileProject.enuITS_Specific, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
          Next
        End If
      ' Order matters here. The global project builds first and the custom projects second,
      ' because later kinds reference their DLLs only if those compilers report Compiled. Without
      ' bForce the changed-functions list is read again here. With bForce the caller's list is
      ' kept, which has no effect because CompileDLL rebuilds every project anyway.
      Case enuVBACompileProject.enuAll
        If Not bForce Then
          globalFunctionsChanged = GetFunctionsChangedSinceLastBuild(enuVBACompileProject.enuGlobal, CIDE.msGLOBAL)
        End If
        fOK = CompileDLLs(enuVBACompileProject.enuGlobal, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
              CompileDLLs(enuVBACompileProject.enuAllCustom, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
              CompileDLLs(enuVBACompileProject.enuStrategies, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
              CompileDLLs(enuVBACompileProject.enuColorCharts, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
              CompileDLLs(enuVBACompileProject.enuTradePlans, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
              CompileDLLs(enuVBACompileProject.enuSetups, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
              CompileDLLs(enuVBACompileProject.enuLists, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
              CompileDLLs(enuVBACompileProject.enuITS, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuGlobalAndCustom
        fOK = CompileDLLs(enuVBACompileProject.enuGlobal, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
              CompileDLLs(enuVBACompileProject.enuAllCustom, "", bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
      Case enuVBACompileProject.enuNone
        Return False
      Case Else
        Return False
    End Select

    Return fOK
  End Function

#Region "Check Up to date dll functions"

  ''' <summary>
  ''' Lists the script file names, without extension, written after the project's last successful
  ''' build, using the ticks in its Compiled key. A project never built has 0 there, so every script
  ''' is listed. IsOutdatedDLL searches dependent scripts for these names as plain text. A Compiled
  ''' value that isn't a whole number makes Long.Parse throw.
  ''' </summary>
  Private Function GetFunctionsChangedSinceLastBuild(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String) As List(Of String)
    Dim lstFunctionChanged As New List(Of String)
    Dim asPaths As String() = GetScriptFilesForProject(nCompileType, sProject)
    Dim lLastCompileTicks As Long = Long.Parse(CIni.LoadStringFromIni(msStatsFile, MakeValidINISection(sProject), "Compiled", "0"))

    For Each sPath As String In asPaths
      If lLastCompileTicks = 0 OrElse File.GetLastWriteTime(sPath).Ticks > lLastCompileTicks Then
        lstFunctionChanged.Add(Path.GetFileNameWithoutExtension(sPath))
      End If
    Next

    Return lstFunctionChanged
  End Function

  ''' <summary>
  ''' Builds one project into a new numbered DLL in the temp folder, or reuses the saved one. The
  ''' project's compiler is created or reused and registered before anything else, so even a project
  ''' without scripts has an entry for later lookups. It returns True for a build, a reuse or an
  ''' empty project. On a failed parse or compile it reloads the last good DLL if it can, clears the
  ''' project's stats if it can't, and returns False.
  ''' </summary>
  Private Function CompileDLL(ByVal sProjectName As String, _
                              ByVal sProjectDisplayName As String, _
                              ByVal asPaths() As String, _
                              ByVal nCompileType As enuVBACompileProject, _
                              ByVal bLinkToGlobal As Boolean, _
                              ByVal bLinkToCustomProjects As Boolean, _
                              ByVal bDebug As Boolean, _
                              ByVal bStrict As Boolean, _
                              ByVal bAllowPartialCompile As Boolean, _
                              ByVal bDislayNoFilesMessage As Boolean, _
                              ByVal dKnownModified As Date, _
                              ByVal globalFunctionsChanged As List(Of String), _
                              ByVal bForce As Boolean, _
                              ByRef bReCompiled As Boolean, _
                              ByRef sErrorLog As String) As Boolean
    ' These are the base references and imports that every script project gets; the global DLL,
    ' the SDK wrapper and custom project DLLs are appended below. Both lists are comma-separated.
    Dim sAssemblyReferences As String = "Microsoft.VisualBasic.dll,System.dll,System.Data.dll,System.Drawing.dll,System.Windows.Forms.dll,System.XML.dll,CallaRo.dll,VelsaNor.dll"
    Dim sReferences As String = String.Empty
    Dim sImports As String = "Microsoft.VisualBasic,System,System.Collections,System.Data,System.Diagnostics,System.Drawing,System.Windows.Forms,System.Drawing.Color,CallaRo,VelsaNor,VelsaNor.Signal"

    Dim oVBCompiler As CVBCompiler
    Dim sVBOut, sSafeName, sSavedDll, sOutTempDlls As String
    Dim sParsedPath() As String
    Dim nNumPath As Integer
    Dim sError, sParseError As String
    Dim fParseError As Boolean
    Dim nHashcode As Integer
    Dim lLastModified As Long
    Dim sVersion As String
    Dim oAllCompileTimer As Stopwatch = Stopwatch.StartNew()
    Dim oSetupTimer As Stopwatch = Stopwatch.StartNew()

    ' Determine new DLL name (temp folder)

    sOutTempDlls = UserAppPath() & "\VBA\Temp"

    ' Each call yields a new numbered path, such as ...\Temp\tmpVBAX_SetupsP_8.dll for setup
    ' project P and app name X. sSafeName receives the root without spaces, which keys the
    ' compiler.
    sVBOut = VBATempFileName(sOutTempDlls, PREFIX & AppName() & "_" & sProjectName, ".dll", sSafeName)

    ' Create VBCompiler for this project
    If mcolVBCompilers.ContainsKey(CVBCompiler.SafeNameSpaceName(AppName() & "_" & sSafeName)) Then
      oVBCompiler = CType(mcolVBCompilers.Item(CVBCompiler.SafeNameSpaceName(AppName() & "_" & sSafeName)), CVBCompiler)
    Else
      oVBCompiler = New CVBCompiler(AppName() & "_" & sSafeName, nCompileType)
    End If
    ' Assigning through Item adds or replaces, so a repeated call for the same project leaves one
    ' entry.
    mcolVBCompilers.Item(oVBCompiler.NameSpaceName) = oVBCompiler

    ' Check to see if there are scripts to compile
    If asPaths.Length <= 0 Then
      If bDislayNoFilesMessage Then

      End If

      ' An empty project returns True without touching its stats, so any DLL recorded for it
      ' earlier stays recorded.
      Return True
    End If

    TraceVerbose("CIDE.CompileDLL: Setting up a compiler for " & nCompileType & " took: " & oSetupTimer.ElapsedMilliseconds & " ms")

    If Not Directory.Exists(UserAppPath() & "\VBA\Temp") Then Directory.CreateDirectory(UserAppPath() & "\VBA\Temp")

    ' And, unlike AndAlso, evaluates both sides, so IsOutdatedDLL always runs. It fills in the
    ' newest source time, path hash and version that SetCompiledStats records, forced builds
    ' included. When the saved DLL is current but can't be loaded, the code falls through and
    ' rebuilds.
    If Not IsOutdatedDLL(nCompileType, sProjectName, bLinkToGlobal, True, asPaths, dKnownModified.Ticks, globalFunctionsChanged, sSavedDll, lLastModified, nHashcode, sVersion) And Not bForce Then
      If LoadLastGoodProjectDll(sProjectName, nCompileType, oVBCompiler) Then
        Return True
      End If
    Else
      Log("Compiling " & sProjectName & ": " & If(bForce, "Forced, ", "Outdated dll"))
    End If

    oSetupTimer.Restart()

    ' Set before parsing, so it reads True even when the rebuild then fails.
    bReCompiled = True
    goProcess.ProcessMajor = modLocalize.TL("Parsing: %1", sProjectDisplayName)
    ' Parses every script into the temp folder; nNumPath counts the scripts that parsed cleanly,
    ' and sParsedPath holds their paths.
    ParseDLL(bLinkToCustomProjects, asPaths, sParsedPath, nNumPath, sErrorLog, fParseError)

    TraceVerbose("CIDE.CompileDLL: ParseDLL for " & nCompileType & " took: " & oSetupTimer.ElapsedMilliseconds & " ms")

    ' Compile the VBA to VB.Net
    If Not fParseError Or (bAllowPartialCompile AndAlso nNumPath > 0) Then
      ' Reached when every script parsed, or, with partial compile allowed, when at least one did;
      ' scripts that failed to parse are left out of the DLL.
      oSetupTimer.Restart()

      goProcess.ProcessMajor = modLocalize.TL("Compiling: %1", sProjectDisplayName)

      ' List of referenced assemblies

      Dim asPathDir() As String = {AppPath() & "\Dlls", UserAppPath() & "\VBA\Temp"}

      ' The search folders are the program's Dlls folder and the temp folder, plus the SDK
      ' wrapper's folder when it is built. A compiler must exist under the global key or Item
      ' throws KeyNotFoundException; CompileDLL registers the global one even when there are no
      ' global scripts. The global DLL is referenced only when it built and sits in the same
      ' folder as this output.
      If bLinkToGlobal Then
        Dim oVBGlobal As CVBCompiler = CType(mcolVBCompilers.Item(ScriptNameFix(AppName() & "_tmpVBA" & AppName() & "_Global")), CVBCompiler)

        If oVBGlobal.Compiled Then
          If String.Compare(Path.GetDirectoryName(sVBOut), Path.GetDirectoryName(oVBGlobal.DLLPath), True) = 0 Then
            sAssemblyReferences += "," & Path.GetFileName(oVBGlobal.DLLPath) & ""
            sReferences += Path.GetFileName(oVBGlobal.DLLPath) & ","

            sImports += "," & oVBGlobal.NameSpaceName
          End If
        End If
      End If

      If modSDKWrapper.SDKCompiled Then
        ' Grows the array by one, since ReDim takes the old length as the new upper bound: two
        ' folders become three, and the last slot takes the SDK folder.
        ReDim Preserve asPathDir(asPathDir.Length)

        asPathDir(asPathDir.Length - 1) = Path.GetDirectoryName(modSDKWrapper.OutPutDllPath)

        If String.Compare(Path.GetDirectoryName(sVBOut), Path.GetDirectoryName(modSDKWrapper.OutPutDllPath), True) = 0 Then
          sAssemblyReferences += "," & Path.GetFileName(modSDKWrapper.OutPutDllPath) & ""
          sReferences += Path.GetFileName(modSDKWrapper.OutPutDllPath) & ","
          sImports += ",SDKWrapper"
        End If
      End If

      ' With custom linking, every compiled custom project whose DLL sits in the output folder is
      ' referenced and imported, in compiler key order.
      If bLinkToCustomProjects Then
        For Each oCompiler As CVBCompiler In Me.mcolVBCompilers.Values
          If oCompiler.Compiled AndAlso oCompiler.CompileType = enuVBACompileProject.enuCustom Then
            If String.Compare(Path.GetDirectoryName(sVBOut), Path.GetDirectoryName(oCompiler.DLLPath), True) = 0 Then
              sAssemblyReferences += "," & Path.GetFileName(oCompiler.DLLPath) & ""
              sReferences += Path.GetFileName(oCompiler.DLLPath) & ","

              sImports += "," & oCompiler.NameSpaceName
            End If
          End If
        Next
      End If

      If oVBCompiler.Compile(True, sParsedPath, bDebug, bStrict, sAssemblyReferences, sImports, asPathDir, sVBOut, sError, sParseError, moHashNameLineTable) Then
        ' Drops the trailing comma, so "a.dll,b.dll," becomes "a.dll,b.dll", which is the form
        ' LoadLastGoodProjectDll splits on commas.
        If sReferences <> String.Empty Then sReferences = sReferences.Substring(0, sReferences.Length - 1)

        ' Records the new build: the time now, the user-modified ticks, and the newest source
        ' time, path hash and version from IsOutdatedDLL. SetCompiledStats also copies the current
        ' global and SDK stamps that later outdated checks compare against.
        SetCompiledStats(sProjectName, sVBOut, sReferences, Now, dKnownModified.Ticks, lLastModified, nHashcode, sVersion)

        TraceVerbose(modLocalize.TL("Build (%1): succeeded, took %2 ms", sProjectDisplayName, oAllCompileTimer.ElapsedMilliseconds))

        If Not mcolCompiledDlls.Contains(sVBOut) Then
          mcolCompiledDlls.Add(sVBOut)
        End If

        sErrorLog += sParseError
        goProcess.ProcessMajor = ""

        TraceVerbose("CIDE.CompileDLL: Actual compile, link etc for " & nCompileType & " took: " & oSetupTimer.ElapsedMilliseconds & " ms")

        Return True
      Else
        ' Reset to old stats
        If Not LoadLastGoodProjectDll(sProjectName, nCompileType, oVBCompiler) Then
          ' Reached when the previous DLL can't be reloaded either. Emptying the project's section
          ' means the next IsOutdatedDLL finds no version or DLL and reports the project outdated.
          ResetCompiledStats(sProjectName)
        End If

        sErrorLog += sParseError
      End If
    Else
      ' Reset to old stats
      If Not LoadLastGoodProjectDll(sProjectName, nCompileType, oVBCompiler) Then
        ResetCompiledStats(sProjectName)
      End If

      sErrorLog += sParseError
    End If

    ' Falls out with the function's default result, False.
    goProcess.ProcessMajor = ""
  End Function

  ''' <summary>
  ''' Tells whether a project needs a build without building it, deriving the stats name the same
  ''' way CompileDLL does. When the project is current, its saved DLL is loaded as a side effect,
  ''' and a compiler is registered for it if needed. The result is True when the project is outdated
  ''' or when that load fails.
  ''' </summary>
  Public Function MustCompileProject(ByVal sProjectName As String, ByVal nCompileType As enuVBACompileProject, ByVal bLinkToGlobal As Boolean, ByVal dKnownModified As Date, ByVal globalFunctionsChanged As List(Of String)) As Boolean
    Dim asPath() As String = GetScriptFilesForProject(nCompileType, sProjectName)
    Dim sVBProjectName As String = MakeVBAProject(nCompileType, sProjectName)

    Dim sLastGoodDll As String
    Dim nLastGoodHash As Integer
    Dim lLastGoppdModified As Long
    Dim sLastGoodVersion As String

    If IsOutdatedDLL(nCompileType, sVBProjectName, bLinkToGlobal, True, asPath, dKnownModified.Ticks, globalFunctionsChanged, sLastGoodDll, lLastGoppdModified, nLastGoodHash, sLastGoodVersion) Then
      Return True
    Else
      Dim sOutTempDlls As String = UserAppPath() & "\VBA\Temp"
      Dim sSafeName As String = ""
      Dim sVBOut As String = VBATempFileName(sOutTempDlls, PREFIX & AppName() & "_" & sVBProjectName, ".dll", sSafeName)

      Dim oVBCompiler As CVBCompiler

      ' Create VBCompiler for this project
      If mcolVBCompilers.ContainsKey(CVBCompiler.SafeNameSpaceName(AppName() & "_" & sSafeName)) Then
        oVBCompiler = CType(mcolVBCompilers.Item(CVBCompiler.SafeNameSpaceName(AppName() & "_" & sSafeName)), CVBCompiler)
      Else
        oVBCompiler = New CVBCompiler(AppName() & "_" & sSafeName, nCompileType)
        mcolVBCompilers.Add(oVBCompiler.NameSpaceName, oVBCompiler)
      End If

      If Not LoadLastGoodProjectDll(sVBProjectName, nCompileType, oVBCompiler) Then
        Return True
      Else
        Return False
      End If
    End If
  End Function

  ''' <summary>
  ''' Gives the stats-section and DLL name for a kind and project, matching the names CompileDLLs
  ''' passes to CompileDLL; plural kinds map like their singular ones. For example, enuSetups with
  ''' "P" gives "SetupsP". Custom, list and option-target projects, and unlisted kinds, keep the
  ''' project name unchanged.
  ''' </summary>
  Private Shared Function MakeVBAProject(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String) As String
    Select Case nCompileType
      Case enuVBACompileProject.enuGlobal
        Return CIDE.msGLOBAL
      Case enuVBACompileProject.enuOmni_Online
        Return "TorbeTo"
      Case enuVBACompileProject.enuCustom
        Return sProject
      Case enuVBACompileProject.enuStrategies, enuVBACompileProject.enuStrategy
        Return "Strategies" & sProject
      Case enuVBACompileProject.enuLists, enuVBACompileProject.enuList
        Return sProject
      Case enuVBACompileProject.enuColorCharts, enuVBACompileProject.enuColorChart
        Return "ColorCharts" & sProject
      Case enuVBACompileProject.enuTradePlans, enuVBACompileProject.enuTradePlan
        Return "TradePlans" & sProject
      Case enuVBACompileProject.enuSetups, enuVBACompileProject.enuSetup
        Return "Setups" & sProject
      Case enuVBACompileProject.enuDynamicTrend
        Return "DynamicTrends" & sProject
      Case enuVBACompileProject.enuDSSSignalRank
        Return "DSSSignalRanks" & sProject
      Case enuVBACompileProject.enuDSSMarketFilter
        Return "DSSMarketFilters" & sProject
      Case enuVBACompileProject.enuOptionTargets
        Return sProject
      Case enuVBACompileProject.enuTradeScopes
        Return "TradeScopes" & sProject
      Case enuVBACompileProject.enuAlerts
        Return "Alerts" & sProject
      Case enuVBACompileProject.enuQuickIndicators
        Return "QuickIndicators" & sProject
      Case enuVBACompileProject.enuInternalIndicators
        Return "InternalIndicators" & sProject
      Case enuVBACompileProject.enuITS, enuVBACompileProject.enuITS_Specific
        Return "ITS" & sProject
      Case enuVBACompileProject.enuStrategyWizard
        Return "StrategyWizard" & sProject
      Case Else
        Return sProject
    End Select
  End Function

  ''' <summary>
  ''' Reloads the DLL that the stats file records for the project, after loading the reference DLLs
  ''' it was built against. It returns False when no DLL is recorded, the file is gone, a needed
  ''' reference is missing from the temp folder, or the compiler can't load the DLL.
  ''' </summary>
  Private Function LoadLastGoodProjectDll(ByVal sProjectName As String, ByVal nCompileType As enuVBACompileProject, ByVal oVBCompiler As CVBCompiler) As Boolean
    Dim sDll As String = CIni.LoadStringFromIni(msStatsFile, MakeValidINISection(sProjectName), "Dll", String.Empty)
    ' An empty References value splits into one empty string, which the check below treats as no
    ' references.
    Dim asReferences As String() = CIni.LoadStringFromIni(msStatsFile, MakeValidINISection(sProjectName), "References", String.Empty).Split(",".ToCharArray())
    Dim sName As String
    Dim assReference As Assembly
    Dim fReferencedByOtherScript As Boolean
    Dim dbg As Stopwatch = Stopwatch.StartNew()

    If sDll = String.Empty OrElse Not File.Exists(sDll) Then
      Return False
    Else

      If asReferences.Length > 0 AndAlso asReferences(0) <> String.Empty Then
        For Each sAsm As String In asReferences
          ' A reference is skipped when it was already loaded this session, or when it is the DLL
          ' of a registered compiler or in use by one.
          If mcolLoadedReferences.Contains(sAsm) Then
            Continue For
          End If

          fReferencedByOtherScript = False
          For Each oVB As CVBCompiler In mcolVBCompilers.Values
            If oVB.DLLInUse(sAsm) OrElse String.Compare(Path.GetFileName(oVB.DLLPath), sAsm, True) = 0 Then
              fReferencedByOtherScript = True
              Exit For
            End If
          Next
          If fReferencedByOtherScript Then
            Continue For
          End If

          sName = UserAppPath() & "\VBA\Temp\" & sAsm
          If Not File.Exists(sName) Then
            Return False
          Else
            Try
              ' A file that fails to load is logged and deleted and the loop goes on; the project
              ' DLL is still tried below.
              assReference = Assembly.LoadFile(sName)
              mcolLoadedReferences.Add(sAsm)
            Catch e As Exception
              LogError(e, Err.Number, "Failed to load the assembly " & sName & ": " & Err.Description, True)
              Try
                File.Delete(sName)
              Catch e2 As Exception
                LogError(e2, Err.Number, "Failed to delete the assembly " & sName & ": " & Err.Description, True)
              End Try
            End Try
          End If
        Next
      End If

      ' The first successful load of a project in a session deletes its other numbered builds in
      ' the temp folder and keeps this one. Global and custom projects are never pruned here, and
      ' the project is marked either way, so this happens only once.
      If oVBCompiler.LoadAssembly(sDll) Then
        If Not mcolProjectsCleanup.Contains(sProjectName) Then
          If nCompileType <> enuVBACompileProject.enuGlobal AndAlso nCompileType <> enuVBACompileProject.enuCustom Then
            DeleteFilesExcept(UserAppPath() & "\VBA\Temp", VBATempFileNameRoot(PREFIX & AppName() & "_" & sProjectName), sDll)
          End If

          mcolProjectsCleanup.Add(sProjectName)
        End If

        Return True
      Else
        Log("Can't load last good dll for " & sProjectName)
        Return False
      End If
    End If
  End Function

#Region "Cleanup Functions"
  ''' <summary>
  ''' Each call gives CleanupTempProjectFiles a source folder and extension. It removes the script
  ''' projects of that kind whose source file no longer exists, together with their temp DLLs and
  ''' the temp scripts whose names carry the listed markers.
  ''' </summary>
  Private Sub CleanupUnusedScripts()
    ' Clean up old strategy scripts
    CleanupTempProjectFiles(enuVBACompileProject.enuStrategies, UserAppPath() & VBA_STRATEGIES, New List(Of String)(New String() {"_Filter_", "_GA_Signals", "_NN_Score", "_Consensus"}), ".ots")

    ' Clean up old Adaptive Trend Modeling scripts
    CleanupTempProjectFiles(enuVBACompileProject.enuITS, UserAppPath() & "\ATM", New List(Of String)(New String() {""}), ".its.txt")

    ' Clean up the old setup scripts
    CleanupTempProjectFiles(enuVBACompileProject.enuSetups, UserAppPath() & VBA_SETUPS, New List(Of String)(New String() {"_Column_"}), ".ez.txt")

    ' Clean up old technical formula scriptts
    CleanupTempProjectFiles(enuVBACompileProject.enuColorCharts, UserAppPath() & "\ChartTemplates", New List(Of String)(New String() {""}), ".otd")
  End Sub

  ''' <summary>
  ''' Deletes numbered DLLs in the temp folder that no stats section names. Every section's
  ''' references and its own DLL file name form the set to keep. Each kept name, cut at its last
  ''' underscore, gives a root, and any root*.dll not in the set is deleted. For example, a kept
  ''' tmpVBAX_Global_5.dll gives the root tmpVBAX_Global, so tmpVBAX_Global_3.dll goes.
  ''' </summary>
  Private Sub CleanupUnusedGlobalReferences()
    Dim lstSections As List(Of String) = CIni.LoadSectionNamesFromIni(msStatsFile)
    Dim hsUsedDlls As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Dim hsUsedDllNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Dim sValue As String
    Dim asRefs() As String
    Dim nLastUnderscore As Integer
    Dim asdllFiles() As String
    Dim f_sTempPath As String
    Dim f_sDllName As String
    Dim sRefValue As String

    For Each sSection As String In lstSections
      asRefs = CIni.LoadStringFromIni(msStatsFile, sSection, "References", String.Empty).Split(",".ToCharArray())

      If asRefs.Length = 0 OrElse asRefs(0) = String.Empty Then
        ' ReDim to -1 gives an empty array, so a section without references contributes only its
        ' DLL.
        ReDim asRefs(-1)
      End If

      ' Special Case: Needs to add the dll path too (only for Global)
      sValue = CIni.LoadStringFromIni(msStatsFile, sSection, "Dll", String.Empty)
      If sValue <> String.Empty Then
        ' Grows the array by one slot, which takes the section's own DLL file name.
        ReDim Preserve asRefs(asRefs.Length)
        asRefs(asRefs.Length - 1) = Path.GetFileName(sValue)
      End If

      If asRefs.Length = 0 Then
        Continue For
      End If

      For Each sRef As String In asRefs
        If Not hsUsedDlls.Contains(sRef) Then
          hsUsedDlls.Add(sRef)
        End If
        nLastUnderscore = sRef.LastIndexOf("_")
        ' A name with no underscore, or one only at index 0, gives no root and so never causes
        ' deletions.
        If nLastUnderscore > 0 Then
          sRefValue = sRef.Substring(0, nLastUnderscore)
          If Not hsUsedDllNames.Contains(sRefValue) Then
            hsUsedDllNames.Add(sRefValue)
          End If
        End If
      Next
    Next
    ' Cleanup not referenced
    f_sTempPath = UserAppPath() & "\VBA\Temp\"
    For Each sRef As String In hsUsedDllNames
      ' Directory.GetFiles throws if the temp folder is missing; the constructor creates it.
      asdllFiles = Directory.GetFiles(f_sTempPath, sRef & "*.dll")
      For Each sDll As String In asdllFiles
        f_sDllName = Path.GetFileName(sDll)
        If hsUsedDlls.Contains(f_sDllName) Then Continue For
        Try
          File.Delete(sDll)
        Catch e As Exception
          Log("CleanupUnusedReferences: Failed to delete " & sDll)
        End Try
      Next
    Next
  End Sub

  ''' <summary>
  ''' Decides whether a project's saved DLL can be reused, returning True at the first reason to
  ''' rebuild. The checks, in order, are: a different program version, no saved DLL file, a DLL
  ''' named for another app, a DLL older than the newest script, a changed global project for linked
  ''' projects, and a changed SDK wrapper. Last come the newest-source time, user-modified time and
  ''' path hash. The ByRef outputs are set before any check, so callers always get them.
  ''' </summary>
  Friend Shared Function IsOutdatedDLL(ByVal nProject As enuVBACompileProject, _
                                       ByVal sProjectName As String, _
                                       ByVal bLinkToGlobal As Boolean, _
                                       ByVal bLinkToSDK As Boolean, _
                                       ByVal asPaths() As String, _
                                       ByVal lLastUserModified As Long, _
                                       ByVal globalFunctionsChanged As List(Of String), _
                                       ByRef sSavedDll As String, _
                                       ByRef lNewModified As Long, _
                                       ByRef nNewHash As Integer, _
                                       ByRef sNewVersion As String) As Boolean
    ' If any of the source files are newer than the DLL

    Dim lastGoodHash As Integer
    Dim lLastUserSourceModified As Long
    Dim nGlobalHash, nLastGoodGlobalHash As Integer
    Dim nSDKHash, nLastGoodSdkHash As Integer
    Dim lSavedModified, lLastGoodModified As Long
    Dim lGlobalModified, lLastGoodGlobalModified As Long
    Dim lSDKModified, lLastGoodSdkModified As Long
    Dim asCopy() As String
    Dim nIdx As Integer
    Dim sLastGoodUserVersion As String
    Dim sProjetctSection As String = MakeValidINISection(sProjectName)

    sSavedDll = CIni.LoadStringFromIni(msStatsFile, sProjetctSection, "Dll", "")

    sNewVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    lNewModified = modAppUtils.GetLastModifiedDate(asPaths).Ticks

    ' The path list is upper-cased and sorted before hashing, so order and letter case don't
    ' change the hash but adding, removing or renaming a script does. {"c:\b.txt", "C:\A.txt"} and
    ' {"C:\A.TXT", "C:\B.TXT"} hash alike.
    ReDim asCopy(asPaths.Length - 1)
    asPaths.CopyTo(asCopy, 0)
    For nIdx = 0 To asCopy.Length - 1
      asCopy(nIdx) = asCopy(nIdx).ToUpper
    Next
    Array.Sort(asCopy)
    nNewHash = modAppUtils.CalculateHash(asCopy)

    lLastUserSourceModified = ParseLong(CIni.LoadStringFromIni(msStatsFile, sProjetctSection, "LastUserModified", "0"))
    lLastGoodModified = ParseLong(CIni.LoadStringFromIni(msStatsFile, sProjetctSection, "Modified", "0"))
    lastGoodHash = ParseInteger(CIni.LoadStringFromIni(msStatsFile, sProjetctSection, "Hash", "0"))
    sLastGoodUserVersion = CIni.LoadStringFromIni(msStatsFile, sProjetctSection, "Version", "")
    If sNewVersion <> sLastGoodUserVersion Then
      Return True
    End If

    If Not File.Exists(sSavedDll) Then
      Return True
    End If

    ' A project's DLL that another program built in this user folder (tmpVBA<its name>_...) holds its
    ' modules under that program's namespace, where this one finds none of them
    If sProjectName <> modSDKWrapper.SDK_NAMESPACE AndAlso Not Path.GetFileName(sSavedDll).StartsWith(PREFIX & AppName() & "_", StringComparison.OrdinalIgnoreCase) Then
      Return True
    End If

    lSavedModified = File.GetLastWriteTime(sSavedDll).Ticks

    If lSavedModified < lNewModified Then
      ' Saved DLL is older than the source
      Return True
    End If

    If bLinkToGlobal Then
      ' With no list (Nothing), the global project's Modified and Hash must equal the copies
      ' stored in this section at its last build. With a list, the project rebuilds if any changed
      ' global script name appears in its script text as a case-insensitive substring, so Avg also
      ' matches AvgFast. An empty list passes.
      If globalFunctionsChanged Is Nothing Then
        lLastGoodGlobalModified = ParseLong(CIni.LoadStringFromIni(msStatsFile, CIDE.msGLOBAL, "Modified", "0"))
        lGlobalModified = ParseLong(CIni.LoadStringFromIni(msStatsFile, sProjetctSection, "GlobalModified", "0"))
        If lLastGoodGlobalModified <> lGlobalModified Then
          ' Global DLL is different than the one linked to
          Return True
        Else
          nGlobalHash = ParseInteger(CIni.LoadStringFromIni(msStatsFile, CIDE.msGLOBAL, "Hash", "0"))
          nLastGoodGlobalHash = ParseInteger(CIni.LoadStringFromIni(msStatsFile, sProjetctSection, "GlobalHash", "0"))
          If nGlobalHash <> nLastGoodGlobalHash Then
            Return True
          End If
        End If
      ElseIf globalFunctionsChanged.Count <> 0 Then
        Dim bFoundFunction As Boolean = False
        Dim sScriptContent As String
        For Each sPath As String In asPaths
          sScriptContent = File.ReadAllText(sPath)
          For Each sGlobalFunction As String In globalFunctionsChanged
            If sScriptContent.IndexOf(sGlobalFunction, StringComparison.OrdinalIgnoreCase) >= 0 Then
              bFoundFunction = True

              Exit For
            End If
          Next

          If bFoundFunction Then Exit For
        Next

        If bFoundFunction Then Return True
      End If
    End If

    ' CompileDLL and MustCompileProject pass True, so the SDK wrapper's Modified and Hash are
    ' compared with the copies stored at the project's last build.
    If bLinkToSDK Then
      lLastGoodSdkModified = ParseLong(CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Modified", "0"))
      lSDKModified = ParseLong(CIni.LoadStringFromIni(msStatsFile, sProjetctSection, "SDKModified", "0"))
      If lLastGoodSdkModified <> lSDKModified Then
        ' SDK DLL is different than the one linked to
        Return True
      Else
        nLastGoodSdkHash = ParseInteger(CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Hash", "0"))
        nSDKHash = ParseInteger(CIni.LoadStringFromIni(msStatsFile, sProjetctSection, "SDKHash", "0"))
        If nLastGoodSdkHash <> nSDKHash Then
          Return True
        End If
      End If
    End If

    ' The final test: the newest source time must equal the recorded Modified, the user-modified
    ' ticks must be 0 or equal the recorded value, and the path hash must match. Deleting a script
    ' that wasn't the newest leaves the time alone but changes the hash, so the project still
    ' rebuilds.
    If Not (lNewModified = lLastGoodModified AndAlso _
        (lLastUserModified = 0 OrElse lLastUserModified = lLastUserSourceModified)) OrElse _
        (nNewHash <> lastGoodHash) Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Writes a project's stats section after a good build. The global and SDK stamps are copied from
  ''' their own sections even into projects that link to neither, which gives IsOutdatedDLL its
  ''' baseline. LastUserModified is written only when the newest-source time is non-zero; otherwise
  ''' the earlier value stays.
  ''' </summary>
  Friend Shared Sub SetCompiledStats(ByVal sProjectName As String, ByVal sDll As String, ByVal sReferences As String, ByVal dLastCompiled As Date, ByVal lLastUserModified As Long, ByVal lLastModified As Long, ByVal nHashcode As Integer, ByVal sVersion As String)
    Dim lLastGoodModified As String
    Dim sProjetctSection As String = MakeValidINISection(sProjectName)

    CIni.SaveStringToIni(msStatsFile, sProjetctSection, "Compiled", dLastCompiled.Ticks.ToString)
    If lLastModified <> 0 Then CIni.SaveStringToIni(msStatsFile, sProjetctSection, "LastUserModified", lLastUserModified.ToString)
    CIni.SaveStringToIni(msStatsFile, sProjetctSection, "Modified", lLastModified.ToString)
    CIni.SaveStringToIni(msStatsFile, sProjetctSection, "Hash", nHashcode.ToString)
    CIni.SaveStringToIni(msStatsFile, sProjetctSection, "Dll", sDll)
    CIni.SaveStringToIni(msStatsFile, sProjetctSection, "References", sReferences)
    CIni.SaveStringToIni(msStatsFile, sProjetctSection, "Version", sVersion)

    ' Update dll references values even if it doesn't need to be linked to (new feature to link to other scripts
    lLastGoodModified = CIni.LoadStringFromIni(msStatsFile, CIDE.msGLOBAL, "Modified", "0")
    ' For the global project the section read is its own, so its GlobalModified equals the
    ' Modified just saved.
    CIni.SaveStringToIni(msStatsFile, sProjetctSection, "GlobalModified", lLastGoodModified)

    lLastGoodModified = CIni.LoadStringFromIni(msStatsFile, CIDE.msGLOBAL, "Hash", "0")
    CIni.SaveStringToIni(msStatsFile, sProjetctSection, "GlobalHash", lLastGoodModified)

    lLastGoodModified = CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Modified", "0")
    CIni.SaveStringToIni(msStatsFile, sProjetctSection, "SDKModified", lLastGoodModified)

    lLastGoodModified = CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Hash", "0")
    CIni.SaveStringToIni(msStatsFile, sProjetctSection, "SDKHash", lLastGoodModified)
  End Sub

  ''' <summary>
  ''' Saves empty content for the project's section, after which IsOutdatedDLL finds no matching
  ''' version or saved DLL.
  ''' </summary>
  Friend Shared Sub ResetCompiledStats(ByVal sProjectName As String)
    CIni.SaveSectionToIni(MakeValidINISection(sProjectName), "", msStatsFile)
  End Sub

  ''' <summary>
  ''' Compares the running assembly's version with the one stored under _General_; a missing value
  ''' counts as changed.
  ''' </summary>
  Friend Shared Function VersionChanged() As Boolean
    Dim sLastGoodUserVersion As String
    Dim sNewVersion As String

    sLastGoodUserVersion = CIni.LoadStringFromIni(msStatsFile, "_General_", "Version", "")
    sNewVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    Return (sNewVersion <> sLastGoodUserVersion)
  End Function

  Friend Shared Sub UpdateVersion()
    CIni.SaveStringToIni(msStatsFile, "_General_", "Version", System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString)
  End Sub

  ''' <summary>
  ''' INI section names sit in brackets, so brackets in a project name are swapped: "A[1]" becomes
  ''' "A&lt;1&gt;".
  ''' </summary>
  Private Shared Function MakeValidINISection(ByVal sSection As String) As String
    Return sSection.Replace("[", "<").Replace("]", ">")
  End Function

  Public Shared Function GetUserProjects() As List(Of String)
    Return GetUserProjects(UserAppPath() & VBA_DIRECTORY)
  End Function

  ''' <summary>
  ''' Lists the first-level folders under sPath that IsReservedDirectory doesn't claim. The
  ''' extension is stripped from each folder name, so a folder named My.Proj is listed as My.
  ''' </summary>
  Public Shared Function GetUserProjects(ByVal sPath As String) As List(Of String)
    Dim lstProject As New List(Of String)
    Dim asaDirectory() As String
    Dim nItems As Integer

    asaDirectory = Directory.GetDirectories(sPath)
    For nItems = 0 To asaDirectory.Length - 1
      If Not IsReservedDirectory(sPath, asaDirectory(nItems)) Then
        lstProject.Add(Path.GetFileNameWithoutExtension(asaDirectory(nItems)))
      End If
    Next

    Return lstProject
  End Function
#End Region

  ''' <summary>
  ''' Parses each script of a project into the temp folder under its own file name. asParsedPaths
  ''' returns, in their original order, only the scripts that parsed cleanly. A failed script still
  ''' has its generated text saved and its line map stored, but it is left out of the list and its
  ''' errors go into sErrorLog with its file name. bHasAnyFailure is only ever set, never cleared,
  ''' so the caller must pass False.
  ''' </summary>
  Private Sub ParseDLL(ByVal bLinkToCustom As Boolean, ByVal asPaths() As String, ByRef asParsedPaths() As String, ByRef nParsedPathCount As Integer, ByRef sErrorLog As String, ByRef bHasAnyFailure As Boolean)
    Dim colLineNumbers As SortedList(Of Integer, Integer)
    Dim sFullScript, sScriptPath, sFileName, sCode As String, sParseError As String, nIdx As Integer

    Dim fParseError As Boolean
    Dim sExcludePath As String = vbNullString

    ' Sized for every script and cut to nParsedPathCount at the end; if nothing parsed, ReDim to
    ' -1 leaves an empty array.
    ReDim asParsedPaths(asPaths.Length - 1)

    For nIdx = 0 To asPaths.Length - 1
      ' Get the source code
      sFullScript = CFile.Load(asPaths(nIdx))

      sFileName = Path.GetFileName(asPaths(nIdx))

      ' Scripts whose names fail IsValidFileName are skipped and listed together in one message
      ' box at the end. ParseScript receives this object's methods as callbacks for names,
      ' argument types, constants and keywords.
      If IsValidFileName(Path.GetFileNameWithoutExtension(asPaths(nIdx))) Then
        ' Parse the source code
        fParseError = fParseError Or Not ParseScript(sFullScript, asPaths(nIdx), sCode, bLinkToCustom, sParseError, colLineNumbers, AddressOf Editor.TextEditorControl.GetOtherName, AddressOf GetArgType, AddressOf GetVBAArgType, AddressOf IsNETConstant, AddressOf Editor.TextEditorControl.IsValidDotNetKeyWord, AddressOf IsOmniLanguageKeyword)

        ' Save to temp file
        sScriptPath = UserAppPath() & "\VBA\Temp\" & sFileName
        CFile.Save(sScriptPath, sCode)

        ' Keyed by file name alone, so two projects with a script of the same name share one entry
        ' and the latest parse wins.
        If moHashNameLineTable.ContainsKey(sFileName) Then
          moHashNameLineTable.Item(sFileName) = colLineNumbers
        Else
          moHashNameLineTable.Add(sFileName, colLineNumbers)
        End If

        If fParseError Then
          sErrorLog += FormParsingErrors(sParseError, sFileName)
          ' Reset so that the next file's result is its own.
          fParseError = False
          bHasAnyFailure = True
        Else
          asParsedPaths(nParsedPathCount) = sScriptPath
          nParsedPathCount += 1
        End If
      Else
        sExcludePath += sFileName + "; "
        Log(asPaths(nIdx) & " is invalid script file name, so it is not compiled")
      End If
    Next

    ' The text "a.txt; b.txt; " loses its last two characters and becomes "a.txt; b.txt".
    If Not sExcludePath Is Nothing AndAlso sExcludePath.Length > 2 Then
      sExcludePath = sExcludePath.Substring(0, sExcludePath.Length - 2)
      MessageBox.Show(modLocalize.TL(String.Format("These files '{0}' have invalid file names and are not compiled", sExcludePath)), "Files Not Compiled", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End If

    ReDim Preserve asParsedPaths(nParsedPathCount - 1)

  End Sub

#Region "Callbacks for parser object"
  ''' <summary>
  ''' Parser callback that tells whether a token is a constant the editor knows, returning its type
  ''' through oType.
  ''' </summary>
  Public Function IsNETConstant(ByVal sToken As String, ByRef oType As Type) As Boolean
    oType = Nothing
    Return TextEditorControl.IsValidConstant(sToken, oType)
  End Function

  ''' <summary>
  ''' Parser callback that matches a call against the editor's predefined signatures; bFoundMethod
  ''' is True once the name is known at all. The first signature with the same argument count whose
  ''' parameter types equal every known argument wins; Nothing arguments match any type. That
  ''' signature's parameter and return types are handed back. For example, with (Single, Integer)
  ''' and (Single, Single), the arguments {Single, Nothing} pick the first. aoArgTypes must hold at
  ''' least nNumArgs entries.
  ''' </summary>
  Public Function GetArgType(ByVal sScriptPath As String, ByVal sFuncName As String, ByVal nNumArgs As Integer, ByVal bLinkToCustom As Boolean, ByRef aoArgTypes() As Type, ByRef oReturnType As Type, ByRef bFoundMethod As Boolean) As Boolean
    Dim asaPredefinedSignatures() As CMethodSignature
    Dim nIdx As Integer

    If Not TextEditorControl.GetSignatures(sFuncName, asaPredefinedSignatures) Then
      Return False
    End If

    bFoundMethod = True
    Dim fMatch As Boolean
    For nIdx = 0 To asaPredefinedSignatures.Length - 1
      If asaPredefinedSignatures(nIdx).ParamTypes.Length = nNumArgs Then
        fMatch = True
        For nArg As Integer = 0 To asaPredefinedSignatures(nIdx).ParamTypes.Length - 1
          fMatch = fMatch AndAlso (aoArgTypes(nArg) Is Nothing OrElse aoArgTypes(nArg) Is asaPredefinedSignatures(nIdx).ParamTypes(nArg))
        Next

        If fMatch Then
          aoArgTypes = asaPredefinedSignatures(nIdx).ParamTypes
          oReturnType = asaPredefinedSignatures(nIdx).ReturnType

          Return True
        End If
      End If
    Next

    Return False
  End Function

  ''' <summary>
  ''' Returns True when the editor has predefined signatures for the token.
  ''' </summary>
  Public Function IsOmniLanguageKeyword(ByVal sToken As String) As Boolean
    Dim asaPredefinedSignatures() As CMethodSignature

    If TextEditorControl.GetSignatures(sToken, asaPredefinedSignatures) Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Parser callback that resolves a call to another user script or to a method of a compiled
  ''' project. A script file of that name is looked for first: in the Indicators folder when the
  ''' calling script is in a global folder, otherwise in the caller's own folder. If found, every
  ''' argument counts as Single and the result as a Single array. Next the compiled global project
  ''' is asked, then, with custom linking, every registered compiler in key order. If nothing is
  ''' found, the argument types are emptied, the return type cleared and False returned.
  ''' </summary>
  Public Function GetVBAArgType(ByVal sScriptPath As String, ByVal sFuncName As String, ByVal nNumArgs As Integer, ByVal bLinkToCustom As Boolean, ByRef aoArgTypes() As Type, ByRef oReturnType As Type, ByRef bFoundMethod As Boolean) As Boolean
    bFoundMethod = False
    Dim oVBCompiler As CVBCompiler
    Dim oRet As Boolean

    ' See if the argument is a user VBA indicator
    Dim sUserIndi As String
    If IsGlobalDirectory(Path.GetDirectoryName(sScriptPath)) Then
      sUserIndi = UserAppPath() & VBA_DIRECTORY & GetScriptDirectory(enumVBAScriptType.enuIndicators, "") & "\" & sFuncName & VBA_EXTENSION
    Else
      sUserIndi = Path.GetDirectoryName(sScriptPath) & "\" & sFuncName & VBA_EXTENSION
    End If
    If File.Exists(sUserIndi) Then
      ' With nNumArgs 0 this is ReDim to -1, an empty array.
      ReDim aoArgTypes(nNumArgs - 1)
      For n As Integer = 0 To nNumArgs - 1
        aoArgTypes(n) = GetType(System.Single)
      Next
      oReturnType = GetType(System.Single())
      bFoundMethod = True

      Return True
    End If

    ' Item throws KeyNotFoundException if no compiler was ever stored under the global key.
    oVBCompiler = mcolVBCompilers.Item(ScriptNameFix(AppName() & "_tmpVBA" & AppName() & "_Global"))
    oRet = oVBCompiler.MethodInfoFromAssembly(MODULEPREFIX & sFuncName, sFuncName, nNumArgs, aoArgTypes, oReturnType, bFoundMethod)
    If bFoundMethod Then
      Return oRet
    End If

    If bLinkToCustom Then
      For Each oCompiler As CVBCompiler In mcolVBCompilers.Values
        oRet = oCompiler.MethodInfoFromAssembly(MODULEPREFIX & sFuncName, sFuncName, nNumArgs, aoArgTypes, oReturnType, bFoundMethod)

        If bFoundMethod Then
          Return oRet
        End If
      Next
    End If

    ReDim aoArgTypes(-1)
    oReturnType = Nothing

    Return False
  End Function

#End Region

  ''' <summary>
  ''' Prefixes each error line with the script's file name. The text is split on CRLF and every
  ''' piece but the last is used, which drops the empty piece a trailing CRLF leaves; text with no
  ''' CRLF is returned as it is. For example, "E1" CRLF "E2" CRLF for a.txt gives "FileName: a.txt;
  ''' E1" and "FileName: a.txt; E2", each ending in CRLF.
  ''' </summary>
  Private Function FormParsingErrors(ByVal sPerror As String, ByVal sFileName As String) As String
    Dim asErrors As String()
    Dim nIdx As Integer

    Dim sParseError As String = Nothing

    ' Individual file level errors
    asErrors = Split(sPerror, vbCrLf)
    If asErrors.Length <= 1 Then
      sParseError = sPerror
    Else
      For nIdx = 0 To asErrors.Length - 2
        sParseError += "FileName: " & sFileName
        sParseError += "; " & asErrors(nIdx).Trim & vbCrLf
      Next
    End If

    Return sParseError
  End Function

  ''' <summary>
  ''' Every compile-notification object first refreshes its delegate for the build kind, and then
  ''' the script subscribers are told, from enumNotifyPriority.Highest down to Lowest. Each priority
  ''' takes a full pass over the subscribers, and within one priority they run in ID order, which is
  ''' registration order.
  ''' </summary>
  Public Sub UpdateDelegates(ByVal nCompileType As enuVBACompileProject)
    goProcess.ProcessMajor = "Updating Delegates"

    For Each oNotify As ICompileNotification In mcolCompileNotification.Values
      oNotify.UpdateDelegate(nCompileType)
    Next

    goProcess.ProcessMajor = ""

    For nPriority As enumNotifyPriority = enumNotifyPriority.Highest To enumNotifyPriority.Lowest Step -1
      For Each oNotify As IOTVBAScriptNotify In mcolNotify.Values
        If oNotify.VBAScriptNotifyPriority = nPriority Then
          oNotify.DelegatesUpdated(nCompileType)
        End If
      Next
    Next
  End Sub

  ''' <summary>
  ''' Sends every subscriber the kind and ProgID of every script in priority order, then makes a
  ''' second full pass of final calls, so each subscriber has seen the whole list before any final
  ''' call. The two arrays are parallel: entry i of each describes script i. With no scripts at all,
  ''' neither call is made.
  ''' </summary>
  Private Sub NotifyAllChanges()
    Dim oNotify As IOTVBAScriptNotify
    ' Notify VBAScriptChanged before VBAScriptChangedFinalCall
    Dim asaPath As String() = GetScriptFiles(enumVBAScriptType.enuAll)
    If asaPath.Length > 0 Then
      Dim anaType(asaPath.Length - 1) As enumVBAScriptType
      Dim asaProgID(asaPath.Length - 1) As String

      For nIdx As Integer = 0 To asaPath.Length - 1
        anaType(nIdx) = DetermineScriptType(asaPath(nIdx))
        asaProgID(nIdx) = GetVBAProgID(asaPath(nIdx), anaType(nIdx))
      Next

      For nPriority As enumNotifyPriority = enumNotifyPriority.Highest To enumNotifyPriority.Lowest Step -1
        For Each oNotify In mcolNotify.Values
          If oNotify.VBAScriptNotifyPriority = nPriority Then
            oNotify.VBAScriptChanged(anaType, asaProgID)
          End If
        Next
      Next

      For nPriority As enumNotifyPriority = enumNotifyPriority.Highest To enumNotifyPriority.Lowest Step -1
        For Each oNotify In mcolNotify.Values
          If oNotify.VBAScriptNotifyPriority = nPriority Then
            oNotify.VBAScriptChangedFinalCall()
          End If
        Next
      Next
    End If
  End Sub

  ''' <summary>
  ''' Adds or replaces the compiler under its NameSpaceName.
  ''' </summary>
  Friend Sub AddVBCompiler(ByVal oVBCompiler As CVBCompiler)
    mcolVBCompilers.Item(oVBCompiler.NameSpaceName) = oVBCompiler
  End Sub

#End Region

#End Region

#Region "Upgrade user's scripts that have been superseded"

  ''' <summary>
  ''' Runs CUtility.ReplaceFiles on the stops, indicators and MyProject script folders, each with
  ''' its own version key and message.
  ''' </summary>
  Friend Shared Sub UpdateDalrizaScripts()
    Dim sPath As String
    Dim oUtility As New PelviLix.CUtility

    ' Stops scripts
    sPath = UserAppPath() & VBA_DIRECTORY & GetScriptDirectory(enumVBAScriptType.enuStops, "") & "\"
    oUtility.ReplaceFiles(sPath, "ReplacedScriptFiles", VBA_EXTENSION, UserAppPath() & "\\OT.otd", "INI", "StopsVersion", _
                          modLocalize.TL("Dalriza has made some important improvements to the installed OmniLanguage Stops Scripts:"), _
                          modLocalize.TL("Replaced Scripts"), False)

    sPath = UserAppPath() & VBA_DIRECTORY & GetScriptDirectory(enumVBAScriptType.enuIndicators, "") & "\"
    oUtility.ReplaceFiles(sPath, "ReplacedScriptFiles", VBA_EXTENSION, UserAppPath() & "\\OT.otd", "INI", "IndicatorsVersion", _
                          modLocalize.TL("Dalriza has made some important improvements to the installed OmniLanguage Indicators Scripts:"), _
                          modLocalize.TL("Replaced Scripts"), False)

    sPath = UserAppPath() & "\VBA\MyProject\"
    oUtility.ReplaceFiles(sPath, "ReplacedScriptFiles", VBA_EXTENSION, UserAppPath() & "\\OT.otd", "INI", "DemoVersion", _
                          modLocalize.TL("Dalriza has made some important improvements to the installed OmniLanguage MyProject Scripts:"), _
                          modLocalize.TL("Replaced Scripts"), False)

  End Sub
#End Region

#Region "Variable and Function validation functions"
  ''' <summary>
  ''' Encodes the name as an identifier and then checks it against reserved file names.
  ''' </summary>
  Public Shared Function MakeValidVBAFileName(ByVal sString As String) As String
    Return CheckReservedFileName(MakeValidUniqueVBAIdentifier(sString))
  End Function

  ''' <summary>
  ''' Encodes any text as an identifier that RestoreFromUniqueVBAIdentifier can decode. The result
  ''' starts with an underscore; letters and digits stay as they are, an underscore is doubled, and
  ''' any other character becomes its UTF-16 code between underscores. Example: "A b_c" becomes
  ''' "_A_32_b__c", since AscW of a space is 32.
  ''' </summary>
  Public Shared Function MakeValidUniqueVBAIdentifier(ByVal sString As String) As String
    Dim f_asChars() As Char = sString.ToCharArray
    Dim f_sValue As String = "_"

    Dim nIdx As Integer

    For nIdx = 0 To sString.Length - 1
      If Char.IsLetterOrDigit(f_asChars(nIdx)) Then
        f_sValue += f_asChars(nIdx)
      ElseIf f_asChars(nIdx) = "_"c Then
        f_sValue += "__"
      Else
        f_sValue += "_" & AscW(f_asChars(nIdx)).ToString & "_"
      End If
    Next

    Return f_sValue
  End Function

  Private Enum enuVBAIdentifierState
    enuNone
    enuCharDigit
    enuUnderscore
    enuCharCode
  End Enum

  ''' <summary>
  ''' Decodes MakeValidUniqueVBAIdentifier output with a small state machine; text that doesn't
  ''' start with an underscore, or that breaks the encoding, is returned unchanged. Tracing
  ''' "_A_32_b__c": A is kept, the underscore and the digits collect "32", the next underscore emits
  ''' ChrW(32), a space, b is kept, the doubled underscore gives "_", and c is kept, giving "A b_c".
  ''' </summary>
  Public Shared Function RestoreFromUniqueVBAIdentifier(ByVal sString As String) As String
    Dim f_asChars() As Char
    Dim f_sValue As String
    Dim nIdx As Integer
    Dim f_nState As enuVBAIdentifierState
    Dim f_sNum As String

    If sString.Length = 0 Then
      Return ""
    End If

    If sString.Chars(0) <> "_"c Then
      Return sString
    End If

    f_asChars = sString.ToCharArray
    f_sValue = ""

    f_nState = enuVBAIdentifierState.enuNone

    For nIdx = 1 To sString.Length - 1
      Select Case f_nState
        Case enuVBAIdentifierState.enuNone
          If Char.IsLetterOrDigit(f_asChars(nIdx)) Then
            f_sValue += f_asChars(nIdx)
          ElseIf f_asChars(nIdx) = "_"c Then
            f_nState = enuVBAIdentifierState.enuUnderscore
          Else
            Return sString
          End If

        Case enuVBAIdentifierState.enuUnderscore
          If f_asChars(nIdx) = "_"c Then
            f_sValue += "_"
            f_nState = enuVBAIdentifierState.enuNone
          ElseIf Char.IsDigit(f_asChars(nIdx)) Then
            f_sNum += f_asChars(nIdx)
            f_nState = enuVBAIdentifierState.enuCharCode
          Else
            Return sString
          End If

        ' In the code state, a character other than a digit or the closing underscore is skipped.
        ' A code left open at the end is dropped, so "_A_32" gives "A".
        Case enuVBAIdentifierState.enuCharCode
          If f_asChars(nIdx) = "_"c Then
            f_sValue += ChrW(Integer.Parse(f_sNum))
            f_sNum = ""
            f_nState = enuVBAIdentifierState.enuNone
          ElseIf Char.IsDigit(f_asChars(nIdx)) Then
            f_sNum += f_asChars(nIdx)
          End If

        Case Else
          Return sString

      End Select
    Next

    Return f_sValue
  End Function

  ''' <summary>
  ''' The name must be a letter followed by letters, digits or underscores; surrounding spaces are
  ''' trimmed before matching.
  ''' </summary>
  Public Shared Function IsValidNETName(ByVal sName As String) As Boolean
    Const msPATTERN As String = "^[a-zA-Z]\w*$"
    ' A valid .Net variable name
    Dim oMatch As New Regex(msPATTERN, RegexOptions.IgnoreCase)

    Return oMatch.IsMatch(sName.Trim)
  End Function

  Public Shared Function IsValidFileName(ByVal sName As String) As Boolean
    If IsDalrizaKeyword(sName) Then Return False

    sName = sName.Replace("I", "").Replace("i", "")

    ' The pattern is applied to the trimmed name as altered above; ParseDLL skips scripts whose
    ' names fail it, and so do editor keywords.
    Const msPATTERN As String = "^[_a-z][a-z0-9_]*$"
    ' A valid .Net variable name
    Dim oMatch As New Regex(msPATTERN, RegexOptions.IgnoreCase)

    Return oMatch.IsMatch(sName.Trim)
  End Function

  Public Shared Function IsDalrizaKeyword(ByVal sName As String) As Boolean
    If TextEditorControl.IsValidKeyWord(sName) Then
      Return True
    End If

    Return False
  End Function

  'Replace non-alphabetic characters by "_"
  Public Shared Function ScriptNameFix(ByVal sString As String) As String
    Return ScriptNameFix(sString, True)
  End Function
  ''' <summary>
  ''' Turns text into an identifier. With bUnderscoreReplace, underscores are doubled first. Then
  ''' every character other than A to Z, a digit or an underscore becomes an underscore, so letters
  ''' outside A to Z are replaced too, and a leading digit gets an underscore in front. Nothing and
  ''' empty text come back as they are. For example, "My_Proj 1" becomes "My__Proj_1" and "1st"
  ''' becomes "_1st".
  ''' </summary>
  Public Shared Function ScriptNameFix(ByVal sString As String, ByVal bUnderscoreReplace As Boolean) As String
    If sString Is Nothing OrElse sString.Length = 0 Then
      Return sString
    End If

    If bUnderscoreReplace Then
      sString = sString.Replace("_", "__")
    End If

    ' All wrong characters in VB.Net variable names are translated into "_"
    sString = Regex.Replace(sString, "[^A-Z_0-9]{1}", "_", RegexOptions.IgnoreCase)

    ' If name starts with a number replace it with a "_".
    sString = Regex.Replace(sString, "^([0-9])", "_$&", RegexOptions.IgnoreCase)

    Return sString
  End Function
#End Region

#Region "Error reporting"

  ''' <summary>
  ''' Describes one failed file: its name, its line (0 when unknown) and a description that the
  ''' parsers below build by appending text and a trailing space.
  ''' </summary>
  Public Structure VBAErrorMsg
    Dim sName As String
    Dim nLine As Integer
    Dim sDescription As String

    Public Sub New(ByVal sName As String)
      Me.sName = sName
    End Sub
  End Structure

  ''' <summary>
  ''' Turns an error log into one entry per error. Text containing the VB compiler's banner is read
  ''' as compiler output. Any other text is read as lines of "key: value" items separated by ";",
  ''' where the second item's value is the line number and the last item the description. Compiler
  ''' output shorter than four lines gives Nothing.
  ''' </summary>
  Public Shared Function GetFailedFileVBAErrorMsg(ByVal sErrorLog As String) As VBAErrorMsg()
    Dim asErrorLines() As String = Split(sErrorLog, vbCrLf)
    Dim nIdx As Integer
    Dim asError() As String
    Dim sError As String
    Dim sFile As String
    Dim aerErrorLog() As VBAErrorMsg

    If sErrorLog.IndexOf("Microsoft (R) Visual Basic Compiler", StringComparison.OrdinalIgnoreCase) >= 0 Then

      If asErrorLines.Length < 4 Then
        Return Nothing
      End If

      ReDim aerErrorLog(-1)

      Dim nErrorIdx As Integer = 0

      ' This information comes from the VB.Net compiler
      For nIdx = 4 To asErrorLines.Length - 1
        If asErrorLines(nIdx).Contains(UserAppPath()) Then
          asError = Split(asErrorLines(nIdx), ":")
          If asError.Length < 2 Then
            Continue For
          End If

          If asError(1).Trim.EndsWith(")") Then
            Dim nLastIdx As Integer = asError(1).LastIndexOf("(")
            If nLastIdx > 0 Then
              asError(1) = asError(1).Substring(0, nLastIdx)
            End If
          End If

          If aerErrorLog.Length <= nErrorIdx Then
            ReDim Preserve aerErrorLog(nErrorIdx)
          End If

          aerErrorLog(nErrorIdx) = New CIDE.VBAErrorMsg(Path.GetFileName(asError(1)))
          aerErrorLog(nErrorIdx).nLine = 0

          If asError.Length <> 0 Then
            aerErrorLog(nErrorIdx).sDescription += asError(asError.Length - 1).Trim & " "
          Else
            aerErrorLog(nErrorIdx).sDescription = "Unable to determine the compiling error."
          End If
          nErrorIdx += 1
        End If
      Next
    Else
      ReDim aerErrorLog(asErrorLines.Length - 2)

      For nIdx = 0 To asErrorLines.Length - 2
        sError = asErrorLines(nIdx).Trim
        asError = Split(sError, sERRORITEMSEP)

        sFile = Split(asError(0), sERRORVALUESEP)(1).Trim
        aerErrorLog(nIdx) = New CIDE.VBAErrorMsg(sFile)
        aerErrorLog(nIdx).nLine = CInt(Split(asError(1), sERRORVALUESEP)(1).Trim)
        aerErrorLog(nIdx).sDescription += asError(asError.GetUpperBound(0)).Trim & " "
      Next
    End If
    Return aerErrorLog
  End Function

  ''' <summary>
  ''' Writes one line per entry: the file type and name, then the line number and description when
  ''' asked. Nothing gives an empty string.
  ''' </summary>
  Public Shared Function ConvertErrorMsgIntoString(ByVal aoErrMsg() As CIDE.VBAErrorMsg, ByVal bShowLineNum As Boolean, ByVal bShowDesc As Boolean, ByVal sFileType As String) As String
    Dim nIdx As Integer
    Dim sMsg As String = ""

    If aoErrMsg Is Nothing Then
      Return ""
    End If

    For nIdx = 0 To aoErrMsg.Length - 1
      sMsg += modLocalize.TL(" %1: %2", sFileType, aoErrMsg(nIdx).sName)
      If bShowLineNum Then
        sMsg += "; " & modLocalize.TL(" Line Num : %1", aoErrMsg(nIdx).nLine)
      End If
      If bShowDesc Then
        sMsg += "; " & modLocalize.TL(" Description: %1", aoErrMsg(nIdx).sDescription)
      End If
      sMsg += vbCrLf
    Next

    Return sMsg
  End Function
#End Region

End Class
