' Finds, classifies, saves and deletes the user's script files under the \VBA folder, and supplies
' the per-file parse step that compiling uses. GetScriptDirectory and GetProjectRootDirectory
' define the folder layout. DetermineScriptType finds a script's kind from its folder, or else
' from a directive line, and the kind then picks its ProgID, its procedure declaration and the bar
' range that ParseScript hands to CParser. The temp folder holds parsed copies named like their
' scripts plus numbered DLLs, so deleting a script also deletes its parsed copy, and cleanup
' routines match temp file names by project root. Internal indicators are deduplicated by their
' generated script text and pruned after ten days without a write.
Option Explicit On
Imports System.IO
Imports System.Text.RegularExpressions
Imports CallaRo
Imports DorleRix
Imports System.ComponentModel
Imports Editor
Imports System.Globalization
Imports VelsaNor
Imports PelviLix

Partial Public Class CIDE

#Region "Script functions"
  ''' <summary>
  ''' Returns the instance the constructor stored in goIDE; this is Nothing before construction and
  ''' after Dispose.
  ''' </summary>
  Public Shared Function GetInstance() As CIDE
    Return goIDE
  End Function

  ''' <summary>
  ''' Gives the folder of a script kind relative to \VBA, with the project name inserted for
  ''' project-scoped kinds; filters and signals share Strategies\&lt;project&gt;\Boolean. With an
  ''' empty project the IIf kinds give their base folder, while strategy and trade-scope kinds keep
  ''' an empty segment, so enuTrades gives "\Strategies\\Float". Unlisted kinds give "\".
  ''' </summary>
  Public Shared Function GetScriptDirectory(ByVal nScriptType As enumVBAScriptType, ByVal sProject As String) As String
    Select Case nScriptType
      Case enumVBAScriptType.enuIndicators
        Return "\Indicators"
      Case enumVBAScriptType.enuSystems
        Return "\Systems"
      Case enumVBAScriptType.enuStops
        Return "\Stops"
      Case enumVBAScriptType.enuNamedFormulas
        Return "\NamedFormulas"
      Case enumVBAScriptType.enuNamedFormulaMarketState
        Return "\NamedFormulasMarketState"
      Case enumVBAScriptType.enuNamedFormulaFiltering
        Return "\NamedFormulasTradeFiltering"
      Case enumVBAScriptType.enuNamedFormulaSignalRanking
        Return "\NamedFormulasTradeRanking"
      Case enumVBAScriptType.enuTrades
        Return "\Strategies\" & sProject & "\Float"
      Case enumVBAScriptType.enuFilters, enumVBAScriptType.enuSignals
        Return "\Strategies\" & sProject & "\Boolean"
      Case enumVBAScriptType.enuLists
        Return VBA_LISTS & "\" & sProject
      Case enumVBAScriptType.enuTechnicalFormula
        Return "\Measurements"
      Case enumVBAScriptType.enuTorbeTo
        Return "\TorbeTo"
      Case enumVBAScriptType.enuColorCharts
        Return VBA_COLORCHARTS & IIf(sProject = "", "", "\" & sProject)
      Case enumVBAScriptType.enuSetups
        Return VBA_SETUPS & IIf(sProject = "", "", "\" & sProject)
      Case enumVBAScriptType.enuTradePlans
        Return VBA_TRADEPLANS & IIf(sProject = "", "", "\" & sProject)
      Case enumVBAScriptType.enuOptionTargets
        Return VBA_OPTIONTARGETS
      Case enumVBAScriptType.enuTradeScopesFloat
        Return "\TradeScopes\" & sProject & "\Float"
      Case enumVBAScriptType.enuTradeScopesBoolen
        Return "\TradeScopes\" & sProject & "\Boolean"
      Case enumVBAScriptType.enuDynamicTrends
        Return VBA_DYNAMICTRENDS & IIf(sProject = "", "", "\" & sProject)
      Case enumVBAScriptType.enuDSSSignalRanks
        Return VBA_DSSSIGNALRANKS & IIf(sProject = "", "", "\" & sProject)
      Case enumVBAScriptType.enuDSSMarketFilters
        Return VBA_DSSMARKETFILTERS & IIf(sProject = "", "", "\" & sProject)
      Case enumVBAScriptType.enuAlerts
        Return "\Alerts\" & sProject
      Case enumVBAScriptType.enuQuickIndicator
        Return VBA_QUICKINDICATORS
      Case enumVBAScriptType.enuInternalIndicator
        Return VBA_INTERNALINDICATORS
      Case enumVBAScriptType.enuITSFilter
        Return VBA_ITS & IIf(sProject = "", "", "\" & sProject) & "\Filters"
      Case enumVBAScriptType.enuITSRank
        Return VBA_ITS & IIf(sProject = "", "", "\" & sProject) & "\Ranks"
      Case enumVBAScriptType.enuITS
        Return VBA_ITS & IIf(sProject = "", "", "\" & sProject)
      Case enumVBAScriptType.enuStrategyWizard
        Return VBA_STRATEGYWIZARD & IIf(sProject = "", "", "\" & sProject)
      Case Else
        Return "\"
    End Select
  End Function

  ''' <summary>
  ''' Gives the absolute folder of a project, or of all projects of a plural kind. Kinds without a
  ''' folder get an empty string, which DeleteProject and CleanupTempProjectFiles treat as nothing
  ''' to do. The folder stops above the Boolean, Float, Filters and Ranks subfolders, so deleting it
  ''' removes the whole project.
  ''' </summary>
  Public Shared Function GetProjectRootDirectory(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String) As String
    Select Case nCompileType
      Case enuVBACompileProject.enuLists
        Return UserAppPath() & "\VBA\Lists"
      Case enuVBACompileProject.enuList
        Return UserAppPath() & "\VBA\Lists\" & sProject
      Case enuVBACompileProject.enuColorCharts
        Return UserAppPath() & "\VBA\ColorCharts"
      Case enuVBACompileProject.enuColorChart
        Return UserAppPath() & "\VBA\ColorCharts\" & sProject
      Case enuVBACompileProject.enuTradePlan
        Return UserAppPath() & "\VBA\TradePlans\" & sProject
      Case enuVBACompileProject.enuTradePlans
        Return UserAppPath() & "\VBA\TradePlans"
      Case enuVBACompileProject.enuSetup
        Return UserAppPath() & "\VBA\Setups\" & sProject
      Case enuVBACompileProject.enuSetups
        Return UserAppPath() & "\VBA\Setups"
      Case enuVBACompileProject.enuDynamicTrend
        Return UserAppPath() & "\VBA\DynamicTrends\" & sProject
      Case enuVBACompileProject.enuDSSSignalRank
        Return UserAppPath() & "\VBA\DSSSignalRanks\" & sProject
      Case enuVBACompileProject.enuDSSMarketFilter
        Return UserAppPath() & "\VBA\DSSMarketFilters\" & sProject
      Case enuVBACompileProject.enuOptionTargets
        Return UserAppPath() & "\VBA\OptionTargets"
      Case enuVBACompileProject.enuTradeScopes
        Return UserAppPath() & "\VBA\TradeScopes\" & sProject
      Case enuVBACompileProject.enuCustom
        Return UserAppPath() & "\VBA\" & sProject
      Case enuVBACompileProject.enuAlerts
        Return UserAppPath() & "\VBA\Alerts\" & sProject
      Case enuVBACompileProject.enuQuickIndicators
        Return UserAppPath() & "\VBA\QuickIndicators\" & sProject
      Case enuVBACompileProject.enuInternalIndicators
        Return UserAppPath() & "\VBA\InternalIndicators\" & sProject

      Case enuVBACompileProject.enuStrategies
        Return UserAppPath() & "\VBA\Strategies"
      Case enuVBACompileProject.enuStrategy
        Return UserAppPath() & "\VBA\Strategies\" & sProject
      Case enuVBACompileProject.enuITS
        Return UserAppPath() & "\VBA\ITS"
      Case enuVBACompileProject.enuITS_Specific
        Return UserAppPath() & "\VBA\ITS\" & sProject
      Case enuVBACompileProject.enuStrategyWizard
        Return UserAppPath() & "\VBA\StrategyWizard\" & sProject
      Case Else
        Return String.Empty
    End Select
  End Function

  ''' <summary>
  ''' Gives the directive line that marks a script's kind when its folder doesn't. Several kinds
  ''' share one: "#Indicator" serves five kinds, "#Boolean" six, "#Float" three and "#NamedFormula"
  ''' four. For a shared directive, DetermineScriptType returns the first kind in its scan range
  ''' that uses it.
  ''' </summary>
  Public Shared Function GetScriptDirective(ByVal nScriptType As enumVBAScriptType) As String
    Select Case nScriptType
      Case enumVBAScriptType.enuIndicators
        Return "#Indicator"
      Case enumVBAScriptType.enuSystems
        Return "#System"
      Case enumVBAScriptType.enuStops
        Return "#Stop"
      Case enumVBAScriptType.enuNamedFormulas
        Return "#NamedFormula"
      Case enumVBAScriptType.enuNamedFormulaMarketState
        Return "#NamedFormula"
      Case enumVBAScriptType.enuNamedFormulaFiltering
        Return "#NamedFormula"
      Case enumVBAScriptType.enuNamedFormulaSignalRanking
        Return "#NamedFormula"
      Case enumVBAScriptType.enuTrades
        Return "#Float"
      Case enumVBAScriptType.enuSignals
        Return "#Boolean"
      Case enumVBAScriptType.enuFilters
        Return "#Filter"
      Case enumVBAScriptType.enuColorCharts
        Return "#ColorCharts"
      Case enumVBAScriptType.enuTradePlans
        Return "#TradePlans"
      Case enumVBAScriptType.enuSetups
        Return "#Setups"
      Case enumVBAScriptType.enuLists
        Return "#TechnicalFormula"
      Case enumVBAScriptType.enuTechnicalFormula
        Return "#Measurement"
      Case enumVBAScriptType.enuTorbeTo
        Return "#TorbeTo"
      Case enumVBAScriptType.enuOptionTargets
        Return "#OptionTargets"
      Case enumVBAScriptType.enuTradeScopesFloat
        Return "#Float"
      Case enumVBAScriptType.enuTradeScopesBoolen
        Return "#Boolean"
      Case enumVBAScriptType.enuDynamicTrends
        Return "#DynamicTrends"
      Case enumVBAScriptType.enuDSSSignalRanks
        Return "#Indicator"
      Case enumVBAScriptType.enuDSSMarketFilters
        Return "#Indicator"
      Case enumVBAScriptType.enuAlerts
        Return "#Boolean"
      Case enumVBAScriptType.enuQuickIndicator
        Return "#Indicator"
      Case enumVBAScriptType.enuInternalIndicator
        Return "#Indicator"
      Case enumVBAScriptType.enuITSFilter
        Return "#Boolean"
      Case enumVBAScriptType.enuITSRank
        Return "#Float"
      Case enumVBAScriptType.enuITS
        Return "#Boolean"
      Case enumVBAScriptType.enuStrategyWizard
        Return "#Boolean"
      Case Else
        Return ""
    End Select
  End Function

  ''' <summary>
  ''' Function returns the script type of the indicated path
  ''' </summary>
  ''' <param name="sPath">path to the script</param>
  ''' <returns>Script Type</returns>
  Public Shared Function DetermineScriptType(ByVal sPath As String) As enumVBAScriptType
    Dim sScript As String
    Dim sDir, sParentDir As String
    Dim sVBAPath As String
    Dim nType As enumVBAScriptType
    Dim sDirective As String

    ' Only .txt and .vb files, compared ignoring case, can have a kind.
    If StrComp(Path.GetExtension(sPath), CIDE.VBA_EXTENSION, CompareMethod.Text) <> 0 _
        AndAlso StrComp(Path.GetExtension(sPath), CIDE.VBNET_EXTENSION, CompareMethod.Text) <> 0 Then
      Return enumVBAScriptType.enuUnknown
    End If

    ' Doubled backslashes collapse, so the full-path comparisons below still match when
    ' UserAppPath ends with a backslash.
    sVBAPath = Replace(UserAppPath() & CIDE.VBA_DIRECTORY, "\\", "\")
    sDir = Path.GetFileName(Path.GetDirectoryName(sPath))
    sParentDir = Path.GetFileName(Path.GetDirectoryName(Path.GetDirectoryName(sPath)))

    ' The folder test comes first. A kind matches when the script's folder name equals the kind's
    ' folder, or when the full folder equals \VBA plus the kind's folder built with the folder
    ' name or the parent name as the project. For ...\VBA\Strategies\P1\Boolean\x.txt the parent
    ' name P1 rebuilds \Strategies\P1\Boolean. Lists are excluded, and the first kind in enum
    ' order that matches wins.
    For nType = enumVBAScriptType.enuIndicators To enumVBAScriptType.enuNamedFormulaSignalRanking
      If nType <> enumVBAScriptType.enuLists AndAlso _
         ((StrComp("\" & sDir, GetScriptDirectory(nType, ""), CompareMethod.Text) = 0) OrElse _
          (StrComp(Path.GetFullPath(Path.GetDirectoryName(sPath)), Path.GetFullPath(sVBAPath & GetScriptDirectory(nType, sDir)), CompareMethod.Text) = 0) OrElse _
          (StrComp(Path.GetFullPath(Path.GetDirectoryName(sPath)), Path.GetFullPath(sVBAPath & GetScriptDirectory(nType, sParentDir)), CompareMethod.Text) = 0)) Then
        Return nType
      End If
    Next

    ' Parsed copies in the temp folder have no kind, so scans filtered by kind skip them.
    If StrComp(Path.GetFullPath(Path.GetDirectoryName(sPath)), Path.GetFullPath(sVBAPath & VBA_TEMPDIRECTORY), CompareMethod.Text) = 0 Then
      Return enumVBAScriptType.enuUnknown
    End If

    ' Determine from direcive
    sScript = CFile.Load(sPath)

    ' Native scripts are always unknown to the CPU
    If sScript.StartsWith("'#NATIVE") Then
      Return enumVBAScriptType.enuUnknown
    End If

    ' The directive test matches a line whose first non-blank text is the directive, optionally
    ' after an apostrophe, ignoring case. It is only a prefix test, so "#Indicator" also accepts
    ' "#IndicatorX".
    For nType = enumVBAScriptType.enuIndicators To enumVBAScriptType.enuNamedFormulaSignalRanking
      sDirective = GetScriptDirective(nType)
      If sDirective.Length > 0 Then
        If Regex.IsMatch(sScript, "^\s*" & sDirective, RegexOptions.Multiline Or RegexOptions.IgnoreCase) OrElse _
           Regex.IsMatch(sScript, "^\s*'" & sDirective, RegexOptions.Multiline Or RegexOptions.IgnoreCase) Then
          Return nType
        End If
      End If
    Next

    ' No kind found: the method asserts in debug builds, logs, and returns enuUnknown, which
    ' GetProcInfo rejects.
    Debug.Assert(False)
    Log("No VBA script type defined for: '" & sPath & "'. This file will be ignored")
    Return enumVBAScriptType.enuUnknown
  End Function

  ''' <summary>
  ''' Finds a script's kind from its function name. It tries the .txt and then the .vb file in
  ''' sDirectory, and after that the same names in every global kind folder under the \VBA root
  ''' found in sDirectory. It returns enuUnknown when no such file exists.
  ''' </summary>
  Public Shared Function DetermineScriptTypeFromFunctionName(ByVal sFunctionName As String, ByVal sDirectory As String) As enumVBAScriptType
    Dim nType As enumVBAScriptType
    Dim sPath As String = sDirectory & "\" & sFunctionName & CIDE.VBA_EXTENSION
    Dim sVBAPath As String

    If File.Exists(sPath) Then
      Return DetermineScriptType(sPath)
    End If

    sPath = sDirectory & "\" & sFunctionName & CIDE.VBNET_EXTENSION
    If File.Exists(sPath) Then
      Return DetermineScriptType(sPath)
    End If

    Dim nEndPos As Integer
    ' Cuts sDirectory just after "\VBA". For C:\U\VBA\Strategies\P, InStr gives 5, the zero-based
    ' index is 4, and Substring(0, 8) yields C:\U\VBA.
    nEndPos = InStr(sDirectory, "\VBA\", CompareMethod.Text)
    nEndPos -= 1
    sVBAPath = sDirectory.Substring(0, nEndPos + CIDE.VBA_DIRECTORY.Length)

    For nType = enumVBAScriptType.enuIndicators To enumVBAScriptType.enuNamedFormulaSignalRanking
      sPath = sVBAPath & GetScriptDirectory(nType, "") & "\" & sFunctionName & CIDE.VBA_EXTENSION
      If File.Exists(sPath) Then
        Return DetermineScriptType(sPath)
      End If

      sPath = sVBAPath & GetScriptDirectory(nType, "") & "\" & sFunctionName & CIDE.VBNET_EXTENSION
      If File.Exists(sPath) Then
        Return DetermineScriptType(sPath)
      End If
    Next

    Return enumVBAScriptType.enuUnknown
  End Function

  Public Shared Function GetVBAProgID(ByVal sPath As String) As String
    Return GetVBAProgID(sPath, DetermineScriptType(sPath))
  End Function

  ''' <summary>
  ''' Gives the ProgID under which a script is published: a kind prefix plus the file name, e.g.
  ''' VBAIndicator.RSI2 for RSI2.txt of kind enuIndicators. Only indicators, systems, stops,
  ''' filters, technical formulas, quick indicators and internal indicators get one. Every other
  ''' kind gives an empty string, which callers take as nothing to publish.
  ''' </summary>
  Public Shared Function GetVBAProgID(ByVal sPath As String, ByVal nType As enumVBAScriptType) As String
    Dim sFuncName As String

    If nType = enumVBAScriptType.enuUnknown Then
      Return ""
    End If

    sFuncName = Path.GetFileNameWithoutExtension(sPath)
    Select Case nType
      Case enumVBAScriptType.enuIndicators
        Return CIDE.VBAINDICATORID & sFuncName
      Case enumVBAScriptType.enuSystems
        Return CIDE.VBASYSTEMID & sFuncName
      Case enumVBAScriptType.enuStops
        Return CIDE.VBASTOPID & sFuncName
      Case enumVBAScriptType.enuFilters
        Return CIDE.VBAFILTERID & sFuncName
      Case enumVBAScriptType.enuTechnicalFormula
        Return CIDE.VBAMEASUREMENTID & sFuncName
      Case enumVBAScriptType.enuNamedFormulas
        Return ""
      Case enumVBAScriptType.enuNamedFormulaMarketState
        Return ""
      Case enumVBAScriptType.enuNamedFormulaFiltering
        Return ""
      Case enumVBAScriptType.enuNamedFormulaSignalRanking
        Return ""
      Case enumVBAScriptType.enuLists
        Return ""
      Case enumVBAScriptType.enuTrades
        Return ""
      Case enumVBAScriptType.enuSignals
        Return ""
      Case enumVBAScriptType.enuColorCharts
        Return ""
      Case enumVBAScriptType.enuSetups
        Return ""
      Case enumVBAScriptType.enuTorbeTo
        Return ""
      Case enumVBAScriptType.enuOptionTargets
        Return ""
      Case enumVBAScriptType.enuTradeScopesFloat
        Return ""
      Case enumVBAScriptType.enuTradeScopesBoolen
        Return ""
      Case enumVBAScriptType.enuDynamicTrends
        Return ""
      Case enumVBAScriptType.enuDSSMarketFilters
        Return ""
      Case enumVBAScriptType.enuDSSSignalRanks
        Return ""
      Case enumVBAScriptType.enuAlerts
        Return ""
      Case enumVBAScriptType.enuQuickIndicator
        Return CIDE.VBAQUICKINDICATORID & sFuncName
      Case enumVBAScriptType.enuInternalIndicator
        Return CIDE.VBAINTERNALINDICATORID & sFuncName
      Case enumVBAScriptType.enuUnknown
        Return ""
      Case enumVBAScriptType.enuAll
        Return ""
    End Select

    Return ""
  End Function

  ''' <summary>
  ''' For enuAll, gathers the .txt and .vb files directly inside each first-level folder under \VBA
  ''' except Temp, then adds the list and strategy project files, which sit a level deeper; nothing
  ''' is classified. Any other kind goes to the kind-filtered scan. A missing \VBA folder gives an
  ''' empty array.
  ''' </summary>
  Public Shared Function GetScriptFiles(ByVal nType As enumVBAScriptType) As String()
    Dim asaDir() As String
    Dim asaFile() As String
    Dim asaRet() As String
    Dim nIdx As Integer
    Dim nCount As Integer

    If nType = enumVBAScriptType.enuAll Then
      ReDim asaRet(-1)

      If Directory.Exists(UserAppPath() & CIDE.VBA_DIRECTORY) = False Then
        Return asaRet
      End If

      asaDir = Directory.GetDirectories(UserAppPath() & CIDE.VBA_DIRECTORY)

      For nIdx = 0 To asaDir.Length - 1
        ' Don't include the cached directory
        If StrComp(Path.GetFullPath(asaDir(nIdx)), Path.GetFullPath(UserAppPath() & "\VBA\Temp"), CompareMethod.Text) = 0 Then
          Continue For
        End If

        asaFile = GetScriptFiles(asaDir(nIdx), True)

        ' Reserves room for this folder's files; with nCount 0 and no files the bound is -1, an
        ' empty array.
        ReDim Preserve asaRet(nCount + asaFile.Length - 1)

        For nLoop As Integer = 0 To asaFile.Length - 1
          asaRet(nCount) = asaFile(nLoop)
          nCount += 1
        Next
      Next

      asaFile = GetScriptFilesForProject(enuVBACompileProject.enuLists, "")
      ReDim Preserve asaRet(nCount + asaFile.Length - 1)
      Array.Copy(asaFile, 0, asaRet, nCount, asaFile.Length)
      nCount += asaFile.Length

      asaFile = GetScriptFilesForProject(enuVBACompileProject.enuStrategies, "")
      ReDim Preserve asaRet(nCount + asaFile.Length - 1)
      Array.Copy(asaFile, 0, asaRet, nCount, asaFile.Length)
      nCount += asaFile.Length

      ' Truncate the tailing part previously reserved space not used
      ReDim Preserve asaRet(nCount - 1)

      Return asaRet
    Else
      ' Only enuTorbeTo is limited to global folders; every other type scans all first-level
      ' subfolders.
      Dim fTorbeTo As Boolean = nType = enumVBAScriptType.enuTorbeTo

      Return GetScriptFilesForSpecificType(nType, fTorbeTo)
    End If
  End Function

  ''' <summary>
  ''' Concatenates the global folders' scripts kind by kind, in a fixed order.
  ''' </summary>
  Private Shared Function GetScriptFilesGlobal() As String()
    ' Add the global indicators, systems, stops, named formulas and option targets
    Dim f_asScript() As String
    Dim f_asAllScripts() As String = {}

    f_asScript = GetScriptFilesForSpecificType(enumVBAScriptType.enuIndicators, True)
    ' Each step grows the array by the new list's length and copies the new list to the old end.
    ' With 3 paths held and 2 new ones, the array becomes 5 long and copying starts at index 3.
    ReDim Preserve f_asAllScripts(f_asAllScripts.Length + f_asScript.Length - 1)
    f_asScript.CopyTo(f_asAllScripts, f_asAllScripts.Length - f_asScript.Length)

    f_asScript = GetScriptFilesForSpecificType(enumVBAScriptType.enuSystems, True)
    ReDim Preserve f_asAllScripts(f_asAllScripts.Length + f_asScript.Length - 1)
    f_asScript.CopyTo(f_asAllScripts, f_asAllScripts.Length - f_asScript.Length)

    f_asScript = GetScriptFilesForSpecificType(enumVBAScriptType.enuStops, True)
    ReDim Preserve f_asAllScripts(f_asAllScripts.Length + f_asScript.Length - 1)
    f_asScript.CopyTo(f_asAllScripts, f_asAllScripts.Length - f_asScript.Length)

    f_asScript = GetScriptFilesForSpecificType(enumVBAScriptType.enuNamedFormulas, True)
    ReDim Preserve f_asAllScripts(f_asAllScripts.Length + f_asScript.Length - 1)
    f_asScript.CopyTo(f_asAllScripts, f_asAllScripts.Length - f_asScript.Length)

    f_asScript = GetScriptFilesForSpecificType(enumVBAScriptType.enuNamedFormulaMarketState, True)
    ReDim Preserve f_asAllScripts(f_asAllScripts.Length + f_asScript.Length - 1)
    f_asScript.CopyTo(f_asAllScripts, f_asAllScripts.Length - f_asScript.Length)

    f_asScript = GetScriptFilesForSpecificType(enumVBAScriptType.enuNamedFormulaFiltering, True)
    ReDim Preserve f_asAllScripts(f_asAllScripts.Length + f_asScript.Length - 1)
    f_asScript.CopyTo(f_asAllScripts, f_asAllScripts.Length - f_asScript.Length)

    f_asScript = GetScriptFilesForSpecificType(enumVBAScriptType.enuNamedFormulaSignalRanking, True)
    ReDim Preserve f_asAllScripts(f_asAllScripts.Length + f_asScript.Length - 1)
    f_asScript.CopyTo(f_asAllScripts, f_asAllScripts.Length - f_asScript.Length)

    f_asScript = GetScriptFilesForSpecificType(enumVBAScriptType.enuOptionTargets, True)
    ReDim Preserve f_asAllScripts(f_asAllScripts.Length + f_asScript.Length - 1)
    f_asScript.CopyTo(f_asAllScripts, f_asAllScripts.Length - f_asScript.Length)

    Return f_asAllScripts
  End Function

  ''' <summary>
  ''' Scans the first-level folders under \VBA, optionally only the global ones, and keeps the files
  ''' DetermineScriptType assigns to the kind; that call may read each file. The project-scoped
  ''' kinds listed first, and enuAll, return Nothing rather than an empty array, and GetScriptFiles
  ''' passes that on. Only files directly inside those folders are seen, and a missing \VBA folder
  ''' gives an empty array.
  ''' </summary>
  Private Shared Function GetScriptFilesForSpecificType(ByVal nScriptType As enumVBAScriptType, ByVal bGlobalOnly As Boolean) As String()
    Dim asaDir() As String
    Dim asaAll() As String
    Dim asaNew() As String
    Dim nDir As Integer
    Dim nSubDir As Integer
    Dim nCount As Integer

    If (nScriptType = enumVBAScriptType.enuAll) _
        Or (nScriptType = enumVBAScriptType.enuSignals) _
        Or (nScriptType = enumVBAScriptType.enuTrades) _
        Or (nScriptType = enumVBAScriptType.enuLists) _
        Or (nScriptType = enumVBAScriptType.enuColorCharts) _
        Or (nScriptType = enumVBAScriptType.enuTradePlans) _
        Or (nScriptType = enumVBAScriptType.enuSetups) _
        Or (nScriptType = enumVBAScriptType.enuDynamicTrends) _
        Or (nScriptType = enumVBAScriptType.enuDSSSignalRanks) _
        Or (nScriptType = enumVBAScriptType.enuDSSMarketFilters) Then
      Return Nothing
    End If

    If Directory.Exists(UserAppPath() & CIDE.VBA_DIRECTORY) Then
      asaDir = Directory.GetDirectories(UserAppPath() & CIDE.VBA_DIRECTORY)

      For nDir = 0 To asaDir.Length - 1
        If bGlobalOnly AndAlso Not IsGlobalDirectory(asaDir(nDir)) Then Continue For

        asaAll = GetScriptFiles(asaDir(nDir), True)

        ' asaNew starts as Nothing; ReDim Preserve allocates it all the same.
        ReDim Preserve asaNew(nCount + asaAll.Length - 1)

        For nSubDir = 0 To asaAll.Length - 1
          If (DetermineScriptType(asaAll(nSubDir)) = nScriptType) Then
            asaNew(nCount) = asaAll(nSubDir)
            nCount += 1
          End If
        Next
      Next
    End If

    ' Truncate the tailing part previously reserved space not used
    ReDim Preserve asaNew(nCount - 1)
    Return asaNew
  End Function

  ''' <summary>
  ''' Returns the .txt files first, then the .vb files when asked; only files directly inside the
  ''' folder count.
  ''' </summary>
  Private Shared Function GetScriptFiles(ByVal sDirectory As String, ByVal bIncludeVBNetFiles As Boolean) As String()
    Dim asScriptFiles() As String

    ' The extension matched without regard to letter case, as Windows matches it (082's scans write .TXT)
    asScriptFiles = Directory.GetFiles(sDirectory).Where(Function(s) Path.GetExtension(s).Equals(CIDE.VBA_EXTENSION, StringComparison.OrdinalIgnoreCase)).ToArray()
    If bIncludeVBNetFiles Then
      Dim asaVBNetFiles() As String = Directory.GetFiles(sDirectory, "*" & CIDE.VBNET_EXTENSION)
      ' Copy the accepted files
      ReDim Preserve asScriptFiles(asScriptFiles.Length + asaVBNetFiles.Length - 1)
      Array.Copy(asaVBNetFiles, 0, asScriptFiles, asScriptFiles.Length - asaVBNetFiles.Length, asaVBNetFiles.Length)
    End If

    Return asScriptFiles
  End Function

  ''' <summary>
  ''' Returns the script paths for one compile kind. Single-project kinds return the files in the
  ''' project folder, or an empty array when the folder is missing. Strategy and trade-scope
  ''' projects list Boolean files before Float ones, and ITS projects list the project folder, then
  ''' Filters, then Ranks. Custom, alert, quick and internal indicator projects include .vb files,
  ''' while the others take .txt only. Plural kinds collect their projects by recursion, and enuAll
  ''' gives an empty array.
  ''' </summary>
  Public Shared Function GetScriptFilesForProject(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String) As String()
    Dim alsAll() As String = {}
    Dim alsNew() As String = {}
    Dim alsFloats() As String = {}
    Dim alsBooleans() As String = {}
    Dim nIdx As Integer

    If nCompileType = enuVBACompileProject.enuAll Then
      Return alsAll
    Else
      Select Case nCompileType
        Case enuVBACompileProject.enuGlobal
          Return GetScriptFilesGlobal()
        Case enuVBACompileProject.enuOmni_Online
          Return GetScriptFilesForSpecificType(enumVBAScriptType.enuTorbeTo, True)
        Case enuVBACompileProject.enuLists
          If Directory.Exists(UserAppPath() & "\VBA\Lists") Then
            Dim asaDirectory() As String = Directory.GetDirectories(UserAppPath() & "\VBA\Lists")
            For nIdx = 0 To asaDirectory.Length - 1
              ' The extension is stripped from each folder name, so a folder named A.B is read as
              ' project A.
              alsNew = GetScriptFilesForProject(enuVBACompileProject.enuList, Path.GetFileNameWithoutExtension(asaDirectory(nIdx)))
              ReDim Preserve alsAll(alsAll.Length + alsNew.Length - 1)
              Array.Copy(alsNew, 0, alsAll, alsAll.Length - alsNew.Length, alsNew.Length)
            Next
          End If
        Case enuVBACompileProject.enuList
          Dim sDirectory As String = UserAppPath() & "\VBA\Lists\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, False)
          End If
        Case enuVBACompileProject.enuColorChart
          Dim sDirectory As String = UserAppPath() & "\VBA\ColorCharts\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, False)
          End If
        Case enuVBACompileProject.enuTradePlan
          Dim sDirectory As String = UserAppPath() & "\VBA\TradePlans\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, False)
          End If
        Case enuVBACompileProject.enuSetup
          Dim sDirectory As String = UserAppPath() & "\VBA\Setups\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, False)
          End If
        Case enuVBACompileProject.enuDynamicTrend
          Dim sDirectory As String = UserAppPath() & "\VBA\DynamicTrends\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, False)
          End If
        Case enuVBACompileProject.enuDSSSignalRank
          Dim sDirectory As String = UserAppPath() & "\VBA\DSSSignalRanks\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, False)
          End If
        Case enuVBACompileProject.enuDSSMarketFilter
          Dim sDirectory As String = UserAppPath() & "\VBA\DSSMarketFilters\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, False)
          End If
        Case enuVBACompileProject.enuOptionTargets
          Dim sDirectory As String = UserAppPath() & "\VBA\OptionTargets"
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, False)
          End If
        Case enuVBACompileProject.enuTradeScopes
          Dim sDirectory As String = UserAppPath() & "\VBA\TradeScopes\" & sProject
          If Directory.Exists(sDirectory & "\Boolean") Then
            alsBooleans = GetScriptFiles(sDirectory & "\Boolean", False)
          End If
          If Directory.Exists(sDirectory & "\Float") Then
            alsFloats = GetScriptFiles(sDirectory & "\Float", False)
          End If

          Dim nNumFilterScript As Integer = alsBooleans.Length
          ' With 2 Boolean and 3 Float scripts the array grows to 5, and the Float paths land at
          ' indices 2 to 4.
          ReDim Preserve alsBooleans(alsBooleans.Length + alsFloats.Length - 1)
          Array.Copy(alsFloats, 0, alsBooleans, nNumFilterScript, alsFloats.Length)

          Return alsBooleans
        Case enuVBACompileProject.enuCustom
          Dim sDirectory As String = UserAppPath() & "\VBA\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, True)
          End If
        Case enuVBACompileProject.enuAlerts
          Dim sDirectory As String = UserAppPath() & "\VBA\Alerts\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, True)
          End If
        Case enuVBACompileProject.enuQuickIndicators
          Dim sDirectory As String = UserAppPath() & "\VBA\QuickIndicators\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, True)
          End If
        Case enuVBACompileProject.enuInternalIndicators
          Dim sDirectory As String = UserAppPath() & "\VBA\InternalIndicators\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, True)
          End If
        Case enuVBACompileProject.enuStrategies
          If Directory.Exists(UserAppPath() & "\VBA\Strategies") Then 'Check for Strategies directory
            Dim asaDirectory() As String = Directory.GetDirectories(UserAppPath() & "\VBA\Strategies")
            For nIdx = 0 To asaDirectory.Length - 1
              alsNew = GetScriptFilesForProject(enuVBACompileProject.enuStrategy, Path.GetFileNameWithoutExtension(asaDirectory(nIdx)))
              ReDim Preserve alsAll(alsAll.Length + alsNew.Length - 1)
              Array.Copy(alsNew, 0, alsAll, alsAll.Length - alsNew.Length, alsNew.Length)
            Next
          End If
        Case enuVBACompileProject.enuStrategy
          Dim sDirectory As String = UserAppPath() & "\VBA\Strategies\" & sProject
          If Directory.Exists(sDirectory & "\Boolean") Then
            alsBooleans = GetScriptFiles(sDirectory & "\Boolean", False)
          End If
          If Directory.Exists(sDirectory & "\Float") Then
            alsFloats = GetScriptFiles(sDirectory & "\Float", False)
          End If

          Dim nNumFilterScript As Integer = alsBooleans.Length
          ReDim Preserve alsBooleans(alsBooleans.Length + alsFloats.Length - 1)
          Array.Copy(alsFloats, 0, alsBooleans, nNumFilterScript, alsFloats.Length)

          Return alsBooleans
        Case enuVBACompileProject.enuITS
          If Directory.Exists(UserAppPath() & "\VBA\ITS") Then 'Check for ITS directory
            Dim asaDirectory() As String = Directory.GetDirectories(UserAppPath() & "\VBA\ITS")
            For nIdx = 0 To asaDirectory.Length - 1
              alsNew = GetScriptFilesForProject(enuVBACompileProject.enuITS_Specific, Path.GetFileNameWithoutExtension(asaDirectory(nIdx)))
              ReDim Preserve alsAll(alsAll.Length + alsNew.Length - 1)
              Array.Copy(alsNew, 0, alsAll, alsAll.Length - alsNew.Length, alsNew.Length)
            Next
          End If
        Case enuVBACompileProject.enuITS_Specific
          Dim sDirectory As String = UserAppPath() & "\VBA\ITS\" & sProject
          Dim alsRanks() As String = {}
          Dim alsFilters() As String = {}


          If Directory.Exists(sDirectory) Then
            alsAll = GetScriptFiles(sDirectory, False)
          End If
          If Directory.Exists(sDirectory & "\Filters") Then
            alsFilters = GetScriptFiles(sDirectory & "\Filters", False)
          End If
          If Directory.Exists(sDirectory & "\Ranks") Then
            alsRanks = GetScriptFiles(sDirectory & "\Ranks", False)
          End If

          Dim nNumFilterScript As Integer = alsAll.Length
          ReDim Preserve alsAll(alsAll.Length + alsFilters.Length + alsRanks.Length - 1)
          Array.Copy(alsFilters, 0, alsAll, nNumFilterScript, alsFilters.Length)
          Array.Copy(alsRanks, 0, alsAll, nNumFilterScript + alsFilters.Length, alsRanks.Length)

          Return alsAll
        Case enuVBACompileProject.enuStrategyWizard
          Dim sDirectory As String = UserAppPath() & "\VBA\StrategyWizard\" & sProject
          If Directory.Exists(sDirectory) Then
            Return GetScriptFiles(sDirectory, False)
          End If
        Case enuVBACompileProject.enuAll
          Return alsAll
        Case enuVBACompileProject.enuNone
          Return alsAll
        Case Else
          Return alsAll
      End Select

      Return alsAll
    End If

  End Function

#Region "Determine script types and internal structure"

  ''' <summary>
  ''' Checks if the specified directory is a global directory or not
  ''' </summary>
  ''' <param name="sDirectory">Directory to be examined</param>
  ''' <returns>True if this directory is a global directory</returns>
  Friend Shared Function IsGlobalDirectory(ByVal sDirectory As String) As Boolean
    Dim nType As enumVBAScriptType
    Dim sVBAPath As String

    sVBAPath = UserAppPath() & VBA_DIRECTORY

    ' Global folders are the kinds' folders built with an empty project, compared as full paths
    ' ignoring case.
    For nType = enumVBAScriptType.enuIndicators To enumVBAScriptType.enuNamedFormulaSignalRanking
      If StrComp(Path.GetFullPath(sDirectory), Path.GetFullPath(sVBAPath & GetScriptDirectory(nType, "")), CompareMethod.Text) = 0 Then
        Return True
      End If
    Next

    Return False
  End Function

  Private Shared Function IsReservedDirectory(ByVal sDirectory As String) As Boolean
    Return IsReservedDirectory(UserAppPath() & VBA_DIRECTORY, sDirectory)
  End Function

  ''' <summary>
  ''' Claims the folders that are not custom projects: every global kind folder, Strategies, Lists
  ''' and Temp. It also claims any folder holding a tmpVBA DLL, or whose first .txt file in GetFiles
  ''' order starts with '#NATIVE.
  ''' </summary>
  Private Shared Function IsReservedDirectory(ByVal sVBAPath As String, ByVal sDirectory As String) As Boolean
    Dim nType As enumVBAScriptType

    For nType = enumVBAScriptType.enuIndicators To enumVBAScriptType.enuNamedFormulaSignalRanking
      If StrComp(Path.GetFullPath(sDirectory), Path.GetFullPath(sVBAPath & GetScriptDirectory(nType, "")), CompareMethod.Text) = 0 Then
        Return True
      End If
    Next

    ' These are also used
    If StrComp(Path.GetFullPath(sDirectory), Path.GetFullPath(sVBAPath & VBA_STRATEGIES), CompareMethod.Text) = 0 Then
      Return True
    End If
    If StrComp(Path.GetFullPath(sDirectory), Path.GetFullPath(sVBAPath & VBA_LISTS), CompareMethod.Text) = 0 Then
      Return True
    End If
    If StrComp(Path.GetFullPath(sDirectory), Path.GetFullPath(sVBAPath & VBA_TEMPDIRECTORY), CompareMethod.Text) = 0 Then
      Return True
    End If

    If Directory.Exists(sDirectory) Then
      Dim asaName() As String = Directory.GetFiles(sDirectory, CIDE.PREFIX & "*.dll")
      If asaName.Length <> 0 Then Return True

      asaName = Directory.GetFiles(sDirectory, "*" & CIDE.VBA_EXTENSION)

      If asaName.Length <> 0 Then
        If File.ReadAllText(asaName(0)).StartsWith("'#NATIVE") Then
          Return True
        End If
      End If
    End If
    Return False
  End Function

  ''' <summary>
  ''' Deletes this app's strategy DLLs and their PDBs in sPath, except those the stats file records
  ''' for a strategy that still has an .ots file under Strategies. Names are compared without
  ''' extension. A missing PDB is no error, access-denied failures are ignored, and other delete
  ''' errors propagate. Nothing happens when the Strategies folder is missing.
  ''' </summary>
  Public Shared Sub DeleteAllVBAStrategyDLLs(ByVal sPath As String)
    Dim f_colToDelete As New SortedSet(Of String)
    If Not Directory.Exists(UserAppPath() & VBA_STRATEGIES) Then Return
    Dim di As New IO.DirectoryInfo(UserAppPath() & VBA_STRATEGIES)
    Dim aryFi As IO.FileInfo() = di.GetFiles("*.ots")
    di = New IO.DirectoryInfo(sPath)
    Dim aryDLLs As IO.FileInfo() = di.GetFiles(PREFIX & AppName() & "_Strategies*.dll")
    Dim fi As IO.FileInfo
    For Each fi In aryDLLs
      f_colToDelete.Add(Path.GetFileNameWithoutExtension(fi.Name))
    Next
    Dim f_sDll As String

    For Each fi In aryFi
      f_sDll = CIni.LoadStringFromIni(msStatsFile, "Strategies" & Path.GetFileNameWithoutExtension(fi.Name), "Dll", "")
      If f_sDll.Length > 0 Then
        f_colToDelete.Remove(Path.GetFileNameWithoutExtension(f_sDll))
      End If
    Next
    For Each f_sDllName As String In f_colToDelete
      Try
        File.Delete(sPath & "\" & f_sDllName & ".dll")
        File.Delete(sPath & "\" & f_sDllName & ".pdb")
      Catch ex As UnauthorizedAccessException
      End Try
    Next
  End Sub

  Public Shared Sub DeleteAllVBAFiles(ByVal sPath As String, ByVal sFilter As String, ByVal bDeletteStatsFile As Boolean)
    DeleteAllVBAFiles(sPath, sFilter, bDeletteStatsFile, Nothing)
  End Sub

  ''' <summary>
  ''' Empties a folder of DLLs, PDBs and .txt scripts matching the filter. With bDeletteStatsFile
  ''' the stats file is deleted too, and the current version is written straight back into a new
  ''' one, so VersionChanged then reports no change. DLLs and PDBs that a listed compiler has in use
  ''' are kept; scripts are deleted regardless.
  ''' </summary>
  Public Shared Sub DeleteAllVBAFiles(ByVal sPath As String, ByVal sFilter As String, ByVal bDeletteStatsFile As Boolean, ByVal colVBCompilers As Generic.SortedList(Of String, CVBCompiler))
    If bDeletteStatsFile AndAlso File.Exists(msStatsFile) Then
      File.Delete(msStatsFile)
      UpdateVersion()
    End If

    DeleteAllFilesWithExtension(sPath, sFilter, ".dll", colVBCompilers)
    DeleteAllFilesWithExtension(sPath, sFilter, ".pdb", colVBCompilers)
    DeleteAllFilesWithExtension(sPath, sFilter, VBA_EXTENSION, Nothing)
  End Sub

  ''' <summary>
  ''' Deletes the files matching filter plus extension, skipping any that a listed compiler has in
  ''' use and ignoring access-denied errors.
  ''' </summary>
  <DebuggerStepThrough()> _
  Private Shared Sub DeleteAllFilesWithExtension(ByVal sPath As String, ByVal sFilter As String, ByVal sExtension As String, ByVal colVBCompilers As Generic.SortedList(Of String, CVBCompiler))
    Dim oDirInfo As DirectoryInfo
    Dim aoFi As FileInfo()
    Dim nIdx As Integer
    Dim oVBCompiler As CVBCompiler
    Dim fCanDelete As Boolean

    oDirInfo = New DirectoryInfo(sPath)

    aoFi = oDirInfo.GetFiles(sFilter & sExtension)

    For nIdx = 0 To aoFi.Length - 1
      ' The extension is checked again because a search pattern with a three-letter extension also
      ' matches longer ones, so "*.dll" would catch x.dllx.
      If StrComp(Path.GetExtension(aoFi(nIdx).FullName), sExtension, CompareMethod.Text) <> 0 Then
        Continue For
      End If

      fCanDelete = True

      If Not colVBCompilers Is Nothing Then
        For Each oVBCompiler In colVBCompilers.Values
          If oVBCompiler.DLLInUse(aoFi(nIdx).FullName) Then
            fCanDelete = False
          End If
        Next
      End If

      Try
        If fCanDelete _
        Then aoFi(nIdx).Delete()

      Catch ex As UnauthorizedAccessException
        ' Can't delete so do nothing.
      End Try
    Next

  End Sub

  ''' <summary>
  ''' Returns the first free numbered path for a name with its spaces removed: the root, "_", a
  ''' counter, then the extension. The counter is a Static shared by every call in the process. It
  ''' starts at 1, advances on every try and never goes back. For example, root tmpVBAX_SetupsP with
  ''' the counter at 7 and _7.dll present gives tmpVBAX_SetupsP_8.dll and leaves the counter at 9.
  ''' sProjectName receives the root.
  ''' </summary>
  Public Shared Function VBATempFileName(ByVal sPath As String, ByVal sFileName As String, ByVal sExtension As String, ByRef sProjectName As String) As String
    Static snCount As Int32 = 1
    Dim sTemp As String
    Dim fExists As Boolean = False

    Debug.Assert(sPath.Length > 0, "sPath should have a value")
    Debug.Assert(sFileName.Length > 0, "sFileName should have a value")

    sProjectName = Replace(sFileName, " ", "")
    If Not sPath.EndsWith("\") Then
      sPath = sPath & "\"
    End If

    Do
      sTemp = sProjectName & "_" & snCount.ToString & sExtension
      snCount = snCount + 1
    Loop While File.Exists(sPath & sTemp)

    Return sPath & sTemp
  End Function

  ''' <summary>
  ''' Builds the same root as VBATempFileName, without a number, so DeleteFilesExcept can match
  ''' every build of a project.
  ''' </summary>
  Private Shared Function VBATempFileNameRoot(ByVal sFileName As String) As String
    Debug.Assert(sFileName.Length > 0, "sFileName should have a value")

    Return Replace(sFileName, " ", "")
  End Function

  ''' <summary>
  ''' Turns one script into generated code for the compiler. A line starting with '#NATIVE anywhere
  ''' in the text (a multi-line match, looser than DetermineScriptType's first-characters test)
  ''' passes the script through unchanged with an empty line map. Otherwise the kind picks the
  ''' declaration via GetProcInfo and the bar range, and CParser.Parse produces the code and fills
  ''' colLineNumbers. False with sError set means the kind is unusable, the parser threw, or it
  ''' reported failure.
  ''' </summary>
  Friend Shared Function ParseScript(ByVal sScript As String, _
                                     ByVal sPath As String, _
                                     ByRef sCode As String, _
                                     ByVal bLinkToCustom As Boolean, _
                                     ByRef sError As String, _
                                     ByRef colLineNumbers As SortedList(Of Integer, Integer), _
                                     ByVal delGetRealName As CParser.DelegateTranslateFunctionName, _
                                     ByVal delArgType As CParser.DelegateGetArgType, _
                                     ByVal delVBAArgType As CParser.DelegateGetArgType, _
                                     ByVal delIsNETConstant As CParser.DelegateIsNETConstant, _
                                     ByVal delIsNETKeyword As CParser.DelegateIsKeyWord, _
                                     ByVal delIsOmniLanguageKeyword As CParser.DelegateIsKeyWord) As Boolean
    Dim oParse As CParser
    Dim oStatus As CParseStatus
    Dim sName As String
    Dim nType As enumVBAScriptType
    Dim sStartBar As String
    Dim sEndBar As String
    Dim sDirective As String = ""
    Dim sParamID As String = ""
    Dim oType As Type
    Dim sPlotFlag As String = ""
    Dim fValidLogic As Boolean

    oParse = New CParser
    oStatus = New CParseStatus
    sError = ""
    colLineNumbers = New SortedList(Of Integer, Integer)

    ' Native scripts are always unknown to the CPU, so leave them exactly as they are
    If Regex.IsMatch(sScript, "^\s*'#NATIVE", RegexOptions.IgnoreCase Or RegexOptions.Multiline) Then
      sCode = sScript
      Return True
    End If

    sCode = ""
    sName = Path.GetFileNameWithoutExtension(sPath)
    nType = CIDE.DetermineScriptType(sPath)
    ' Lists, the four named formula kinds and technical formulas are parsed with fValidLogic
    ' False.
    fValidLogic = nType <> enumVBAScriptType.enuLists And nType <> enumVBAScriptType.enuNamedFormulas _
                  And nType <> enumVBAScriptType.enuNamedFormulaMarketState _
                  And nType <> enumVBAScriptType.enuNamedFormulaFiltering _
                  And nType <> enumVBAScriptType.enuNamedFormulaSignalRanking _
                  And nType <> enumVBAScriptType.enuTechnicalFormula

    If Not CIDE.GetProcInfo(nType, sPath, sName, sDirective, sParamID, oType, sError, sPlotFlag) Then
      Return False
    End If

    ' These bar range expressions go into the generated code as text. Stops run from one record
    ' before entry to the exit record, several project kinds run StartRec to EndRec, trades run
    ' StartRec to NumRec-1, and all other kinds run 0 to NumRec-1.
    If nType = enumVBAScriptType.enuStops Then
      ' Special Case for Stop bar start
      sStartBar = "Signal.EntryRecord - 1"
      sEndBar = "Signal.ExitRecord + 1 - 1"
    Else
      Select Case nType
        Case enumVBAScriptType.enuSetups, enumVBAScriptType.enuDynamicTrends, enumVBAScriptType.enuLists, enumVBAScriptType.enuDSSSignalRanks, enumVBAScriptType.enuDSSMarketFilters, enumVBAScriptType.enuSignals
          sStartBar = "StartRec"
          sEndBar = "EndRec"
        Case enumVBAScriptType.enuTrades
          sStartBar = "StartRec"
          sEndBar = "NumRec-1"
        Case Else
          sStartBar = "0"
          sEndBar = "NumRec-1"
      End Select
    End If

    Try
      sCode = CParser.Parse(CIDE.MODULEPREFIX & sName, sPath, sScript, sStartBar, sEndBar, bLinkToCustom, sDirective, sName, sParamID, sPlotFlag, fValidLogic, oType, sPlotFlag.Length > 0, oStatus, colLineNumbers, delGetRealName, delArgType, delVBAArgType, delIsNETConstant, delIsNETKeyword, delIsOmniLanguageKeyword)
    Catch e As Exception
      ' A parser exception is logged with the script text and becomes an internal compiler error
      ' in sError, so ParseDLL carries on with the project's other scripts.
      Log("CParser.Parse (" & sName & "): " & e.Message)
      Log("=== Script parsed:" & vbNewLine & sScript & vbNewLine & "=== end script")
      LogError(New ApplicationException("Parsing errors: " & sName, e), Err.Number, Err.Description, True)
      sError += modLocalize.TL("Internal compiler error: " & e.Message) & vbNewLine
      Return False
    End Try

    If Not oStatus.bOK Then
      sError = oStatus.sErrorMsg
      Return False
    End If

    Return True
  End Function

  Public Shared Function GetProcInfo(ByVal nScriptType As enumVBAScriptType, ByVal sPath As String, ByVal sFileName As String, ByRef sProcDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type, ByRef sError As String, ByRef sPlotFlag As String) As Boolean
    ' The following are fragments and need to be assembled into an equivalent .Net function
    Select Case nScriptType
      Case enumVBAScriptType.enuIndicators
        ' public Function {FunctionName}(ByVal oLogic as CLogicTrades, ByVal nStartRec as integer, ByVal nEndRec as integer) as integer
        CVBAIndicator.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuStops
        CVBAStop.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuSystems
        CVBASystem.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuSignals, enumVBAScriptType.enuFilters, enumVBAScriptType.enuITSFilter, enumVBAScriptType.enuITS, enumVBAScriptType.enuStrategyWizard
        CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuTrades, enumVBAScriptType.enuITSRank
        CVBAFuncFloat.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuColorCharts
        CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuTradePlans
        CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuSetups
        CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuDynamicTrends
        CVBAFuncFloat.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuDSSMarketFilters
        CVBAIndicator.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuDSSSignalRanks
        CVBAIndicator.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuOptionTargets
        CVBAFuncFloat.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuTradeScopesFloat
        CVBAFuncFloat.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuTradeScopesBoolen
        CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuLists
        CVBATechnicalFormula.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType)
      Case enumVBAScriptType.enuAlerts
        CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuQuickIndicator
        CVBAIndicator.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuInternalIndicator
        CVBAIndicator.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)
      Case enumVBAScriptType.enuNamedFormulas, enumVBAScriptType.enuNamedFormulaMarketState, enumVBAScriptType.enuNamedFormulaFiltering
        ' For a file MyRule this gives "Public Function MyRule() As Boolean()"; the signal-ranking
        ' kind below returns Single().
        sProcDeclaration = "Public Function _NamedFormula() As Boolean()".Replace("_NamedFormula", sFileName)
        sParamID = ""

        oReturnType = GetType(Boolean())
      Case enumVBAScriptType.enuNamedFormulaSignalRanking
        sProcDeclaration = "Public Function _NamedFormula() As Single()".Replace("_NamedFormula", sFileName)
        sParamID = ""

        oReturnType = GetType(Single())
      Case enumVBAScriptType.enuUnknown
        sError = "Line 1, " & modLocalize.TL("Script type needs to be defined (e.g. #Indicator, #System, etc).") & vbNewLine
        Return False
      Case enumVBAScriptType.enuTorbeTo
        sError = "Line 1, " & modLocalize.TL("ParseScript: Script Type not implemented! (TorbeTo)") & vbNewLine
        Return False
      Case Else
        sError = "Line 1, " & modLocalize.TL("ParseScript: Script Type not implemented!") & vbNewLine
        Return False
    End Select

    Return True
  End Function

  Public Shared Function SaveScript(ByVal nType As enumVBAScriptType, ByVal sProject As String, ByVal sFileName As String, ByVal sScript As String, ByVal bOverwrite As Boolean) As String
    Return SaveScript(nType, sProject, sFileName, sScript, bOverwrite, False)
  End Function

  ''' <summary>
  ''' Writes a script into its kind's folder, creating the folder if needed, and returns the full
  ''' path. A name containing neither .txt nor .vb anywhere gets .txt appended. With bOverwrite, an
  ''' existing file is rewritten only when forced or when its text differs, which leaves its write
  ''' time, and so IsOutdatedDLL's answer, unchanged for identical text. Without bOverwrite, an
  ''' existing file is left alone.
  ''' </summary>
  Public Shared Function SaveScript(ByVal nType As enumVBAScriptType, ByVal sProject As String, ByVal sFileName As String, ByVal sScript As String, ByVal bOverwrite As Boolean, ByVal bForceOverwrite As Boolean) As String
    Dim sScriptPath As String

    If sFileName.IndexOf(VBA_EXTENSION) = -1 AndAlso sFileName.IndexOf(VBNET_EXTENSION) = -1 Then
      sFileName = sFileName & VBA_EXTENSION
    End If

    ' Save the script in the VBA directory
    sScriptPath = UserAppPath() & VBA_DIRECTORY & GetScriptDirectory(nType, sProject) & "\"

    ' Create the VBA directory if it doesn't exist yet.
    If Not Directory.Exists(sScriptPath) Then
      Directory.CreateDirectory(sScriptPath)
    End If

    sScriptPath += sFileName

    If bOverwrite Then
      If File.Exists(sScriptPath) Then
        If bForceOverwrite OrElse File.ReadAllText(sScriptPath) <> sScript Then
          CFile.Save(sScriptPath, sScript)
        End If
      Else
        CFile.Save(sScriptPath, sScript)
      End If
    Else
      If Not File.Exists(sScriptPath) Then
        CFile.Save(sScriptPath, sScript)
      End If
    End If

    Return sScriptPath
  End Function

  'Get full path of script file
  Public Shared Function GetScriptFile(ByVal nType As enumVBAScriptType, ByVal sProject As String, ByVal sFileName As String) As String
    Dim sScriptPath As String

    If sFileName.IndexOf(VBA_EXTENSION) = -1 AndAlso sFileName.IndexOf(VBNET_EXTENSION) = -1 Then
      sFileName = sFileName & VBA_EXTENSION
    End If

    sScriptPath = UserAppPath() & VBA_DIRECTORY & GetScriptDirectory(nType, sProject) & "\"

    sScriptPath += sFileName

    Return sScriptPath
  End Function

  ' Delete the script from the VBA directory
  Public Overloads Shared Function DeleteScript(ByVal sFileName As String, ByVal nType As enumVBAScriptType, ByVal sProject As String) As Boolean
    Dim sScriptPath As String
    Dim sRightParsedScriptPath As String

    If sFileName Is Nothing OrElse sFileName.Trim.Length = 0 Then
      Return False
    End If

    If Path.GetExtension(sFileName).Length = 0 Then
      sFileName = sFileName & VBA_EXTENSION
    End If
    sScriptPath = UserAppPath() & VBA_DIRECTORY & GetScriptDirectory(nType, sProject) & "\" & sFileName

    ' Also delete the parsed copy of the script
    sRightParsedScriptPath = GetRightParsedFilePath(sScriptPath)
    If File.Exists(sScriptPath) Then
      Try
        File.Delete(sScriptPath)

        If File.Exists(sRightParsedScriptPath) Then
          File.Delete(sRightParsedScriptPath)
        End If
        Return True
      Catch ex As Exception
        Return False
      End Try
    Else
      Debug.Assert(False)
    End If
  End Function

  ''' <summary>
  ''' Deletes the script, and then, if asked and the kind has a ProgID, tells every subscriber in
  ''' priority order. It returns False only when the deletion itself failed.
  ''' </summary>
  Public Overloads Function DeleteScript(ByVal sFileName As String, ByVal nType As enumVBAScriptType, ByVal sProject As String, ByVal bNotifySubscribers As Boolean) As Boolean
    Dim sVBAExportName As String

    If Not CIDE.DeleteScript(sFileName, nType, sProject) Then
      Return False
    End If

    If Not bNotifySubscribers Then
      Return True
    End If

    sVBAExportName = GetVBAProgID(sFileName, nType)

    If sVBAExportName = String.Empty Then
      Return True
    End If

    For nPriority As enumNotifyPriority = enumNotifyPriority.Highest To enumNotifyPriority.Lowest Step -1
      For Each oNotify As IOTVBAScriptNotify In mcolNotify.Values
        If oNotify.VBAScriptNotifyPriority = nPriority Then
          oNotify.VBAScriptDeleted(nType, sVBAExportName)
        End If
      Next
    Next

    Return True
  End Function

  ' Delete the script project in the VBA directory
  ' Must be checked before run
  Public Shared Sub DeleteProjectScripts(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal colExceptFiles As HashSet(Of String))
    Dim asFiles() As String
    Dim nIdx As Integer
    Dim asFile() As String
    Dim sProjectSafePath As String = sProject.Replace(" ", "_")
    Dim sProjectFix As String = ScriptNameFix(sProject)
    asFiles = GetScriptFilesForProject(nCompileType, sProject)

    For nIdx = 0 To asFiles.Length - 1
      asFile = Split(asFiles(nIdx), "\")

      If Not (Not asFile(asFile.Length - 1).ToUpper.StartsWith("__" & sProject.ToUpper & "__") AndAlso _
          Not asFile(asFile.Length - 1).ToUpper.StartsWith("_" & sProject.ToUpper & "_") AndAlso _
          Not asFile(asFile.Length - 1).ToUpper.StartsWith("__" & sProjectSafePath.ToUpper & "__") AndAlso _
          Not asFile(asFile.Length - 1).ToUpper.StartsWith("_" & sProjectSafePath.ToUpper & "_") AndAlso _
          Not asFile(asFile.Length - 1).ToUpper.StartsWith("__" & sProjectFix.ToUpper & "__")) _
          OrElse asFile(asFile.Length - 1).ToUpper.StartsWith("_" & sProjectFix.ToUpper & "_") Then
        If colExceptFiles Is Nothing OrElse Not colExceptFiles.Contains(asFiles(nIdx)) Then
          DeleteScriptWithFullPath(asFiles(nIdx))
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Deletes the project's root folder and everything in it. For plural kinds that root holds every
  ''' project of the kind, so enuStrategies removes all strategies. Errors are reported, not thrown,
  ''' and temp files and stats are left as they are.
  ''' </summary>
  Public Shared Sub DeleteProject(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String)
    Try
      Dim sProjectPath As String = GetProjectRootDirectory(nCompileType, sProject)
      If sProjectPath <> String.Empty AndAlso Directory.Exists(sProjectPath) Then
        Directory.Delete(sProjectPath, True)
      End If
    Catch e As Exception
      Report(modLocalize.TL("Failed to delete %1: %2", sProject, e.Message))
    End Try
  End Sub

  ''' <summary>
  ''' Works like DeleteScript but takes a full path; a missing file returns False without an
  ''' assertion.
  ''' </summary>
  Public Shared Function DeleteScriptWithFullPath(ByVal sPath As String) As Boolean
    Dim sRightParsedScriptPath As String

    If sPath Is Nothing OrElse sPath.Trim.Length = 0 Then
      Return False
    End If
    ' Also delete the parsed copy of the script
    sRightParsedScriptPath = GetRightParsedFilePath(sPath)
    If File.Exists(sPath) Then
      Try
        File.Delete(sPath)

        If File.Exists(sRightParsedScriptPath) Then
          File.Delete(sRightParsedScriptPath)
        End If

        Return True
      Catch ex As Exception
        Return False
      End Try
    Else
    End If
  End Function

  ''' <summary>
  ''' Collects project names from the source files with the given extension in sSourceFolder and
  ''' passes them on as the set to keep. Nothing is deleted when that folder is missing or has no
  ''' such file.
  ''' </summary>
  Public Shared Sub CleanupTempProjectFiles(ByVal nCompileType As enuVBACompileProject, ByVal sSourceFolder As String, ByVal colScriptsFilesId As Generic.List(Of String), ByVal sFileExtenstion As String)
    ' assume user (.txt!) projects under the same root
    If sSourceFolder = String.Empty OrElse Not Directory.Exists(sSourceFolder) Then Return
    Dim asEntries() As String = Directory.GetFiles(sSourceFolder, "*" & sFileExtenstion)
    If asEntries.Length = 0 Then Return
    Dim COLsProjects As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ' Get project names even if it's file or folder based
    Dim sFileName As String
    sFileExtenstion = sFileExtenstion.ToUpper
    For Each sEntry As String In asEntries
      ' The extension may span dots: with ".ez.txt", Trend.ez.txt gives Trend. A file the pattern
      ' found that doesn't end with the extension keeps its name minus only the last extension.
      If sEntry.ToUpper.EndsWith(sFileExtenstion) Then
        sFileName = Path.GetFileName(sEntry)
        COLsProjects.Add(sFileName.Remove(sFileName.Length - sFileExtenstion.Length))
      Else
        COLsProjects.Add(Path.GetFileNameWithoutExtension(sEntry))
      End If
    Next
    CleanupTempProjectFiles(nCompileType, colScriptsFilesId, COLsProjects)
  End Sub

  ''' <summary>
  ''' For every project folder under the kind's root that is not in colToKeep, it deletes the
  ''' folder, every temp DLL of that project, and the temp .txt files whose names contain the fixed
  ''' project name, an underscore and a listed marker. An empty marker takes all of that project's
  ''' temp scripts. Each failure is logged and the rest go on.
  ''' </summary>
  Public Shared Sub CleanupTempProjectFiles(ByVal nCompileType As enuVBACompileProject, ByVal colScriptsFilesId As Generic.List(Of String), ByVal colToKeep As HashSet(Of String))
    ' Delete interpretation files got when going back to txt files or not used sgs, assumed they are at same folder
    Try
      Dim sActualsNamesPath As String = GetProjectRootDirectory(nCompileType, String.Empty)
      If sActualsNamesPath = String.Empty OrElse Not Directory.Exists(sActualsNamesPath) Then Return
      Dim asEntries() As String = Directory.GetDirectories(sActualsNamesPath)
      If asEntries.Length = 0 Then Return
      Dim sProjectName As String
      Dim asFiles() As String
      Dim sPathTemp As String = UserAppPath() & "\VBA\Temp"
      Dim sTempArg As String
      Dim sFileArg As String
      Dim sProjectAlreadyCompiledRoot As String
      Dim sProjectRoot As String
      For Each sEntry As String In asEntries
        sProjectName = Path.GetFileName(sEntry)
        If colToKeep.Contains(sProjectName) Then
          Continue For
        End If
        ' Delete the project direcory
        Try
          Directory.Delete(sEntry, True)
        Catch e As Exception
          Log("Failed to delete project directory " & sEntry)
        End Try
        ' Delete all temp project files (dlls and scripts)
        sProjectAlreadyCompiledRoot = VBATempFileName(sPathTemp, PREFIX & AppName() & "_" & MakeVBAProject(nCompileType, sProjectName), ".dll", sProjectRoot)
        ' Admits parsed odd(i) and output scripts
        sTempArg = sProjectRoot & "_*.dll"
        ' Delete all compiled projects obsolete
        asFiles = Directory.GetFiles(sPathTemp, sTempArg)
        ' VBATempFileName is called for the root it returns, which also advances its counter. For
        ' kind enuSetups and project "A B" with app name X, the root is tmpVBAX_SetupsAB and this
        ' loop deletes tmpVBAX_SetupsAB_*.dll.
        For Each sFileDll As String In asFiles
          Try
            File.Delete(sFileDll)
          Catch e As Exception
            Log("Failed to delete project temp DLL " & sFileDll)
          End Try
        Next
        For Each sScriptFileId As String In colScriptsFilesId
          ' Delete scripts not used like original and parsed scripts when moving to or from sgs, sg and txt representations
          sFileArg = "*" & ScriptNameFix(sProjectName) & "_" & sScriptFileId & "*.txt"
          ' For project P and marker _Column_ the pattern is *P__Column_*.txt; the empty marker
          ' gives *P_*.txt.
          asFiles = Directory.GetFiles(sPathTemp, sFileArg)
          For Each sFileScript As String In asFiles
            Try
              File.Delete(sFileScript)
            Catch e As Exception
              Log("Failed to delete project temp script file " & sFileScript)
            End Try
          Next
        Next
      Next
    Catch e As Exception
      Report(modLocalize.TL("Failed to delete %1: %2", nCompileType.ToString, e.Message))
    End Try
  End Sub

  ''' <summary>
  ''' Gets the path of the parsed copy of a script by replacing the folder
  ''' below '\VBA' with '\Temp', which is the parsed scripts folder
  ''' </summary>
  ''' <param name="sFullPath"> script path</param>
  ''' <returns>the parsed script path in the '\Temp' folder</returns>
  ''' <remarks></remarks>
  Private Shared Function GetRightParsedFilePath(ByVal sFullPath As String) As String
    ' For C:\U\VBA\Strategies\P\Boolean\x.txt, everything between \VBA and the last backslash,
    ' here \Strategies\P\Boolean, becomes \Temp, giving C:\U\VBA\Temp\x.txt, the path ParseDLL
    ' writes.
    Dim nLastIndexOf As Integer = sFullPath.LastIndexOf("\"c)
    Dim nIndexOfVBA As Integer = InStr(sFullPath, "\VBA\", CompareMethod.Text) - 1
    Dim sFirstFunctionTest As String = sFullPath.Substring(nIndexOfVBA + VBA_DIRECTORY.Length, _
                                                           nLastIndexOf - nIndexOfVBA - VBA_DIRECTORY.Length)
    Return sFullPath.Replace(sFirstFunctionTest, VBA_TEMPDIRECTORY)
  End Function

  ''' <summary>
  ''' Deletes each script named in the error entries from the kind's folder and returns True if any
  ''' was deleted. A Nothing array returns Nothing, which is False as a Boolean.
  ''' </summary>
  Public Shared Function DeleteFailedScripts(ByVal aoErrMsg() As CIDE.VBAErrorMsg, ByVal nType As enumVBAScriptType, ByVal sProject As String) As Boolean
    Dim nIdx As Integer
    Dim fRet As Boolean

    If aoErrMsg Is Nothing Then
      Return Nothing
    End If

    For nIdx = 0 To aoErrMsg.Length - 1
      fRet = fRet Or DeleteScript(aoErrMsg(nIdx).sName, nType, sProject)
    Next

    Return fRet
  End Function

  ' Deletes the numbered files of the given root, except the one given
  Private Sub DeleteFilesExcept(ByVal sPath As String, ByVal sRoot As String, ByVal sExceptRoot As String)
    Dim asFiles() As String = Directory.GetFiles(sPath, sRoot & "*.*", IO.SearchOption.TopDirectoryOnly)
    sExceptRoot = Path.GetFileNameWithoutExtension(sExceptRoot)
    For nIdx As Integer = 0 To asFiles.Length - 1
      Dim sFilename As String = Path.GetFileNameWithoutExtension(asFiles(nIdx))
      ' A file is kept when it is the given one, when its name is no longer than the root, or when
      ' what follows the root is not numeric to IsNumeric. A longer project name that starts with
      ' the root, such as SetupsAB for root SetupsA, is therefore kept unless its remainder is
      ' numeric.
      If String.Compare(sFilename, sExceptRoot, True) <> 0 AndAlso sRoot.Length < sFilename.Length AndAlso IsNumeric(sFilename.Substring(sRoot.Length)) Then
        Try
          File.Delete(asFiles(nIdx))
        Catch e As Exception
          Log("Failed to delete {0}: {1}.", asFiles(nIdx), e.ToString)
        End Try
      End If
    Next
  End Sub

  ''' <summary>
  ''' Checks a proposed script name and returns False, with a message box, at the first failure. The
  ''' failures are: characters FileNameFixup changes, a name ScriptNameFix changes, a .NET keyword
  ''' or constant, a language keyword, or a leading digit. Because ScriptNameFix doubles
  ''' underscores, any name with an underscore fails the second test; My_Ind becomes My__Ind. goIDE
  ''' must be set.
  ''' </summary>
  Public Shared Function SafeVBAName(ByVal sName As String) As Boolean
    Dim sNewName As String

    sNewName = FileNameFixup(sName)
    If sNewName <> sName Then
      MsgBox(modLocalize.TL("'%1' is an invalid filename! Filenames cannot include the characters \/:?*""<>|", sName), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid filename"))
      Return False
    End If
    Dim sNewFunctionName As String = CIDE.ScriptNameFix(sNewName)
    If sNewName <> sNewFunctionName Then
      MsgBox(modLocalize.TL("'%1' is an invalid VB.Net name!\nVB.Net names can only contain letters, and numbers, and must start with a letter.", sName), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid VB.Net name"))
      Return False
    End If
    If TextEditorControl.IsValidDotNetKeyWord(sNewFunctionName) = True Then
      MsgBox(modLocalize.TL("'%1' is a reserved .Net keyword.", sName), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid file name"))
      Return False
    End If
    Dim oType As Type
    If goIDE.IsNETConstant(sNewFunctionName, oType) = True Then
      MsgBox(modLocalize.TL("'%1' is a reserved .Net keyword.", sName), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid file name"))
      Return False
    End If
    If goIDE.IsOmniLanguageKeyword(sNewFunctionName) = True Then
      MsgBox(modLocalize.TL("'%1' is a reserved keyword in OmniLanguage.", sName), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid file name"))
      Return False
    End If
    If IsDalrizaKeyword(sNewFunctionName) = True Then
      MsgBox(modLocalize.TL("'%1' is a reserved keyword in OmniLanguage.", sName), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid file name"))
      Return False
    End If

    If InStr("0123456789", sNewName.Substring(0, 1), CompareMethod.Text) > 0 Then
      ' Can't start with a number
      MsgBox(modLocalize.TL("'%1' is an invalid function name! Function names cannot start with a number.", sName), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid function name"))
      Return False
    End If

    Return True
  End Function

  ''' <summary>
  ''' This function will be called to build an Quick Indicator based on the indicator formula
  ''' </summary>
  ''' <param name="sIndicatorName">indicator name</param>
  ''' <param name="sIndicatorFormula">indicator formula</param>
  ''' <param name="bCompile">indicates whether to compile the Quick Indicator</param>
  ''' <returns>return true if the indicator is successfully built and compiled</returns>
  ''' <remarks>the formula is retrieved from grid which is a point data series</remarks>
  Public Overloads Function BuildQuickIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, ByVal bCompile As Boolean) As Boolean Implements ICIDE.BuildQuickIndicator
    Dim sIndicatorScript As String
    Dim sErrorLog As String
    Dim asaErrMsg() As CIDE.VBAErrorMsg
    Dim sMsg As String

    ' The script wraps the formula as a single-value indicator: the trimmed formula is assigned to
    ' fValue, which is returned.
    sIndicatorScript = "#Indicator" & vbNewLine & vbNewLine & _
                       "Dim fValue As Single" & vbNewLine & vbNewLine & _
                       "fValue = " & sIndicatorFormula.Trim & vbNewLine & _
                       "Return fValue"

    SaveScript(enumVBAScriptType.enuQuickIndicator, String.Empty, sIndicatorName & VBA_EXTENSION, sIndicatorScript, True)

    If Not bCompile Then
      Return True
    End If

    ' A forced build of the quick-indicator project. Any error text at all counts as failure, and
    ' the new script is then deleted with subscribers told.
    CIDE.GetInstance.Compile(enuVBACompileProject.enuQuickIndicators, String.Empty, False, False, False, True, Nothing, sErrorLog)

    ' The quick indicator fails to compile
    If Not sErrorLog Is Nothing AndAlso sErrorLog.Trim.Length > 0 Then
      Try
        ' A log that can't be read into entries still gives a message naming the file.
        asaErrMsg = CIDE.GetFailedFileVBAErrorMsg(sErrorLog)
        sMsg = CIDE.ConvertErrorMsgIntoString(asaErrMsg, False, True, "Quick Indicator")
      Catch e As Exception
        Log("ErrorLog:" & vbNewLine & sErrorLog)
        LogException(e, False)
        sMsg = sIndicatorName & ".txt" & vbNewLine & "Unknown error."
      End Try

      MsgBox(modLocalize.TL("The following files have compiling errors: " & vbNewLine & sMsg), MsgBoxStyle.Exclamation, modLocalize.TL("Compile errors"))

      goIDE.DeleteScript(sIndicatorName, enumVBAScriptType.enuQuickIndicator, String.Empty, True)

      Return False
    End If

    Return True
  End Function

  ''' <summary>
  ''' This function will be called to build an Internal Indicator based on the internal indicator formula
  ''' </summary>
  ''' <param name="sIndicatorName">indicator name</param>
  ''' <param name="sIndicatorFormula">indicator formula</param>
  ''' <param name="bCompile">indicates whether to compile the Internal Indicator</param>
  ''' <param name="sErrors">contain the error list for failed compile</param>
  ''' <returns>return true if the internal indicator is successfully built and compiled</returns>
  Public Overloads Function BuildInternalIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, ByVal bCompile As Boolean, ByRef sErrors As String) As Boolean Implements ICIDE.BuildInternalIndicator
    Dim sIndicatorScript As String
    Dim sErrorLog As String
    Dim asaErrMsg() As CIDE.VBAErrorMsg

    sIndicatorScript = GetInternalIndicatorCode(sIndicatorFormula)

    SaveScript(enumVBAScriptType.enuInternalIndicator, String.Empty, sIndicatorName & VBA_EXTENSION, sIndicatorScript, True)

    If Not bCompile Then
      Return True
    End If

    ' Add the indicator to the list of searchables before compiling to avoid duplicate compiles
    If mcolInternalIndicators.ContainsKey(sIndicatorScript) Then
      mcolInternalIndicators.Remove(sIndicatorScript)
    End If
    mcolInternalIndicators.Add(sIndicatorScript, sIndicatorName)
    If Not mcolInternalIndicatorNames.Contains(sIndicatorName) Then
      mcolInternalIndicatorNames.Add(sIndicatorName)
    End If

    CIDE.GetInstance.Compile(enuVBACompileProject.enuInternalIndicators, String.Empty, False, False, False, True, Nothing, sErrorLog)

    ' The internal indicator fails to compile
    If Not sErrorLog Is Nothing AndAlso sErrorLog.Trim.Length > 0 Then
      Try
        asaErrMsg = CIDE.GetFailedFileVBAErrorMsg(sErrorLog)
        sErrors = CIDE.ConvertErrorMsgIntoString(asaErrMsg, False, True, "Quick Indicator")
      Catch e As Exception
        Log("ErrorLog:" & vbNewLine & sErrorLog)
        LogException(e, False)
        sErrors = sIndicatorName & ".txt" & vbNewLine & "Unknown error."
      End Try

      mcolInternalIndicators.Remove(sIndicatorScript)
      mcolInternalIndicatorNames.Remove(sIndicatorName)

      ' Deleting with notification tells subscribers that the indicator's ProgID is gone.
      goIDE.DeleteScript(sIndicatorName, enumVBAScriptType.enuInternalIndicator, String.Empty, True)

      Return False
    End If

    Return True
  End Function

  ''' <summary>
  ''' Looks up the internal indicator with the given formula. If none exists yet,
  ''' a new unused name is made from the name base and a number.
  ''' </summary>
  ''' <param name="sIndicatorFormula">Internal indicator formula</param>
  ''' <param name="sIndicatorNameBase">Internal indicator name base. This value will be suffixed by a number to guarantee unique indicator name</param>
  ''' <param name="sIndicatorName">This is an out parameter and will contain the reference name of the internal indicator</param>
  ''' <returns>True if returning an existing name and false if returning a new name</returns>
  Private Function GetInternalIndicatorName(ByVal sIndicatorFormula As String, ByVal sIndicatorNameBase As String, ByRef sIndicatorName As String) As Boolean Implements ICIDE.GetInternalIndicatorName
    ' Load the internal indicators once
    If Not mbInternalIndicatorsLoaded Then
      mbInternalIndicatorsLoaded = True
      LoadInternalIndicators()
    End If

    Dim sScript As String = GetInternalIndicatorCode(sIndicatorFormula)

    If Not mcolInternalIndicators.TryGetValue(sScript, sIndicatorName) Then
      ' No internal indicator found with the same formula, so get a new name
      Dim nCounter As Integer = 1
      sIndicatorName = sIndicatorNameBase & nCounter
      Do While mcolInternalIndicatorNames.Contains(sIndicatorName)
        nCounter += 1
        sIndicatorName = sIndicatorNameBase & nCounter
      Loop

      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Called when the user indicates the internal indicator is used. Simply for the purpose of
  ''' keeping the script so it will not be immediately deleted even if not used any longer
  ''' </summary>
  ''' <param name="sIndicatorName">name of the indicator to be saved</param>
  Public Sub TouchInternalIndicator(ByVal sIndicatorName As String) Implements ICIDE.TouchInternalIndicator
    Dim sScriptPath As String
    Dim nType As enumVBAScriptType = enumVBAScriptType.enuInternalIndicator

    sScriptPath = UserAppPath() & VBA_DIRECTORY & GetScriptDirectory(nType, "") & "\" & sIndicatorName & VBA_EXTENSION

    ' A fresh write time keeps LoadInternalIndicators from deleting the script for another ten
    ' days. It also makes the script newer than the internal-indicator DLL, so IsOutdatedDLL
    ' reports that project outdated at its next build.
    If Not File.Exists(sScriptPath) Then
      Return
    End If

    ' Set the last access time
    File.SetLastWriteTime(sScriptPath, DateTime.Now)
  End Sub

  ''' <summary>
  ''' Loads the internal indicators each time the ids has been generated and after the compile has run once
  ''' </summary>
  ''' <remarks>mcolInternalIndicators and mcolInternalIndicatorNames only get set once</remarks>
  Private Sub LoadInternalIndicators()
    ' Scans the internal-indicator scripts. Scripts not written for more than ten days are
    ' deleted, empty ones are ignored, and the rest are mapped from their full text to their file
    ' name. A later file whose text was already seen is skipped after a debug assertion, so the
    ' first one in scan order keeps the formula.
    Dim scripts As String() = GetScriptFiles(enumVBAScriptType.enuInternalIndicator)
    Dim internalIndicatorFormula As String
    Dim internalIndicatorName As String

    mcolInternalIndicators.Clear()
    mcolInternalIndicatorNames.Clear()

    For Each script As String In scripts
      If Now.Subtract(File.GetLastWriteTime(script)).TotalDays > 10 Then
        ' This indicator has not been used for over 10 days, so can be deleted
        Try
          File.Delete(script)
        Catch e As Exception
          Log("Failed to delete internal indicator " & script & " :" & e.Message)
        End Try
        Continue For
      End If
      internalIndicatorFormula = File.ReadAllText(script)

      If internalIndicatorFormula.Trim = String.Empty Then
        ' Ignore this script
        Continue For
      End If

      If mcolInternalIndicators.ContainsKey(internalIndicatorFormula) Then
        ' Same formula, so it must be an old script that should be deleted
        Debug.Assert(False)

        Continue For
      End If

      internalIndicatorName = Path.GetFileNameWithoutExtension(script)

      mcolInternalIndicators.Add(internalIndicatorFormula, internalIndicatorName)
      mcolInternalIndicatorNames.Add(internalIndicatorName)
    Next
  End Sub

  ''' <summary>
  ''' The only place that builds internal indicator script text, so BuildInternalIndicator and
  ''' GetInternalIndicatorName form equal keys for equal formulas. The formula " Close * 2 " gives
  ''' the line fValue = Close * 2.
  ''' </summary>
  Private Function GetInternalIndicatorCode(ByVal sIndicatorFormula As String) As String
    Dim sIndicatorScript As String = "#Indicator" & vbNewLine & vbNewLine & _
                       "Dim fValue As Single" & vbNewLine & vbNewLine & _
                       "fValue = " & sIndicatorFormula.Trim & vbNewLine & _
                       "Return fValue"

    Return sIndicatorScript
  End Function

  ''' <summary>
  ''' Parses stats values. Surrounding blanks, a leading sign and the current culture's group
  ''' separators are accepted, decimals are not, and anything else throws FormatException. Where the
  ''' comma groups digits, " -1,234 " gives -1234.
  ''' </summary>
  Private Shared Function ParseLong(sValue As String) As Long
    Return Long.Parse(sValue, NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowThousands)
  End Function

  ''' <summary>
  ''' Applies the same rules for Integer; a value outside its range throws OverflowException.
  ''' </summary>
  Private Shared Function ParseInteger(sValue As String) As Integer
    Return Integer.Parse(sValue, NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowThousands)
  End Function

#End Region

#End Region

End Class
