' Builds and keeps module-wide registries of the plug-in types the engine can use: indicators,
' stops, systems and strategy blocks. Each Initialize routine resets its collections and loads the
' built-in DLL first, raising a critical error if that registered nothing, and then scans the
' Plugins and user SDK folders for .nsl files. The per-DLL loaders enumerate the types that derive
' from a base class and create one instance of each. They reject invalid or duplicate names and
' record name to ProgID, ProgID to path, and name to live object. Per-file counts accumulate in
' the caller's colPaths, and a file that cannot be enumerated is renamed with an
' .IncompatibleVersion suffix. Terminate routines dispose the live objects, and the lookup
' functions translate between names and ProgIDs.
Option Strict Off
Option Explicit On
Imports System.Activator
Imports System.IO
Imports CallaRo
Imports PelviLix

Public Module modSDK
	
	'PUBLIC:
	
	Public gcolAllStops As SortedList '(of name, ProgID)
	Friend gcolAllStopsPath As SortedList '(of ProgID, path)
	Public gcolAllStopObjects As SortedList(Of String, CallaRo.CPlottableBase) '(of name, CStopBase)
	
	Friend gcolAllFilters As SortedList '(of name, ProgID)
	Friend gcolAllfiltersPath As SortedList '(of ProgID, path)
	
	Public gcolAllIndicators As SortedList '(of name, ProgID)
	''' <summary>
	''' Maps indicator short name to ProgID; when several indicators share a short name, the first
	''' one registered keeps the entry.
	''' </summary>
	Public gcolAllIndicatorsByShortName As SortedList
	Friend gcolAllIndicatorsPath As SortedList '(of ProgID, path)
	Public gcolAllIndicatorObjects As SortedList(Of String, CallaRo.CPlottableBase) '(of name, CIndicatorBase)
	
	Public gcolAllSystems As SortedList '(of name, ProgID)
	Friend gcolAllSystemsPath As SortedList '(of ProgID, path)
	Public gcolAllSystemObjects As SortedList(Of String, CallaRo.CPlottableBase) '(of shortname, CSystemBase)
	
	''' <summary>
	''' Read by the two lookup functions for the measurement plot type; nothing in this module
	''' assigns it.
	''' </summary>
	Public gcolAllMeasurements As SortedList
	Friend gcolAllMeasurementsPath As SortedList '(of ProgID, path)
	
	Public gcolAllOmniFundsMethods As SortedList
	Friend gcolAllOmniFundsMethodsPath As SortedList '(of ProgID, path)
	
	Public gcolAllStrategyBlocks As SortedList(Of String, String) '(of name, ProgID)
	Friend gcolAllStrategyBlocksPath As SortedList(Of String, String) '(of ProgID, path)
	
	''' <summary>
	''' Shared by the indicator and system loaders and never cleared, so each library ID triggers at
	''' most one activation prompt while the process runs, however many types or files carry it.
	''' </summary>
	Private mcolPromptedForKey As New List(Of Integer) 'collection containing the systemId's for which we already prompted the user for an activation key.
	
	''' <summary>
	''' Passed to each library's InitError in GetLibraryByPath, so SetLogFileName must be called
	''' before any Initialize routine for libraries to receive it.
	''' </summary>
	Private msLogFileName As String
	Public Sub SetLogFileName(ByVal sLogFileName As String)
		msLogFileName = sLogFileName
	End Sub
	
	''' <summary>
	''' Asks SafeGetObject for the TLI.TLIApplication object with an empty path; a Nothing result is
	''' logged and then escalated through CriticalError.
	''' </summary>
	Public Sub ValidateTLIIsInstalled()
		Dim TLI As Object 'Type library information objects
		
		TLI = SafeGetObject("", "TLI.TLIApplication")
		
		If TLI Is Nothing Then
			'This usually means the library is not registered.
			Log("TLI.TLIApplication not found! Can't use VB system libraries!")
			CriticalError("TLI.TLIApplication (tlbinfo32.dll) not found! Reinstall the product, or contact technical support!")
		End If
	End Sub
	
	''' <summary>
	''' Tests the upper-cased file name's suffix, so "Foo.NSL.dll" gives True while "Foo.dll" or
	''' "Foo.nsl" give False.
	''' </summary>
	Private Function IsDotNetPlugIn(ByVal sPath As String) As Boolean
		Dim sFilename As String
		
		sFilename = System.IO.Path.GetFileName(sPath)
		Return sFilename.ToUpper.EndsWith(".NSL.DLL")
	End Function
	
	''' <summary>
	''' Appends each value with a trailing ", " and then cuts the last two characters, so {1.5, 2}
	''' gives "1.5, 2" and an empty array gives "". CStr formats with the current culture, so a
	''' decimal comma can appear inside a value.
	''' </summary>
	Public Function Parameters2String(ByVal afParams() As Single) As String
		Dim n As Integer
		
		Parameters2String = ""
		If afParams.GetLength(0) > 0 Then
			For n = 0 To afParams.GetLength(0) - 1
				Parameters2String = Parameters2String & CStr(afParams(n)) & ", "
			Next 
			Parameters2String = Strings.Left(Parameters2String, Len(Parameters2String) - 2)
		End If
	End Function
	
	''' <summary>
	''' Same joining as the array overload, reading ParameterValue for indexes 0 to NumParameters -
	''' 1; a plottable with no parameters gives "".
	''' </summary>
	Public Function Parameters2String(ByVal oPlottable As CallaRo.CPlottableBase) As String
		Dim n As Integer
		
		Parameters2String = ""
		If oPlottable.NumParameters > 0 Then
			For n = 0 To oPlottable.NumParameters - 1
				Parameters2String = Parameters2String & CStr(oPlottable.ParameterValue(n)) & ", "
			Next 
			Parameters2String = Strings.Left(Parameters2String, Len(Parameters2String) - 2)
		End If
	End Function
	
	''' <summary>
	''' Registers the script files that CIDE reports for nType. Each ProgID is the prefix plus the
	''' file name without extension; for example, a prefix of "Scripts." and a file "...\Avg.vb"
	''' give "Scripts.Avg". One object is created per file to learn its name: the short name for
	''' function scripts and the full name otherwise. The first file to claim a name or ProgID wins
	''' in every collection.
	''' </summary>
	Friend Sub AddVBAScript(ByVal nType As CallaRo.enumVBAScriptType, ByVal colVBAObjects As SortedList, ByVal colVBAPaths As SortedList, ByVal colObjects As SortedList(Of String, CallaRo.CPlottableBase), ByVal sVBAProgIDPrefix As String)
		Dim sSystems() As String
		Dim oIndicatorUDC As CallaRo.CPlottableBase
		Dim sProgId As String
		Dim sName As String
		Dim x As Integer
		
		sSystems = CALMEVIA.CIDE.GetScriptFiles(nType)
		For x = 0 To sSystems.Length - 1
			sProgId = sVBAProgIDPrefix & IO.Path.GetFileNameWithoutExtension(sSystems(x))
			' The path is stored first-wins, so a second file mapping to the same ProgID keeps the
			' earlier path.
			If Not colVBAPaths.Contains(sProgId) Then colVBAPaths.Add(sProgId, sSystems(x))
			oIndicatorUDC = CVotingEngineLib.CreatePlottableObject(sSystems(x), sProgId)
			If nType = CallaRo.enumVBAScriptType.enuVBAScriptTypeFunctions Then
				'For user defined functions, use shortname (even though dll library file uses longer name).
				sName = oIndicatorUDC.ShortName
			Else
				sName = oIndicatorUDC.Name
			End If
			If Not colVBAObjects.ContainsKey(sName) Then colVBAObjects.Add(sName, sProgId)
			' The new object is kept only when colObjects was given and the name is new; otherwise
			' it is disposed at once, so at most one live object exists per name.
			If Not colObjects Is Nothing AndAlso Not colObjects.ContainsKey(sName) Then colObjects.Add(sName, oIndicatorUDC) Else oIndicatorUDC.Dispose()
		Next 
	End Sub
	
	''' <summary>
	''' Undoes AddVBAScript for one ProgID through a reverse lookup on the name list; an
	''' unregistered ProgID leaves every collection untouched. When colActualObjects is supplied it
	''' must hold the name, because Item on a generic SortedList throws for a missing key.
	''' </summary>
	Friend Sub DeleteVBAScript(ByVal sProgId As String, ByVal colVBAObjects As SortedList, ByVal colVBAPaths As SortedList, ByVal colActualObjects As SortedList(Of String, CallaRo.CPlottableBase))
		Dim sName As String
		Dim oIndicator As CallaRo.CPlottableBase
		
		sName = ""
		If colVBAObjects.ContainsValue(sProgId) Then
			' IndexOfValue returns the first match in key order, so if several names share the
			' ProgID, only that first name is removed.
			sName = CStr(colVBAObjects.GetKey(colVBAObjects.IndexOfValue(sProgId)))
			colVBAObjects.Remove(sName)
			colVBAPaths.Remove(sProgId)
			If Not colActualObjects Is Nothing Then
				oIndicator = colActualObjects.Item(sName)
				oIndicator.Dispose()
				colActualObjects.Remove(sName)
			End If
		End If
	End Sub
	
	''' <summary>
	''' The built-in NSIndicators.dll is loaded first so its names win any duplicate check. Plug-ins
	''' load next, and the SDK folder loads last with wrapper generation and SDK authorization.
	''' Every library gets UserAppPath as its AppPath, not sAppPath.
	''' </summary>
	Public Sub InitializeIndicators(ByVal sAppPath As String, ByVal colPaths As SortedList)
		gcolAllIndicators = New SortedList(New System.Collections.CaseInsensitiveComparer)
		gcolAllIndicatorsByShortName = New SortedList(New System.Collections.CaseInsensitiveComparer)
		gcolAllIndicatorsPath = New SortedList(New System.Collections.CaseInsensitiveComparer)
		gcolAllIndicatorObjects = New SortedList(Of String, CallaRo.CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)
		
		' Nothing comes back when the DLL holds no CLibraryBase type; the indicators then get a
		' Nothing library.
		Dim oLibrary As CallaRo.CLibraryBase = GetLibraryByPath(UserAppPath, sAppPath & "\Dlls\NSIndicators.dll")
		InitializeIndicatorsByDllPath(sAppPath & "\Dlls\NSIndicators.dll", oLibrary, False, False)
		If gcolAllIndicators.Count = 0 Then CriticalError(TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\NSIndicators.dll") & "Reinstall the product, or contact technical support.")
		InitializeIndicatorsByPath(UserAppPath, sAppPath & "\Plugins\", "*.nsl*", colPaths)
		InitializeIndicatorsByPath(UserAppPath, UserAppPath & "\SDK\", "*.nsl*", colPaths, True, True)
	End Sub
	
	''' <summary>
	''' Walks the files matching sFile in sDir with Dir, loads each accepted DLL's indicators and
	''' adds the returned type count to colPaths under the bare file name. sDir must end with a
	''' separator, because it is joined directly to file names.
	''' </summary>
	Friend Sub InitializeIndicatorsByPath(ByVal sAppPath As String, ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList, Optional ByVal bGenerateWrapper As Boolean = False, Optional ByVal bSDK As Boolean = False)
		Dim sPath As String
		Dim oLibrary As CallaRo.CLibraryBase
		Dim nCount As Integer
		Dim bAdd As Boolean
		Dim bExcludeMZ1 As Boolean
		
		If Not System.IO.Directory.Exists(sDir) Then Exit Sub
		
		sPath = Dir(sDir & sFile)
		' The MoneyZone exclusion is rechecked for every listed file and, once True, stays True.
		' If NSMoneyZone.nsl.dll is listed after NSMoneyZoneTwo.nsl.dll, it is skipped. If it is
		' listed before, it loads and ExcludeMZ1 later removes its colPaths entry and its
		' registered indicators.
		bExcludeMZ1 = ExcludeMZ1(sDir, sPath, colPaths, True, False)
		Do While Len(sPath) > 0
			bAdd = True
			If StrComp(sPath, "NSMoneyZone.nsl.dll", CompareMethod.Text) = 0 Then bAdd = Not bExcludeMZ1
			' SDK authorization is asked only for files not already excluded, and only when
			' scanning the SDK folder.
			If bAdd Then If bSDK Then bAdd = SDKAuthorized(sDir, sPath)
			If bAdd Then
				Dim extension As String = IO.Path.GetExtension(sPath)
				' The pattern "*.nsl*" also matches renamed files such as
				' "A.nsl.dll.IncompatibleVersion". Their extension fails this test, so they are
				' never loaded again.
				If StrComp(extension, ".DLL", CompareMethod.Text) = 0 Or StrComp(extension, ".nsl", CompareMethod.Text) = 0 Then
					oLibrary = GetLibraryByPath(UserAppPath, sDir & sPath)
					nCount = InitializeIndicatorsByDllPath(sDir & sPath, oLibrary, bGenerateWrapper, True)
					' A negative count means the types could not be enumerated. The file is then
					' renamed, replacing any earlier renamed copy. Counts add up across the
					' indicator, stop, system and strategy-block scans, so a file with 3
					' indicators and 2 systems ends at 5.
					If Not nCount < 0 Then
						If colPaths.ContainsKey(sPath) Then
							colPaths.Item(sPath) = CInt(colPaths.Item(sPath)) + nCount
						Else
							colPaths.Add(sPath, nCount)
						End If
					Else
						If System.IO.File.Exists(sDir & sPath & ".IncompatibleVersion") Then System.IO.File.Delete(sDir & sPath & ".IncompatibleVersion")
						System.IO.File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
					End If
				End If
			End If
			' Dir with no argument continues the enumeration started at the top of the loop.
			sPath = Dir()
			bExcludeMZ1 = bExcludeMZ1 Or ExcludeMZ1(sDir, sPath, colPaths, True, False)
		Loop 
	End Sub
	
	''' <summary>
	''' Returns -1 when the DLL's types cannot be enumerated. Otherwise it returns the number of
	''' indicator types found, including those rejected below. Each instance gets the shared library
	''' object, and a library ID that is not authorized triggers one activation prompt. Valid
	''' indicators go into all four indicator collections, and SDK ones also get a generated
	''' wrapper.
	''' </summary>
	Private Function InitializeIndicatorsByDllPath(ByVal sPath As String, ByVal oLibrary As CallaRo.CLibraryBase, ByVal bGenerateWrapper As Boolean, ByVal bAuthorize As Boolean) As Integer
		Dim oIndicator As CallaRo.CIndicatorBase
		Dim t As Type
		Dim sNames() As String
		Dim sName As String
		Dim nCount As Short
		Dim nNonProprietaryCount As Integer
		Dim x As Integer
		Dim nSystemId As Integer
		Dim sFileName As String
		Dim sFileDir As String
		Dim bMZ1Excluded As Boolean
		
		t = GetType(CallaRo.CIndicatorBase)
		If GetObjectsByBaseTypeNET(sPath, t, sNames, nCount) Then
			' The DLL's last write time is handed to the SDK wrapper along with each indicator.
			Dim pDateModified As Date = File.GetLastWriteTime(sPath)
			For x = 0 To nCount - 1
				oIndicator = CVotingEngineLib.CreatePlottableObject(sPath, sNames(x))
				oIndicator.Library = oLibrary
				
				If bAuthorize Then
					nSystemId = oIndicator.LibraryID
					If Not goSecurity.AuthorizedSystem(nSystemId) Then
						If Not mcolPromptedForKey.Contains(nSystemId) Then
							goSecurity.SystemsAuthorization(oLibrary, nSystemId, sPath)
							mcolPromptedForKey.Add(nSystemId)
						End If
					End If
				End If
				
				sFileName = IO.Path.GetFileName(sPath)
				If StrComp(sFileName, "NSMoneyZoneTwo.nsl.dll", CompareMethod.Text) = 0 Then
					' Without MoneyZone2 authorization, none of this file's indicators is
					' registered, though the returned count still includes them.
					If Not goSecurity.AuthorizedMoneyZone2 Then Continue For
					If Not bMZ1Excluded Then
						sFileDir = IO.Path.GetDirectoryName(sPath)
						' Passing Nothing for colPaths makes ExcludeMZ1 skip the count step and go
						' straight to removing the indicators of NSMoneyZone.nsl.dll in the same
						' folder; bMZ1Excluded limits this to once per file.
						ExcludeMZ1(sFileDir, sFileName, Nothing, True, False)
						bMZ1Excluded = True
					End If
				End If
				
				' A name with leading or trailing spaces, such as " RSI", differs from its trimmed
				' form and is logged and skipped.
				sName = Trim(oIndicator.Name)
				If Not sName = oIndicator.Name Then
					Log(TL("Indicator name cannot contain white space. Indicator '%1', defined in %2, is not valid!", oIndicator.Name, sNames(x)))
				ElseIf StrComp(oIndicator.Name, "Indicator", CompareMethod.Text) = 0 Or StrComp(oIndicator.Name, "Float", CompareMethod.Text) = 0 Then 
					Log(TL("Indicator '%1', defined in %2, is not valid! 'Indicator', and 'Float' are reserved indicator names.", oIndicator.Name, sNames(x)))
				ElseIf gcolAllIndicators.Contains(oIndicator.Name) Then 
					Log(TL("Indicator name is not unique! Indicator '%1' is defined in: %2 and in %3", oIndicator.Name, CStr(gcolAllIndicators.Item(oIndicator.Name)), sNames(x)))
				Else
					gcolAllIndicators.Add(oIndicator.Name, sNames(x))
					' The empty branch leaves an existing short-name entry in place, so the first
					' indicator keeps it.
					If gcolAllIndicatorsByShortName.ContainsKey(oIndicator.ShortName) Then
					Else
						gcolAllIndicatorsByShortName.Add(oIndicator.ShortName, sNames(x))
					End If
					gcolAllIndicatorsPath.Add(sNames(x), sPath)
					gcolAllIndicatorObjects.Add(oIndicator.Name, oIndicator)
					If Not oIndicator.Proprietary Then nNonProprietaryCount += 1
					If bGenerateWrapper Then AddSDKWrapper(oIndicator, sNames(x), pDateModified)
				End If
			Next 
		Else
			Return -1
		End If
		' Only non-proprietary indicators are counted for the log. The path plus ": " is padded to
		' 55 characters and the label to 25, so the lines line up in columns.
		If nNonProprietaryCount > 0 Then Log((sPath & ": ").PadRight(55) & "indicator-plugins: ".PadRight(25) & CStr(nNonProprietaryCount))
		InitializeIndicatorsByDllPath = nCount
	End Function
	
	''' <summary>
	''' Disposes every live indicator and swaps in an empty list. The name, short-name and path
	''' lists are kept, so name lookups still work until InitializeIndicators rebuilds everything.
	''' </summary>
	Friend Sub TerminateIndicators()
		Dim oIndicator As CallaRo.CIndicatorBase
		
		If Not gcolAllIndicatorObjects Is Nothing Then
			For Each oIndicator In gcolAllIndicatorObjects.Values
				oIndicator.Dispose()
			Next 
		End If
		gcolAllIndicatorObjects = New SortedList(Of String, CallaRo.CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)
	End Sub
	
	''' <summary>
	''' Uses the instance that GetInstance returns. Init, GenerateWrapper and GetWrapper run in that
	''' order, and the result is added to the wrapper module with the DLL's date.
	''' </summary>
	Private Sub AddSDKWrapper(ByVal oIndicator As CallaRo.CIndicatorBase, ByVal sProgID As String, ByVal dDllModified As Date)
		Dim oCreateWrapper As CALMEVIA.CCreateWrapper = CALMEVIA.CCreateWrapper.GetInstance()
		oCreateWrapper.Init(oIndicator, sProgID)
		oCreateWrapper.GenerateWrapper()
		
		Dim oWrapper As CALMEVIA.CWrapper = oCreateWrapper.GetWrapper
		CALMEVIA.modSDKWrapper.AddToModule(oWrapper, sProgID, dDllModified)
	End Sub
	
	''' <summary>
	''' Same sequence as InitializeIndicators, with NorriVo.dll as the built-in library. Stops skip
	''' the MoneyZone exclusion and activation prompts but keep the SDK authorization check.
	''' </summary>
	Public Sub InitializeStops(ByVal sAppPath As String, ByVal colPaths As SortedList)
		gcolAllStops = New SortedList(New System.Collections.CaseInsensitiveComparer)
		gcolAllStopsPath = New SortedList(New System.Collections.CaseInsensitiveComparer)
		gcolAllStopObjects = New SortedList(Of String, CallaRo.CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)
		
		Dim oLibrary As CallaRo.CLibraryBase = GetLibraryByPath(UserAppPath, sAppPath & "\Dlls\NorriVo.dll")
		InitializeStopsByDllPath(sAppPath & "\Dlls\NorriVo.dll", oLibrary)
		If gcolAllStops.Count = 0 Then CriticalError(TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\NorriVo.dll") & "Reinstall the product, or contact technical support.")
		InitializeStopsByPath(UserAppPath, sAppPath & "\Plugins\", "*.nsl*", colPaths, False)
		InitializeStopsByPath(UserAppPath, UserAppPath & "\SDK\", "*.nsl*", colPaths, True)
	End Sub
	
	''' <summary>
	''' Same scan, rename and count logic as InitializeIndicatorsByPath, minus the MoneyZone
	''' handling; the extension is read before the authorization result is tested.
	''' </summary>
	Private Sub InitializeStopsByPath(ByVal sAppPath As String, ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList, ByVal bSDK As Boolean)
		Dim sPath As String
		Dim oLibrary As CallaRo.CLibraryBase
		Dim nCount As Integer
		Dim bAdd As Boolean
		
		If Not System.IO.Directory.Exists(sDir) Then Exit Sub
		
		sPath = Dir(sDir & sFile)
		Do While Len(sPath) > 0
			bAdd = True
			If bSDK Then bAdd = SDKAuthorized(sDir, sPath)
			Dim extension As String = IO.Path.GetExtension(sPath)
			If bAdd Then
				If StrComp(extension, ".DLL", CompareMethod.Text) = 0 Or StrComp(extension, ".nsl", CompareMethod.Text) = 0 Then
					oLibrary = GetLibraryByPath(UserAppPath, sDir & sPath)
					nCount = InitializeStopsByDllPath(sDir & sPath, oLibrary)
					If Not nCount < 0 Then
						If colPaths.ContainsKey(sPath) Then
							colPaths.Item(sPath) = CInt(colPaths.Item(sPath)) + nCount
						Else
							colPaths.Add(sPath, nCount)
						End If
					Else
						If System.IO.File.Exists(sDir & sPath & ".IncompatibleVersion") Then System.IO.File.Delete(sDir & sPath & ".IncompatibleVersion")
						System.IO.File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
					End If
				End If
			End If
			sPath = Dir()
		Loop 
	End Sub
	
	''' <summary>
	''' Returns -1 on enumeration failure, otherwise the number of stop types found. A duplicate
	''' name is both logged and shown in a message box, which blocks loading until the user
	''' dismisses it.
	''' </summary>
	Private Function InitializeStopsByDllPath(ByVal sPath As String, ByVal oLibrary As CallaRo.CLibraryBase) As Integer
		Dim oStop As CallaRo.CStopBase
		Dim t As Type
		Dim sNames() As String
		Dim nCount As Short
		Dim nNonProprietaryCount As Integer
		Dim x As Integer
		
		t = GetType(CallaRo.CStopBase)
		If GetObjectsByBaseTypeNET(sPath, t, sNames, nCount) Then
			For x = 0 To nCount - 1
				oStop = CVotingEngineLib.CreatePlottableObject(sPath, sNames(x))
				oStop.Library = oLibrary
				
				' Names are compared case-insensitively, and the first stop registered under a
				' name keeps it.
				If gcolAllStops.Contains(oStop.Name) Then
					Log(TL("Stop name is not unique! Stop '%1' is defined in: %2 and in %3", oStop.Name, CStr(gcolAllStops.Item(oStop.Name)), sNames(x)))
					MsgBox(TL("Stop name is not unique! Stop '%1' is defined in:\n- %2 \n\tand in \n- %3", oStop.Name, CStr(gcolAllStops.Item(oStop.Name)), sNames(x)), MsgBoxStyle.Exclamation, "Duplicate Stop")
				Else
					gcolAllStops.Add(oStop.Name, sNames(x))
					gcolAllStopsPath.Add(sNames(x), sPath)
					gcolAllStopObjects.Add(oStop.Name, oStop)
					If Not oStop.Proprietary Then nNonProprietaryCount += 1
				End If
			Next 
		Else
			Return -1
		End If
		If nNonProprietaryCount > 0 Then Log((sPath & ": ").PadRight(55) & "stop-plugins: ".PadRight(25) & CStr(nNonProprietaryCount))
		InitializeStopsByDllPath = nCount
	End Function
	
	Friend Sub TerminateStops()
		Dim oStop As CallaRo.CStopBase
		
		If Not gcolAllStopObjects Is Nothing Then
			For Each oStop In gcolAllStopObjects.Values
				oStop.Dispose()
			Next 
		End If
		gcolAllStopObjects = New SortedList(Of String, CallaRo.CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)
	End Sub
	
	''' <summary>
	''' Only creates empty, case-insensitive filter collections; no filter DLL is scanned.
	''' </summary>
	Public Sub InitializeFilters(ByVal sAppPath As String, ByVal colPaths As SortedList)
		gcolAllFilters = New SortedList(New System.Collections.CaseInsensitiveComparer)
		gcolAllfiltersPath = New SortedList(New System.Collections.CaseInsensitiveComparer)
		
	End Sub
	
	''' <summary>
	''' Systems are keyed by ShortName, not Name. The built-in BraveLor.dll loads first and must
	''' register at least one system.
	''' </summary>
	Public Sub InitializeSystems(ByVal sAppPath As String, ByVal colPaths As SortedList)
		gcolAllSystems = New SortedList(New System.Collections.CaseInsensitiveComparer)
		gcolAllSystemsPath = New SortedList(New System.Collections.CaseInsensitiveComparer)
		gcolAllSystemObjects = New SortedList(Of String, CallaRo.CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)
		
		Dim oLibrary As CallaRo.CLibraryBase = GetLibraryByPath(UserAppPath, sAppPath & "\Dlls\BraveLor.dll")
		InitializeSystemsByDllPath(sAppPath & "\Dlls\BraveLor.dll", oLibrary, False)
		If gcolAllSystems.Count = 0 Then CriticalError(TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\BraveLor.dll") & "Reinstall the product, or contact technical support.")
		InitializeSystemsByPath(UserAppPath, sAppPath & "\Plugins\", "*.nsl*", colPaths, False)
		InitializeSystemsByPath(UserAppPath, UserAppPath & "\SDK\", "*.nsl*", colPaths, True)
	End Sub
	
	''' <summary>
	''' Same scan, rename and count logic as InitializeStopsByPath, with an activation prompt per
	''' library ID for each plug-in and SDK system.
	''' </summary>
	Public Sub InitializeSystemsByPath(ByVal sAppPath As String, ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList, ByVal bSDK As Boolean)
		Dim sPath As String
		Dim oLibrary As CallaRo.CLibraryBase
		Dim nCount As Integer
		Dim bAdd As Boolean
		
		If Not System.IO.Directory.Exists(sDir) Then Exit Sub
		
		sPath = Dir(sDir & sFile)
		Do While Len(sPath) > 0
			bAdd = True
			If bSDK Then bAdd = SDKAuthorized(sDir, sPath)
			If bAdd Then
				Dim extension As String = IO.Path.GetExtension(sPath)
				If StrComp(extension, ".DLL", CompareMethod.Text) = 0 Or StrComp(extension, ".nsl", CompareMethod.Text) = 0 Then
					oLibrary = GetLibraryByPath(UserAppPath, sDir & sPath)
					nCount = InitializeSystemsByDllPath(sDir & sPath, oLibrary, True)
					If Not nCount < 0 Then
						If colPaths.ContainsKey(sPath) Then
							colPaths.Item(sPath) = CInt(colPaths.Item(sPath)) + nCount
						Else
							colPaths.Add(sPath, nCount)
						End If
					Else
						If System.IO.File.Exists(sDir & sPath & ".IncompatibleVersion") Then System.IO.File.Delete(sDir & sPath & ".IncompatibleVersion")
						System.IO.File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
					End If
				End If
			End If
			sPath = Dir()
		Loop 
	End Sub
	
	''' <summary>
	''' Acts only when the file is NSMoneyZoneTwo.nsl.dll and MoneyZone2 is authorized. If colPaths
	''' holds NSMoneyZone.nsl.dll, the entry is removed and that file's indicators or systems are
	''' unregistered, then False is returned. If colPaths lacks it, True is returned and nothing is
	''' removed, so the caller skips that file later. With colPaths Nothing, the unregistering
	''' happens and False is returned.
	''' </summary>
	Private Function ExcludeMZ1(ByVal sDir As String, ByVal sPath As String, ByRef colPaths As SortedList, ByVal bIndicator As Boolean, ByVal bSystem As Boolean) As Boolean
		If StrComp(sPath, "NSMoneyZoneTwo.nsl.dll", CompareMethod.Text) = 0 Then
			If goSecurity.AuthorizedMoneyZone2 Then
				'Exclude mz1 and remove it.
				If Not colPaths Is Nothing Then
					If colPaths.Contains("NSMoneyZone.nsl.dll") Then
						colPaths.Remove("NSMoneyZone.nsl.dll")
					Else
						Return True
					End If
				End If
				If bIndicator Then
					RemoveLoadedIndicatorFromCollections(sDir & "\NSMoneyZone" & ".nsl.dll")
				ElseIf bSystem Then 
					RemoveLoadedSystemsFromCollections(sDir & "\NSMoneyZone" & ".nsl.dll")
				End If
			End If
		End If
		Return False
	End Function
	
	''' <summary>
	''' The authorizer type is the file name up to the first dot plus ".CAuthorize"; for example,
	''' "MyLib.nsl.dll" gives "MyLib.CAuthorize". It is created from the file and asked with the
	''' customer number.
	''' </summary>
	Private Function SDKAuthorized(ByVal sDir As String, ByVal sPath As String) As Boolean
		'Only add SDK indicators/systems, for authorized customers.
		Dim handle As Runtime.Remoting.ObjectHandle
		Dim authorizer As CallaRo.ISDKAuthorize
		Try
			handle = System.Activator.CreateInstanceFrom(sDir & sPath, sPath.Substring(0, sPath.IndexOf(".")) & ".CAuthorize")
			authorizer = handle.Unwrap
			Return authorizer.Authorized(goSecurity.CustomerNumber)
		Catch ex As Exception 'The class is not found - can not authenticate the library - let it in.
		End Try
		
		Return True
	End Function
	
	''' <summary>
	''' Re-reads the file's indicator types and creates a temporary instance of each to learn its
	''' names. It then removes the entries from all four indicator collections and disposes both the
	''' registered object and the temporary one.
	''' </summary>
	Private Sub RemoveLoadedIndicatorFromCollections(ByVal sPath As String)
		Dim oIndicator As CallaRo.CIndicatorBase
		Dim t As Type
		Dim sNames() As String
		Dim nCount As Short
		Dim ncounter As Integer
		
		Try
			t = GetType(CallaRo.CIndicatorBase)
			If GetObjectsByBaseTypeNET(sPath, t, sNames, nCount) Then
				For ncounter = 0 To nCount - 1
					oIndicator = CVotingEngineLib.CreatePlottableObject(sPath, sNames(ncounter))
					gcolAllIndicators.Remove(oIndicator.Name)
					' The short name is dropped only if it still points to this ProgID, so another
					' indicator holding it stays. A missing key makes Item return Nothing and CStr
					' give "", so no exception occurs.
					If CStr(gcolAllIndicatorsByShortName.Item(oIndicator.ShortName)) = sNames(ncounter) Then gcolAllIndicatorsByShortName.Remove(oIndicator.ShortName)
					gcolAllIndicatorsPath.Remove(sNames(ncounter))
					Dim oLoaded As CallaRo.CPlottableBase = Nothing
					If gcolAllIndicatorObjects.TryGetValue(oIndicator.Name, oLoaded) Then oLoaded.Dispose()
					gcolAllIndicatorObjects.Remove(oIndicator.Name)
					oIndicator.Dispose()
				Next 
			End If
		Catch ex As Exception
			' Any failure is raised again as a new plain Exception carrying only the original
			' message.
			Throw New Exception(ex.Message)
		End Try
	End Sub
	
	''' <summary>
	''' Same re-enumeration as the indicator version, removing each system by ShortName from the
	''' name and object lists and by ProgID from the path list.
	''' </summary>
	Private Sub RemoveLoadedSystemsFromCollections(ByVal sPath As String)
		Dim oSystem As CallaRo.CSystemBase
		Dim t As Type
		Dim sNames() As String
		Dim nCount As Short
		Dim ncounter As Integer
		
		Try
			t = GetType(CallaRo.CSystemBase)
			If GetObjectsByBaseTypeNET(sPath, t, sNames, nCount) Then
				For ncounter = 0 To nCount - 1
					oSystem = CVotingEngineLib.CreatePlottableObject(sPath, sNames(ncounter))
					gcolAllSystems.Remove(oSystem.ShortName)
					gcolAllSystemsPath.Remove(sNames(ncounter))
					gcolAllSystemObjects.Remove(oSystem.ShortName)
				Next 
			End If
		Catch ex As Exception
			Throw New Exception(ex.Message)
		End Try
	End Sub
	
	''' <summary>
	''' Returns -1 on enumeration failure, otherwise the number of system types found. A system with
	''' a Nothing ShortName is logged and skipped; a duplicate is logged only, with no message box.
	''' </summary>
	Public Function InitializeSystemsByDllPath(ByVal sPath As String, ByVal oLibrary As CallaRo.CLibraryBase, ByVal bAuthorize As Boolean) As Integer
		Dim oSystem As CallaRo.CSystemBase
		Dim t As Type
		Dim sNames() As String
		Dim nCount As Short
		Dim nNonProprietaryCount As Integer
		Dim x As Integer
		Dim nSystemId As Integer
		
		t = GetType(CallaRo.CSystemBase)
		If GetObjectsByBaseTypeNET(sPath, t, sNames, nCount) Then
			For x = 0 To nCount - 1
				oSystem = CVotingEngineLib.CreatePlottableObject(sPath, sNames(x))
				oSystem.Library = oLibrary
				
				If bAuthorize Then
					nSystemId = oSystem.LibraryID
					If Not goSecurity.AuthorizedSystem(nSystemId) Then
						If Not mcolPromptedForKey.Contains(nSystemId) Then
							goSecurity.SystemsAuthorization(oLibrary, nSystemId, sPath)
							mcolPromptedForKey.Add(nSystemId)
						End If
					End If
				End If
				
				If oSystem.ShortName Is Nothing Then
					Log(TL("System '%1', defined in %2, declares no name and is not valid!", sNames(x), sPath))
				ElseIf gcolAllSystems.Contains(oSystem.ShortName) Then
					Log(TL("System name is not unique! System '%1' is defined in: %2 and in %3", oSystem.ShortName, CStr(gcolAllSystems.Item(oSystem.ShortName)), sNames(x)))
				Else
					gcolAllSystems.Add(oSystem.ShortName, sNames(x))
					gcolAllSystemsPath.Add(sNames(x), sPath)
					gcolAllSystemObjects.Add(oSystem.ShortName, oSystem)
					If Not oSystem.Proprietary Then nNonProprietaryCount += 1
				End If
			Next 
		Else
			Return -1
		End If
		If nNonProprietaryCount > 0 Then Log((sPath & ": ").PadRight(55) & "system-plugins: ".PadRight(25) & CStr(nNonProprietaryCount))
		InitializeSystemsByDllPath = nCount
	End Function
	
	''' <summary>
	''' Uses the first CLibraryBase type the DLL exposes. It sets AppPath and calls InitError with
	''' the stored log file name, and returns Nothing when the DLL holds no such type. The
	''' enumeration's Boolean result is not used; only nCount decides.
	''' </summary>
	Private Function GetLibraryByPath(ByVal sAppPath As String, ByVal sPath As String) As CallaRo.CLibraryBase
		Dim t As Type
		Dim nCount As Short
		Dim sNames() As String
		Dim objAct As System.Runtime.Remoting.ObjectHandle
		Dim oLib As CallaRo.CLibraryBase
		
		t = GetType(CallaRo.CLibraryBase)
		GetObjectsByBaseTypeNET(sPath, t, sNames, nCount)
		If nCount > 0 Then
			objAct = System.Activator.CreateInstanceFrom(sPath, sNames(0))
			oLib = objAct.Unwrap
			oLib.AppPath = sAppPath
			oLib.InitError(sAppPath, msLogFileName)
			Return oLib
		End If
		Return Nothing
	End Function
	
	''' <summary>
	''' Disposes every live system and swaps in an empty list, leaving the name and path lists
	''' intact.
	''' </summary>
	Friend Sub TerminateSystems()
		Dim oSystem As CallaRo.CSystemBase
		
		If Not gcolAllSystemObjects Is Nothing Then
			For Each oSystem In gcolAllSystemObjects.Values
				oSystem.Dispose()
			Next 
		End If
		gcolAllSystemObjects = New SortedList(Of String, CallaRo.CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)
	End Sub
	
	''' <summary>
	''' Reverse lookup by ProgID through a linear scan of values. It returns the first name in
	''' sorted order that maps to the ProgID. Any other plot type, or an unknown ProgID, gives
	''' Nothing with bFound False.
	''' </summary>
	Public Function GetNameFromProgId(ByVal sProgId As String, ByVal nType As CallaRo.enuPlotType, ByRef bFound As Boolean) As String
		GetNameFromProgId = Nothing
		bFound = False
		
		Select Case nType
			Case CallaRo.enuPlotType.enuPlotTypeIndicator
				If gcolAllIndicators.ContainsValue(sProgId) Then
					GetNameFromProgId = CStr(gcolAllIndicators.GetKey(gcolAllIndicators.IndexOfValue(sProgId)))
					bFound = True
				End If
			Case CallaRo.enuPlotType.enuPlotTypeSystem
				If gcolAllSystems.ContainsValue(sProgId) Then
					GetNameFromProgId = CStr(gcolAllSystems.GetKey(gcolAllSystems.IndexOfValue(sProgId)))
					bFound = True
				End If
			Case CallaRo.enuPlotType.enuPlotTypeMeasurement
				If gcolAllMeasurements.ContainsValue(sProgId) Then
					GetNameFromProgId = CStr(gcolAllMeasurements.GetKey(gcolAllMeasurements.IndexOfValue(sProgId)))
					bFound = True
				End If
		End Select
	End Function
	
	''' <summary>
	''' Key lookup. It is case-insensitive for indicators and systems because of their comparers,
	''' and unmatched names or other plot types give Nothing with bFound False.
	''' </summary>
	Public Function GetProgIDFromName(ByVal sName As String, ByVal nType As CallaRo.enuPlotType, ByRef bFound As Boolean) As String
		GetProgIDFromName = Nothing
		bFound = False
		
		Select Case nType
			Case CallaRo.enuPlotType.enuPlotTypeIndicator
				If gcolAllIndicators.ContainsKey(sName) Then
					GetProgIDFromName = CStr(gcolAllIndicators.Item(sName))
					bFound = True
				End If
			Case CallaRo.enuPlotType.enuPlotTypeSystem
				If gcolAllSystems.ContainsKey(sName) Then
					GetProgIDFromName = CStr(gcolAllSystems.Item(sName))
					bFound = True
				End If
			Case CallaRo.enuPlotType.enuPlotTypeMeasurement
				If gcolAllMeasurements.ContainsKey(sName) Then
					GetProgIDFromName = CStr(gcolAllMeasurements.Item(sName))
					bFound = True
				End If
		End Select
	End Function
	
	''' <summary>
	''' These lists use the default string comparer, so "Block" and "block" are distinct names,
	''' unlike the other registries. Strategy blocks get no library object, no activation prompt and
	''' no SDK authorization check.
	''' </summary>
	Public Sub InitializeStrategyBlocks(ByVal sAppPath As String, ByVal colPaths As SortedList)
		gcolAllStrategyBlocks = New SortedList(Of String, String)()
		gcolAllStrategyBlocksPath = New SortedList(Of String, String)()
		
		InitializeStrategyBlocksByDllPath(sAppPath & "\Dlls\NSVotingEngine.dll")
		If gcolAllStrategyBlocks.Count = 0 Then CriticalError(TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\NSVotingEngine.dll") & "Reinstall the product, or contact technical support.")
		InitializeStrategyBlocksByPath(sAppPath & "\Plugins\", "*.nsl*", colPaths)
		InitializeStrategyBlocksByPath(UserAppPath & "\SDK\", "*.nsl*", colPaths)
	End Sub
	
	''' <summary>
	''' Same scan, rename and count logic as the other ByPath routines, with no authorization step.
	''' </summary>
	Private Sub InitializeStrategyBlocksByPath(ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList)
		Dim sPath As String
		Dim nCount As Integer
		
		If Not System.IO.Directory.Exists(sDir) Then Exit Sub
		
		sPath = Dir(sDir & sFile)
		
		Do While Len(sPath) > 0
			Dim extension As String = IO.Path.GetExtension(sPath)
			If StrComp(extension, ".DLL", CompareMethod.Text) = 0 Or StrComp(extension, ".nsl", CompareMethod.Text) = 0 Then
				nCount = InitializeStrategyBlocksByDllPath(sDir & sPath)
				If Not nCount < 0 Then
					If colPaths.ContainsKey(sPath) Then
						colPaths.Item(sPath) = CInt(colPaths.Item(sPath)) + nCount
					Else
						colPaths.Add(sPath, nCount)
					End If
				Else
					If System.IO.File.Exists(sDir & sPath & ".IncompatibleVersion") Then System.IO.File.Delete(sDir & sPath & ".IncompatibleVersion")
					System.IO.File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
				End If
			End If
			sPath = Dir()
		Loop 
	End Sub
	
	''' <summary>
	''' Returns -1 on enumeration failure, otherwise the number of block types found. Duplicates are
	''' logged and shown in a blocking message box, and every registered block counts toward the log
	''' line regardless of proprietary status.
	''' </summary>
	Private Function InitializeStrategyBlocksByDllPath(ByVal sPath As String) As Integer
		Dim oStrategyBlock As CallaRo.CStrategyBlockBase
		Dim t As Type
		Dim sNames() As String
		Dim nCount As Short
		Dim x As Integer
		Dim nNonProprietaryCount As Integer
		
		t = GetType(CallaRo.CStrategyBlockBase)
		If GetObjectsByBaseTypeNET(sPath, t, sNames, nCount) Then
			For x = 0 To nCount - 1
				oStrategyBlock = CVotingEngineLib.CreateStrategyBlock(sPath, sNames(x))
				If gcolAllStrategyBlocks.ContainsKey(oStrategyBlock.Name) Then
					Log(TL("StrategyBlock name is not unique! StrategyBlock '%1' is defined in: %2 and in %3", oStrategyBlock.Name, gcolAllStrategyBlocks.Item(oStrategyBlock.Name), sNames(x)))
					MsgBox(TL("StrategyBlock name is not unique! StrategyBlock '%1' is defined in:\n- %2 \n\tand in \n- %3", oStrategyBlock.Name, gcolAllStrategyBlocks.Item(oStrategyBlock.Name), sNames(x)), MsgBoxStyle.Exclamation, "Duplicate StrategyBlock")
				Else
					gcolAllStrategyBlocks.Add(oStrategyBlock.Name, sNames(x))
					gcolAllStrategyBlocksPath.Add(sNames(x), sPath)
					nNonProprietaryCount += 1
				End If
			Next 
		Else
			Return -1
		End If
		
		If nNonProprietaryCount > 0 Then Log((sPath & ": ").PadRight(55) & "stategyblock-plugins: ".PadRight(25) & CStr(nNonProprietaryCount))
		InitializeStrategyBlocksByDllPath = nCount
	End Function
	
	''' <summary>
	''' If General/StrategyVersion is empty, the current Default/Version is first copied into it.
	''' Default/Version is then overwritten with the fixed string in both branches. For example,
	''' Default "X" with an empty StrategyVersion leaves StrategyVersion "X"; a second call keeps
	''' "X" because the value is no longer empty.
	''' </summary>
	Public Sub UpdateVersion(ByRef oIni As PelviLix.CIni)
		Dim sDefault As String
		Dim sVersion As String
		
		sDefault = oIni.LoadData("Default", "Version", "")
		sVersion = oIni.LoadData("General", "StrategyVersion", "")
		If sVersion = "" Then
			oIni.SaveData("General", "StrategyVersion", sDefault)
			oIni.SaveData("Default", "Version", "2005 R1")
		Else
			oIni.SaveData("Default", "Version", "2005 R1")
		End If
	End Sub
	
End Module
