' Finds creatable classes in a given component file, working either from a COM type library or
' from a .NET assembly, and creates objects from the names it collects. GetObjectsByInterface
' chooses the route by probing the file with IsValidTypeLibCOM and IsValidTypeLibNET, then hands
' off to GetObjectsByInterfaceCOM or GetObjectsByInterfaceNET. Those scanners walk the classes and
' keep the ones that implement every requested interface GUID. They confirm each ProgID and CLSID
' against HKEY_CLASSES_ROOT through GetProgId and CheckRegistryProgId, then append the survivors
' to a caller-owned ByRef array counted by nCount. Every .NET scanner first calls
' IsAssemblyVersionMatched, which checks referenced assembly versions against the executable's
' config file; an exception message beginning "Incompatible version" is the signal that lets that
' failure pass through catch blocks that swallow other errors.
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Runtime.CompilerServices.RuntimeHelpers
Imports System.Windows.Forms.MessageBoxButtons
Imports System.Windows.Forms.MessageBoxIcon
Imports System.Windows.Forms.DialogResult
Imports System.Runtime.InteropServices
Imports CallaRo

Public Module modTypeLibUtils

    ''' <summary>
    ''' Resolves a ProgID to its CLSID by reading the default value of HKCR\&lt;ProgID&gt;\Clsid. It
    ''' returns False when the key is missing or its value is empty, and writes tGUID only on
    ''' success. A value that is present but is not GUID text makes the Guid constructor throw a
    ''' FormatException, so that case raises instead of returning False.
    ''' </summary>
    Public Function GetCLSID(ByVal sProgID As String, ByRef tGUID As System.Guid) As Boolean
        Dim sGUID As String
        Dim oReg As RegistryKey
        Dim vTest As Object

        With Registry.ClassesRoot

            ' Both spellings of the subkey are tried in turn, and the first one that opens is
            ' used.
            oReg = .OpenSubKey(sProgID & "\Clsid", False)
            If oReg Is Nothing Then
                oReg = .OpenSubKey(sProgID & "\CLSID", False)
            End If

            If oReg Is Nothing Then
                GetCLSID = False
                Exit Function
            End If

            ' Passing "" as the default means a missing default value comes back as an empty
            ' string. That case is then rejected by the length test below rather than by this
            ' Nothing test.
            vTest = oReg.GetValue("", "")
            oReg.Close()
            If vTest Is Nothing Then
                GetCLSID = False
                Exit Function
            End If

            sGUID = vTest
            If sGUID.Length = 0 Then
                GetCLSID = False
                Exit Function
            Else
                ' The Guid constructor accepts the braced registry form, for example
                ' "{00000000-0000-0000-0000-000000000000}".
                tGUID = New System.Guid(sGUID)
                GetCLSID = True
            End If
        End With
    End Function

    ''' <summary>
    ''' Reverse of GetCLSID: it reads the default value of HKCR\CLSID\{guid}\ProgId into sProgID. It
    ''' returns False when the key is absent or the value is empty, and an empty value is also
    ''' logged.
    ''' </summary>
    Public Function GetProgId(ByRef tGUID As System.Guid, ByRef sProgID As String) As Boolean
        Dim oReg As RegistryKey
        Dim sTmp As String

        With Registry.ClassesRoot

            sTmp = tGUID.ToString

            ' Guid.ToString gives the hyphenated form without braces, so the braces are added here
            ' to build the key name, for example CLSID\{…}\ProgId.
            oReg = .OpenSubKey("CLSID\{" & tGUID.ToString & "}\ProgId")
            If oReg Is Nothing Then
                Return False
            End If
            sProgID = oReg.GetValue("", "")
            oReg.Close()
            ' sProgID has already been overwritten with the empty value at this point, so the log
            ' line shows an empty ProgID next to the GUID.
            If sProgID.Length = 0 Then
                'log and exit
                modOTError.Log("GetProgId: CLSID Value not set (empty) in registry." & vbCrLf & vbTab & _
                        sProgID & ", GUID={{" & tGUID.ToString.ToUpper & "}}")
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Creates a COM object by ProgID only when the ProgID has a CLSID registered, and returns
    ''' Nothing otherwise or when creation throws. The GetCLSID call sits outside the Try, so a
    ''' malformed CLSID value in the registry still propagates to the caller.
    ''' </summary>
    Public Function SafeCreateObject(ByVal sProgID As String) As Object

        Dim oObj As Object = Nothing
        Dim tGUID As System.Guid

        Dim bValid As Boolean = GetCLSID(sProgID, tGUID)
        If bValid Then
            Try
                ' Any exception from CreateObject is logged and swallowed, and Err.Clear resets
                ' the VB Err object so later code does not see a stale error; the caller just
                ' receives Nothing.
                oObj = CreateObject(sProgID)
            Catch ex As Exception
                'VB6 StdFormat throws "Wrong number of arguments or invalid property assignment" exception.
                Err.Clear()
                modOTError.Log("SafeCreateObject; Error while creating object: '" + sProgID + "'")
            End Try
        End If

        Return oObj

    End Function

    ''' <summary>
    ''' Same registry pre-check and swallow-and-log behaviour as SafeCreateObject, but it binds
    ''' through GetObject using a file path together with the class ProgID.
    ''' </summary>
    Public Function SafeGetObject(ByVal sPath As String, ByVal sProgID As String) As Object

        Dim oObj As Object = Nothing
        Dim tGUID As System.Guid

        Dim bValid As Boolean = GetCLSID(sProgID, tGUID)
        If bValid Then
            Try
                oObj = GetObject(sPath, sProgID)
            Catch ex As Exception
                'VB6 StdFormat throws "Wrong number of arguments or invalid property assignment" exception.
                Err.Clear()
                modOTError.Log("SafeGetObject; Error while creating object: '" + sPath + "' ; '" + sProgID + "'")
            End Try
        End If

        Return oObj

    End Function

    ' 1. Check if the file passed in has valid typelib
    ' 2. Scan the typelib for class implementing the requested class
    ' 3. Add their ProgId to a collection
    Public Function GetObjectsByInterface(ByVal sObjectsFile As String, ByVal sInterfaceGUID As String, ByVal sCOMPrefix As String, ByVal oBaseType As System.Type, ByVal bCheckRegistrationLocation As Boolean, ByVal bDotNet As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        ' Wraps a single interface GUID in a one-element array so that all the matching logic
        ' lives in the array overload.
        Return GetObjectsByInterface(sObjectsFile, New String() {sInterfaceGUID}, sCOMPrefix, oBaseType, bCheckRegistrationLocation, bDotNet, asProgIDs, nCount)
    End Function

    ''' <summary>
    ''' Returns the scanner's result when one route applies, and False (after logging) when the file
    ''' is neither a loadable assembly nor a registered type library. Any exception is logged with
    ''' the file name and rethrown.
    ''' </summary>
    Public Function GetObjectsByInterface(ByVal sObjectsFile As String, ByVal asInterfaceGUID() As String, ByVal sCOMPrefix As String, ByVal oBaseType As System.Type, ByVal bCheckRegistrationLocation As Boolean, ByVal bDotNet As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        Try
            ' With bDotNet set, the .NET route is tried before COM. If the file does not load as
            ' an assembly, control falls through to the COM probe and then to a second .NET probe,
            ' which repeats the same Assembly.LoadFrom.
            If bDotNet Then
                If IsValidTypeLibNET(sObjectsFile) Then
                    Return GetObjectsByInterfaceNET(sObjectsFile, asInterfaceGUID, oBaseType, bCheckRegistrationLocation, asProgIDs, nCount)
                End If
            End If

            ' COM is preferred when bDotNet is False, so a file that passes both probes is scanned
            ' through its type library.
            If IsValidTypeLibCOM(sObjectsFile) Then
                Return GetObjectsByInterfaceCOM(sObjectsFile, asInterfaceGUID, sCOMPrefix, bCheckRegistrationLocation, asProgIDs, nCount)
            End If

            If IsValidTypeLibNET(sObjectsFile) Then
                Return GetObjectsByInterfaceNET(sObjectsFile, asInterfaceGUID, oBaseType, bCheckRegistrationLocation, asProgIDs, nCount)
            End If

            modOTError.Log("GetObjectsByInterface: Type library invalid or not registered - " & sObjectsFile)
            Return False
        Catch rEx As System.Exception
            modOTError.Log("{0}: GetObjectsByInterface failed - {1}", sObjectsFile, rEx.Message)
            Throw rEx
        End Try
    End Function

    'Check if the current file contains a valid type library
    Public Function IsValidTypeLibCOM(ByVal sTypeLibFile As String) As Boolean
        ' A file counts as a valid COM library only if it yields type library info and the same
        ' GUID, major and minor version and LCID can also be resolved from the registry. An
        ' unregistered library therefore returns False, because either call throwing is caught.
        Dim loApp As TLI.TLIApplication
        Dim loTLInfo As TLI.TypeLibInfo

        loApp = New TLI.TLIApplication
        Try
            loTLInfo = loApp.TypeLibInfoFromFile(sTypeLibFile)
            loApp.TypeLibInfoFromRegistry(loTLInfo.GUID, loTLInfo.MajorVersion, loTLInfo.MinorVersion, loTLInfo.LCID)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    'Check if the current file contains a valid type library
    Public Function IsValidTypeLibNET(ByVal sTypeLibFile As String) As Boolean
        ' Treats any file that Assembly.LoadFrom can load as a .NET library; every load failure,
        ' such as a native DLL, becomes False.
        Try
            ' The assembly stays loaded in the application domain after this probe, and the
            ' scanners call LoadFrom again on the same path.
            Assembly.LoadFrom(sTypeLibFile)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Confirms that a ProgID is registered, that its CLSID has an InprocServer32 entry, and that
    ''' the CLSID equals tGUID. Each failure logs the expected GUID and returns False, so only
    ''' in-process servers registered under InprocServer32 can pass.
    ''' </summary>
    Public Function CheckRegistryProgId(ByVal sProgID As String, ByRef tGUID As System.Guid) As Boolean
        'remove the component from the list if not registered or registered to different  location or
        'registered with another CLSID

        Dim sGUID As String
        Dim oReg As RegistryKey
        Dim sTmp As String
        Dim tGUIDReg As System.Guid

        With Registry.ClassesRoot

            'CLSID GUID
            oReg = .OpenSubKey(sProgID & "\CLSID")

            If oReg Is Nothing Then
                'log and exit
                modOTError.Log("CheckRegistryProgId: Failed to open CLSID subkey." & vbCrLf & vbTab & _
                        sProgID & ", GUID={{" & tGUID.ToString.ToUpper & "}}")
                Return False
            End If

            ' The value is read with no default, so a missing value yields Nothing; Len(Nothing)
            ' is 0, which lets the next test treat it the same as an empty string.
            sGUID = oReg.GetValue("")
            oReg.Close()

            If Len(sGUID) = 0 Then
                'log and exit
                modOTError.Log("CheckRegistryProgId: CLSID value not set (empty) in registry." & vbCrLf & vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToUpper & "}}")
                Return False
            End If

            'Path to dll
            oReg = .OpenSubKey("CLSID\" & sGUID & "\InprocServer32")
            ' sGUID is used exactly as stored, normally with braces, to build
            ' CLSID\{…}\InprocServer32.
            If oReg Is Nothing Then
                'log and exit
                modOTError.Log("CheckRegistryProgId: Failed to open InprocServer32 subkey." & vbCrLf & vbTab & _
                        sProgID & ", GUID={{" & tGUID.ToString.ToUpper & "}}")
                Return False
            End If

            ' Only the file name of the server path is kept, for example C:\x\VB6DEBUG.DLL becomes
            ' VB6DEBUG.DLL.
            sTmp = System.IO.Path.GetFileName(oReg.GetValue(""))
            oReg.Close()
        End With

        ' The comparison ignores case. When the server is VB6DEBUG.DLL the function returns True
        ' without comparing GUIDs, so a class being debugged in the VB6 IDE is accepted.
        If StrComp(sTmp, "VB6DEBUG.DLL", Microsoft.VisualBasic.CompareMethod.Text) = 0 Then
            'log and exit
            modOTError.Log("CheckRegistryProgId: Detected DLL running in VB6 debug mode." & vbCrLf & vbTab & _
                    sProgID & ", GUID={{" & tGUID.ToString.ToUpper & "}}")
            Return True
        End If

        ' Parsing both sides into Guid values makes the check independent of braces and letter
        ' case in the stored text.
        tGUIDReg = New System.Guid(sGUID)

        If Not tGUID.Equals(tGUIDReg) Then
            'log and exit
            modOTError.Log("CheckRegistryProgId: Not equals GUIDs. " & sProgID + vbCrLf + vbTab +
                           "Required GUID={{" & tGUID.ToString.ToUpper & "}}, " + vbCrLf + vbTab +
                           "Registry GUID={{" & tGUIDReg.ToString.ToUpper & "}}")

            Return False
        End If

        Return True
    End Function

    'this vesion gets only one GUID as a parameter
    Public Function GetObjectsByInterfaceCOM(ByVal sObjectsFile As String, ByVal sInterfaceGUID As String, ByVal sCOMPrefix As String, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        ' Single-GUID convenience overload of the COM scanner.
        Return GetObjectsByInterfaceCOM(sObjectsFile, New String() {sInterfaceGUID}, sCOMPrefix, bCheckRegistrationLocation, asProgIDs, nCount)
    End Function

    ''' <summary>
    ''' Scans a COM type library and collects the ProgIDs of coclasses that implement all of
    ''' asInterfaceGUID, each prefixed with sCOMPrefix. It returns True even when nothing matched.
    ''' Malformed GUID text, or a library that cannot be read from the file or the registry, throws
    ''' to the caller.
    ''' </summary>
    Public Function GetObjectsByInterfaceCOM(ByVal sObjectsFile As String, ByVal asInterfaceGUID() As String, ByVal sCOMPrefix As String, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        Dim loApp As New TLI.TLIApplication
        Dim loTLInfo As TLI.TypeLibInfo
        Dim loTLInfoReg As TLI.TypeLibInfo
        Dim loCoClass As TLI.CoClassInfo
        Dim loInterface As TLI.InterfaceInfo
        Dim sProgID As String = Nothing
        Dim tGUID As System.Guid
        Dim liAll As Integer
        Dim atyInterfaceId() As System.Guid
        Dim abFound() As Boolean
        Dim bFound As Boolean
        Dim liFound As Integer
        Dim ii As Integer

        ' nCount is reset, but asProgIDs is only resized when a match is added, so with zero
        ' matches the caller's array is left exactly as it was passed in.
        nCount = 0

        ReDim atyInterfaceId(asInterfaceGUID.Length - 1)
        ReDim abFound(asInterfaceGUID.Length - 1)

        For liAll = 0 To asInterfaceGUID.Length - 1
            atyInterfaceId(liAll) = New System.Guid(asInterfaceGUID(liAll))
        Next liAll

        ' Unlike IsValidTypeLibCOM, these calls are not wrapped in a Try, so a missing
        ' registration raises here.
        loTLInfo = loApp.TypeLibInfoFromFile(sObjectsFile)

        With loTLInfo
            loTLInfoReg = loApp.TypeLibInfoFromRegistry(loTLInfo.GUID, loTLInfo.MajorVersion, loTLInfo.MinorVersion, loTLInfo.LCID)
            ' Case-insensitive comparison of the file that was scanned against the file the
            ' registry points to for the same library identity.
            If StrComp(loTLInfo.ContainingFile, loTLInfoReg.ContainingFile, Microsoft.VisualBasic.CompareMethod.Text) <> 0 Then
                ' Binary comparison, so only lowercase ".vbp" and ".vbg" endings are recognised as
                ' a VB project or group being run from the IDE; those cases are logged and
                ' scanning continues.
                If StrComp(Right(loTLInfoReg.ContainingFile, 4), ".vbp", Microsoft.VisualBasic.CompareMethod.Binary) <> 0 And StrComp(Right(loTLInfoReg.ContainingFile, 4), ".vbg", Microsoft.VisualBasic.CompareMethod.Binary) <> 0 Then
                    modOTError.Log("GetObjectsByInterfaceCOM: Library registered on different location. File=" & loTLInfo.ContainingFile & _
                            ", Registered: " & loTLInfoReg.ContainingFile)

                    ' A library registered from another location is always logged, but it stops
                    ' the scan only when bCheckRegistrationLocation is set.
                    If bCheckRegistrationLocation Then
                        Return False
                    End If
                Else
                    modOTError.Log("Running in VB IDE: " & loTLInfoReg.ContainingFile _
                            & " (" & loTLInfo.ContainingFile & ")")
                End If
            End If

            'Scan for Classes
            For Each loCoClass In .CoClasses
                ' The per-interface flags are cleared for each coclass so that matches never carry
                ' over from one class to the next.
                For liFound = 0 To abFound.Length - 1
                    abFound(liFound) = False
                Next liFound
                'Check for interface
                For Each loInterface In loCoClass.Interfaces
                    tGUID = New System.Guid(loInterface.GUID)
                    ' Marks every requested GUID that this implemented interface equals. For
                    ' example, with requested GUIDs A and B, a class implementing A then B sets
                    ' abFound(0) on A and only reaches bFound = True on B.
                    For liAll = 0 To atyInterfaceId.Length - 1
                        If tGUID.Equals(atyInterfaceId(liAll)) Then
                            abFound(liAll) = True
                            bFound = True
                            For ii = 0 To abFound.Length - 1
                                If Not abFound(ii) Then
                                    bFound = False
                                    Exit For
                                End If
                            Next ii
                            If bFound Then
                                tGUID = New System.Guid(loCoClass.GUID)
                                ' Exit For here leaves only the liAll loop, so a coclass without a
                                ' registered ProgId is skipped while the outer loops carry on.
                                If Not GetProgId(tGUID, sProgID) Then Exit For
                                ' tGUID now holds the coclass GUID, so the registry check requires
                                ' the ProgID to map back to this very coclass.
                                If CheckRegistryProgId(sProgID, tGUID) Then
                                    'Add the current progid to the collection
                                    ReDim Preserve asProgIDs(nCount)
                                    'prefix the progid with the devel name
                                    asProgIDs(nCount) = sCOMPrefix & sProgID
                                    nCount = nCount + 1S
                                Else
                                    modOTError.Log("GetObjectsByInterfaceCOM: ProgId and CLSID didn't match the registry." & vbCrLf & vbTab & _
                                        sProgID & ", GUID={{" & tGUID.ToString.ToString & "}}")
                                End If
                                ' Leaves the requested-GUID loop once the class has been handled;
                                ' the scan then goes on to the class's remaining interfaces.
                                Exit For
                            End If
                        End If
                    Next liAll
                Next loInterface
            Next loCoClass
        End With
        Return True
    End Function

    'this vesion gets only one GUID as a parameter
    Public Function GetObjectsByInterfaceNET(ByVal sObjectsFile As String, ByVal sInterfaceGUID As String, ByVal oBaseType As System.Type, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        ' Single-GUID convenience overload of the .NET scanner.
        Return GetObjectsByInterfaceNET(sObjectsFile, New String() {sInterfaceGUID}, oBaseType, bCheckRegistrationLocation, asProgIDs, nCount)
    End Function

    ''' <summary>
    ''' Decides whether a referenced version sCheckVer is acceptable given a bindingRedirect
    ''' oldVersion (a single version or a "low-high" range), its newVersion, and the running
    ''' application's version sAppVer. An exact string match with newVersion is accepted at once.
    ''' After that, any '*' in the range is accepted, and otherwise the numeric rules below apply.
    ''' </summary>
    Private Function IsVersionValid(ByVal sCheckVer As String, _
                                  ByVal sOldVer As String, _
                                  ByVal sNewVer As String, _
                                  ByVal sAppVer As String) As Boolean
        Dim objCurrVer As Version
        Dim objOldVerBegin As Version
        Dim objOldVerEnd As Version
        Dim objNewVer As Version
        Dim objAppVer As Version
        Dim sOldVerBegin As String
        Dim sOldVerEnd As String
        Dim iPos As Integer

        If sNewVer.CompareTo(sCheckVer) = 0 Then
            IsVersionValid = True

        Else
            'lastindexof => 2.1.*.*-2.1.*.*
            iPos = sOldVer.LastIndexOf("-"c)
            If iPos < 0 Then
                sOldVerBegin = sOldVer
                sOldVerEnd = sOldVer
            Else
                sOldVerBegin = sOldVer.Substring(0, iPos)
                sOldVerEnd = sOldVer.Substring(iPos + 1, sOldVer.Length - iPos - 1)
            End If

            ' This wildcard test has to come before the Version parsing below, because
            ' System.Version would throw on text such as "2.1.*.*".
            If sOldVerBegin.IndexOf("*"c) >= 0 Or sOldVerEnd.IndexOf("*"c) >= 0 Then
                'If lower than lowerBound and/or higher than upperBound, still bind
                IsVersionValid = True
            Else
                objCurrVer = New System.Version(sCheckVer)
                objOldVerBegin = New System.Version(sOldVerBegin)
                objOldVerEnd = New System.Version(sOldVerEnd)
                objNewVer = New System.Version(sNewVer)
                objAppVer = New System.Version(sAppVer)

                ' When the redirect target is not the application's own version, only a reference
                ' to exactly the application version is accepted. When it is the application
                ' version, the range rules apply; a range that collapses to a single version equal
                ' to newVersion accepts everything.
                If objNewVer.CompareTo(objAppVer) <> 0 Then
                    If objCurrVer.CompareTo(objAppVer) <> 0 Then
                        IsVersionValid = False
                    Else
                        IsVersionValid = True
                    End If
                Else
                    'Try to find whether there is a range of backward compatible versions
                    If objOldVerBegin.CompareTo(objOldVerEnd) = 0 And _
                        objOldVerBegin.CompareTo(objNewVer) = 0 Then
                        IsVersionValid = True
                    Else
                        If objOldVerEnd.CompareTo(objOldVerBegin) < 0 Then
                            objOldVerBegin = New System.Version(sOldVerEnd)
                            objOldVerEnd = New System.Version(sOldVerBegin)
                        End If

                        If objCurrVer.CompareTo(objOldVerBegin) < 0 Then
                            IsVersionValid = False
                        Else
                            If objCurrVer.CompareTo(objOldVerBegin) >= 0 And _
                                objCurrVer.CompareTo(objOldVerEnd) <= 0 Then
                                IsVersionValid = True
                            ElseIf objCurrVer.CompareTo(objOldVerEnd) > 0 Then
                                IsVersionValid = False
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True when the assembly's references fit the config's bindingRedirect, or when there
    ''' is no usable redirect at all. Any mismatch is raised as an "Incompatible version" exception.
    ''' That exception is caught below, where the user chooses between continuing (the result is
    ''' False) and stopping (the exception is rethrown).
    ''' </summary>
    Private Function IsAssemblyVersionMatched(ByVal sObjectsFile As String) As Boolean
        Dim sAssemblyDefault As String = "otbase"
        Dim sAssemblyName As String
        Dim sAssembly As String = Nothing
        Dim sOldVer As String = Nothing
        Dim sNewVer As String = Nothing
        Dim sAppVer As String
        Dim asbmAssemblies() As Reflection.AssemblyName
        Dim asbmAssembly As Reflection.AssemblyName
        Dim i As Integer
        Dim iLowerBound As Integer

        Try
            ' Without a config file containing all three redirect values, no version check is made
            ' and the file is accepted.
            If Not GetOTBindRedirectString(sAssembly, sOldVer, sNewVer) Then
                Return True
            End If

            asbmAssemblies = System.Reflection.Assembly.LoadFrom(sObjectsFile).GetReferencedAssemblies()
            iLowerBound = asbmAssemblies.GetLowerBound(0)
            ' The application's own assembly version is used as the reference point for both rules
            ' below.
            sAppVer = PelviLix.modAppUtils.GetAssemblyVersion

            ' References are examined from the last to the first. The first one that matches the
            ' applicable name rule decides the result, and any later ones are ignored.
            For i = asbmAssemblies.GetUpperBound(0) To iLowerBound Step -1
                asbmAssembly = CType(asbmAssemblies(i), Reflection.AssemblyName)
                sAssemblyName = asbmAssembly.Name.ToString.ToLower

                ' With a redirect present, only the reference whose name equals the configured
                ' assembly (ignoring case) is judged, using IsVersionValid.
                If sAssembly.Length > 0 Then
                    'bind to the assembly called from the config file only
                    If sAssemblyName.ToLower.CompareTo(sAssembly.ToLower) = 0 Then
                        If Not IsVersionValid(asbmAssembly.Version.ToString, _
                                              sOldVer, _
                                              sNewVer, _
                                              sAppVer) Then
                            'Should still bind to the newer version 
                            asbmAssembly = Nothing
                            asbmAssemblies = Nothing
                            Throw New System.Exception("Incompatible version found: " & sObjectsFile)
                        End If
                        Return True
                    Else
                        'not the assembly called from the config file. keep looking
                    End If
                Else
                    'For loading objects that are not called with bindRedirect in the config file - revpro, ref db, etc.
                    If sAssemblyName.ToLower.StartsWith(sAssemblyDefault.ToLower) Then
                        ' With an empty configured name, the first reference whose name starts
                        ' with "otbase" must equal the application version exactly, compared as
                        ' strings.
                        If asbmAssembly.Version.ToString <> sAppVer Then
                            'Should still bind to the newer version
                            asbmAssembly = Nothing
                            asbmAssemblies = Nothing
                            Throw New System.Exception("Incompatible version found: " & sObjectsFile)
                        End If
                        Return True
                    End If
                End If
            Next i

            asbmAssembly = Nothing
            asbmAssemblies = Nothing
            ' Reached when no reference matched the name rule. This message also begins with
            ' "Incompatible version", so it leads to the same user prompt.
            Throw New System.Exception("Incompatible version found: " & sObjectsFile & " - No matching Assembly.")

        Catch ex As System.Exception
            modOTError.Log("IsAssemblyVersionMatched(" & sObjectsFile & "). Exception: " & ex.Message)
            ' The message prefix is the only thing that separates a version mismatch from other
            ' failures, such as a bad config file or an unloadable assembly.
            If ex.Message.StartsWith("Incompatible version") Then
                ' Choosing No rethrows with the same message, and callers that test the
                ' "Incompatible version" prefix pass it on. Choosing Yes turns the mismatch into a
                ' False result, so the file is skipped.
                If MessageBox.Show("Incompatible version found: " & sObjectsFile & " may need to be recompiled." & vbNewLine & vbNewLine & "Select Yes button to continue running OmniTrader and all your setting related to this file will be lost." & vbNewLine & "Select No button to terminate OmniTrader and prevent lost settings related to this file.", "WARNING - File incompatible", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.No Then
                    modOTError.Log("IsAssemblyVersionMatched(" & sObjectsFile & "). Exception: " & ex.Message & "  User select terminating OT.")
                    Throw New System.Exception(ex.Message)
                Else
                    Return False
                End If
            End If
            ' Other failures are rethrown as a plain System.Exception that carries only the
            ' original message.
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' .NET counterpart of the COM scanner. Among public COM-visible types, a type that implements
    ''' every requested GUID is recorded under its ProgID once the registry agrees with it. A type
    ''' that does not, but whose immediate base type is oBaseType, is recorded by its
    ''' namespace-qualified name with no registry check. Errors return False, apart from version
    ''' mismatches, which propagate.
    ''' </summary>
    Public Function GetObjectsByInterfaceNET(ByVal sObjectsFile As String, ByVal asInterfaceGUID() As String, ByVal oBaseType As System.Type, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        Dim tyObj As System.Type
        Dim atyInterfaceId() As System.Guid
        Dim sProgId As String
        Dim tyObjectv As Object
        Dim i As Integer

        Try
            If Not IsAssemblyVersionMatched(sObjectsFile) Then
                Return False
            End If

            ' A malformed GUID string throws inside the Try, so it is logged and becomes False
            ' instead of reaching the caller.
            ReDim atyInterfaceId(asInterfaceGUID.Length - 1)

            For i = 0 To asInterfaceGUID.Length - 1
                atyInterfaceId(i) = New System.Guid(asInterfaceGUID(i))
            Next i

            nCount = 0
            ' GetTypes returns only public or nested-public classes and interfaces, boxed as
            ' Object, which is why each item is cast back to Type.
            For Each tyObjectv In GetTypes(Reflection.Assembly.LoadFrom(sObjectsFile))
                tyObj = CType(tyObjectv, System.Type)

                If Marshal.IsTypeVisibleFromCom(tyObj) Then
                    ' With an empty GUID array this test is True for every COM-visible class, so
                    ' all of them then go through the registry check.
                    If ImplementsInterfaceNET(sObjectsFile, tyObj, atyInterfaceId) Then
                        sProgId = GetProgIdNET(tyObj)
                        ' Checks that the ProgID is registered to this type's GUID, which ties the
                        ' attribute-derived ProgID to an actual COM registration.
                        If CheckRegistryProgId(sProgId, tyObj.GUID) Then
                            'Add progid to collection of classes
                            ReDim Preserve asProgIDs(nCount)
                            asProgIDs(nCount) = sProgId
                            nCount = nCount + 1S
                        Else
                            modOTError.Log("GetObjectsByInterfaceNET: ProgId and CLSID didn't match the registry." & vbCrLf & vbTab & _
                                    sProgId & ", GUID={{" & tyObj.GUID.ToString.ToUpper & "}}")
                        End If
                    Else
                        ' Only the direct parent is compared, by Type identity, unlike
                        ' GetObjectsByBaseTypeNET, which walks the whole inheritance chain.
                        If tyObj.BaseType Is oBaseType And Not oBaseType Is Nothing Then
                            'Add progid to collection of classes
                            ReDim Preserve asProgIDs(nCount)
                            ' The stored name is the namespace plus the type's own Name, for
                            ' example type Foo in namespace Bar gives "Bar.Foo"; nothing is added
                            ' to it.
                            asProgIDs(nCount) = tyObj.Namespace & "." & tyObj.Name
                            nCount = nCount + 1S
                        End If
                    End If
                End If
            Next tyObjectv
            Return True
        Catch rEx As System.Exception
            ' A version rejection the user chose not to continue past is rethrown as is; every
            ' other error is logged and reported as False.
            If rEx.Message.StartsWith("Incompatible version") Then Throw
            modOTError.Log("GetObjectsByInterfaceNET(" & sObjectsFile & "). Exception: " & rEx.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Collects the namespace-qualified names of every public class or interface whose directly or
    ''' indirectly implemented interfaces include oInterface. The match is by Type identity, not by
    ''' GUID, and it has no COM-visibility or registry check.
    ''' </summary>
    Public Function GetObjectsByInterfaceNET(ByVal sObjectsFile As String, ByVal oInterface As System.Type, ByRef asObjects() As String, ByRef nCount As Short) As Boolean
        Dim tyObj As System.Type
        Dim tyObject As System.Type
        Dim tyObjectv As Object

        Try
            If Not IsAssemblyVersionMatched(sObjectsFile) Then
                Return False
            End If

            nCount = 0

            For Each tyObjectv In GetTypes(Reflection.Assembly.LoadFrom(sObjectsFile))
                tyObj = CType(tyObjectv, System.Type)

                ' GetInterfaces includes interfaces inherited through base types and other
                ' interfaces, and Exit For keeps each type from being added more than once.
                For Each tyObject In tyObj.GetInterfaces()
                    If oInterface Is tyObject Then
                        'Add progid to collection of classes
                        ReDim Preserve asObjects(nCount)
                        asObjects(nCount) = tyObj.Namespace & "." & tyObj.Name
                        nCount = nCount + 1S
                        Exit For
                    End If
                Next tyObject
            Next tyObjectv
            Return True
        Catch rEx As System.Exception
            If rEx.Message.StartsWith("Incompatible version") Then Throw
            modOTError.Log("GetObjectsByInterfaceNET(" & sObjectsFile & "). Exception: " & rEx.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks the navigator forward across its siblings from its current position, comparing names
    ''' without regard to case. Because nav is ByRef, it is left on the match or, if there is none,
    ''' on the last sibling.
    ''' </summary>
    Private Function IsNameFound(ByVal sNode As String, ByRef nav As Xml.XPath.XPathNavigator) As Boolean
        Dim bRet As Boolean = False

        Do
            bRet = (nav.Name.ToLower.CompareTo(sNode.ToLower) = 0)
        Loop Until bRet OrElse Not nav.MoveToNext

        Return bRet
    End Function

    ''' <summary>
    ''' Reads the first assemblyIdentity name and the first bindingRedirect oldVersion and
    ''' newVersion from "&lt;AppPath&gt;\&lt;EXEName&gt;.exe.config". It returns False when the file
    ''' or any of the three values is missing. The ByRef outputs can be partly filled before a later
    ''' value turns out to be missing.
    ''' </summary>
    Private Function GetOTBindRedirectString(ByRef sAssembly As String, ByRef sOldVer As String, ByRef sNewVer As String) As Boolean
        Dim xmlDoc As New Xml.XmlDocument
        Dim xmlNs As New Xml.XmlNamespaceManager(xmlDoc.NameTable)
        Dim node As Xml.XmlNode
        Dim sFile As String = PelviLix.modAppUtils.AppPath & "\" _
                                & PelviLix.modAppUtils.GetEXEName & ".exe.config"
        If Not PelviLix.modAppUtils.FileExists(sFile) Then
            Return False
        End If

        ' Assembly binding elements in .NET config files live in this namespace, so the XPath
        ' queries need the "a" prefix to match them.
        xmlNs.AddNamespace("a", "urn:schemas-microsoft-com:asm.v1")
        xmlDoc.Load(sFile)
        ' Each query is independent and takes the first match in document order, so with several
        ' dependentAssembly entries the name and the versions may come from different ones.
        node = xmlDoc.SelectSingleNode("//a:assemblyIdentity/@name", xmlNs)
        If node Is Nothing Then
            Return False
        Else
            sAssembly = node.Value
        End If

        node = xmlDoc.SelectSingleNode("//a:bindingRedirect/@oldVersion", xmlNs)
        If node Is Nothing Then
            Return False
        Else
            sOldVer = node.Value
        End If

        node = xmlDoc.SelectSingleNode("//a:bindingRedirect/@newVersion", xmlNs)
        If node Is Nothing Then
            Return False
        Else
            sNewVer = node.Value
        End If

        'Dispose of objects
        xmlDoc = Nothing
        node = Nothing
        xmlNs = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Collects the namespace-qualified names of concrete public classes that inherit, at any
    ''' depth, from oBaseClassType. Interfaces never match because their BaseType is Nothing. Every
    ''' exception, including a version rejection, is logged and rethrown as a plain
    ''' System.Exception.
    ''' </summary>
    Public Function GetObjectsByBaseTypeNET(ByVal sObjectsFile As String, ByVal oBaseClassType As System.Type, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        Dim tyObj As System.Type
        Dim tyType As System.Type
        Dim bIsTypeFound As Boolean
        Dim tyObjectv As Object

        Try
            If Not IsAssemblyVersionMatched(sObjectsFile) Then
                Return False
            End If

            ' A Nothing base type returns False only after the version check, so the user prompt
            ' may already have been shown by then.
            If oBaseClassType Is Nothing Then
                Return False
            End If

            nCount = 0
            For Each tyObjectv In GetTypes(Reflection.Assembly.LoadFrom(sObjectsFile))
                tyObj = CType(tyObjectv, System.Type)
                bIsTypeFound = False

                'get base type for object (not from the interface)
                tyType = tyObj.BaseType
                ' Every ancestor is visited even after a match; the flag just accumulates, for
                ' example C inherits B, B inherits A, with A as the target, gives True.
                While Not tyType Is Nothing
                    bIsTypeFound = bIsTypeFound Or tyType Is oBaseClassType
                    tyType = tyType.BaseType
                End While

                If bIsTypeFound Then
                    ' Abstract classes are left out.
                    If Not tyObj.IsAbstract Then
                        'Add progid to collection of classes
                        ReDim Preserve asProgIDs(nCount)
                        asProgIDs(nCount) = tyObj.Namespace & "." & tyObj.Name
                        nCount = nCount + 1S
                    End If
                End If

            Next tyObjectv
            Return True
        Catch ex As System.Exception
            modOTError.Log("GetObjectsByBaseTypeNET(" & sObjectsFile & "). Exception: " & ex.Message)
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists the public or nested-public classes and interfaces in every module of the assembly;
    ''' value types such as structures and enums are left out. Each failure is both logged and shown
    ''' in a message box before being rethrown as a plain System.Exception. A Nothing assembly
    ''' raises ArgumentNullException.
    ''' </summary>
    Private Function GetTypes(ByVal oAssembly As System.Reflection.Assembly) As Object()
        Dim al As New ArrayList
        Dim udtModule As System.Reflection.Module = Nothing

        If oAssembly Is Nothing Then Throw New ArgumentNullException("assembly")

        Try
            Dim tyObj As Type

            For Each udtModule In oAssembly.GetModules()
                For Each tyObj In udtModule.GetTypes()
                    If (tyObj.IsPublic Or tyObj.IsNestedPublic) And (tyObj.IsClass Or tyObj.IsInterface) Then
                        al.Add(tyObj)
                    End If
                Next tyObj
            Next udtModule

        Catch ex As System.Exception
            ' udtModule is still Nothing if GetModules itself failed, and otherwise holds the
            ' module whose type list could not be read.
            If udtModule Is Nothing Then
                modOTError.Log("Module GetTypes(Nothing). Exception: " & ex.Message)
                MsgBox("Module GetTypes(Nothing). Exception: " & ex.Message)
            Else
                modOTError.Log("Module GetTypes(" & udtModule.Name & "). Exception: " & ex.Message)
                MsgBox("Module GetTypes(" & udtModule.Name & "). Exception: " & ex.Message)
            End If
            Throw New System.Exception(ex.Message)
        End Try

        Return al.ToArray

    End Function

    ''' <summary>
    ''' Fills sProgId, the class GUID and the GUIDs of the interfaces the class implements as COM
    ''' sees them. Returns False for types without ClassInterfaceAttribute, for types without a type
    ''' info, for types that are not coclasses, and for types with no interfaces or an empty GUID.
    ''' </summary>
    Private Function GetClassInfoNET(ByVal tyType As Type, ByRef sProgId As String, ByRef tyClassId As System.Guid, ByRef atyInterfaces() As System.Guid) As Boolean
        Dim O As Object()
        Dim i As Integer, cnt As Integer
        Dim pITI As IntPtr
        Dim tia As System.Runtime.InteropServices.ComTypes.TYPEATTR
        Dim itiClass As System.Runtime.InteropServices.UCOMITypeInfo
        Dim tiaInterface As System.Runtime.InteropServices.ComTypes.TYPEATTR
        Dim pINT As IntPtr
        Dim itiInterface As System.Runtime.InteropServices.UCOMITypeInfo


        O = tyType.GetCustomAttributes(GetType(Runtime.InteropServices.ClassInterfaceAttribute), True)
        sProgId = ""
        tyClassId = System.Guid.Empty
        ' The ByRef outputs are reset first, so an early False always leaves "", Guid.Empty and
        ' Nothing behind.
        atyInterfaces = Nothing

        'Verify that the ClassInterfaceAttribute is found on the class
        If O.Length = 0 Then
            Return False
        End If

        ' Get the class TypeInfo from the .NET type
        pITI = System.Runtime.InteropServices.Marshal.GetITypeInfoForType(tyType)
        If pITI.Equals(IntPtr.Zero) Then
            Return False
        End If

        ' Get the classe's TYPEATTR
        itiClass = CType(System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(pITI), System.Runtime.InteropServices.UCOMITypeInfo)
        ' GetTypeAttr returns a pointer to an unmanaged TYPEATTR, which PtrToStructure copies into
        ' a managed structure before its fields are read.
        itiClass.GetTypeAttr(pINT)
        tia = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(pINT, GetType(System.Runtime.InteropServices.ComTypes.TYPEATTR)), System.Runtime.InteropServices.ComTypes.TYPEATTR)

        'Make sure .NET type kind is coclass
        If Not tia.typekind = System.Runtime.InteropServices.ComTypes.TYPEKIND.TKIND_COCLASS Then
            Return False
        End If

        'Loop on the implemented interface count to see if the class implements the interface
        For i = 0 To tia.cImplTypes - 1
            Dim hRefType As Integer
            ' An implemented-type entry with a zero handle is skipped, and such entries do not add
            ' to cnt.
            itiClass.GetRefTypeOfImplType(i, hRefType)

            'If a valid reference handle then see if is the interface we are looking for
            If hRefType <> 0 Then
                'Get the typeinfo for the reference type handle(interface implemented by the class)
                itiClass.GetRefTypeInfo(hRefType, itiInterface)

                'Get the TYPEATTR for the interface implemented by the class
                Dim pINTInterface As IntPtr
                itiInterface.GetTypeAttr(pINTInterface)
                tiaInterface = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(pINTInterface, GetType(System.Runtime.InteropServices.ComTypes.TYPEATTR)), System.Runtime.InteropServices.ComTypes.TYPEATTR)

                ' The interface list grows by one element per valid implemented type; cnt is both
                ' the next index and the final count.
                ReDim Preserve atyInterfaces(cnt)
                atyInterfaces(cnt) = tiaInterface.guid
                cnt += 1

                'Release the interface type attribute
                itiInterface.ReleaseTypeAttr(pINTInterface)
            End If
        Next i

        'Release the class type attribute
        itiClass.ReleaseTypeAttr(pINT)

        tyClassId = tyType.GUID
        If cnt = 0 Or tyClassId.Equals(System.Guid.Empty) Then
            Return False
        End If

        'If ProgIdAttribute not set for class, use classname as progid
        O = tyType.GetCustomAttributes(GetType(System.Runtime.InteropServices.ProgIdAttribute), True)
        ' ProgIdAttribute is preferred; otherwise the full type name is used, as in GetProgIdNET.
        If O.Length = 0 Then
            sProgId = tyType.FullName
        Else
            sProgId = CType(O(0), Runtime.InteropServices.ProgIdAttribute).Value
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns the ProgIdAttribute value when present, and otherwise Type.FullName. For a nested
    ''' type the full name uses '+', for example "Ns.Outer+Inner".
    ''' </summary>
    Private Function GetProgIdNET(ByVal tyType As System.Type) As String
        Dim O As Object()

        'If ProgIdAttribute not set for class, use classname as progid
        O = tyType.GetCustomAttributes(GetType(System.Runtime.InteropServices.ProgIdAttribute), True)
        If O.Length = 0 Then
            Return tyType.FullName
        Else
            Return CType(O(0), Runtime.InteropServices.ProgIdAttribute).Value
        End If
    End Function

    ''' <summary>
    ''' True only when the type implements every GUID in the array, and it stops at the first one
    ''' missing. An empty array returns True.
    ''' </summary>
    Private Function ImplementsInterfaceNET(ByVal sObjectsFile As String, ByVal tyType As System.Type, ByVal atyInterfaceId() As System.Guid) As Boolean
        Dim i As Integer
        For i = 0 To atyInterfaceId.Length - 1
            If Not ImplementsInterfaceNET(sObjectsFile, tyType, atyInterfaceId(i)) Then Return False
        Next i
        Return True
    End Function

    ''' <summary>
    ''' Checks through COM type information whether the class, seen as a coclass, lists an
    ''' implemented interface whose GUID equals tyInterfaceId. Errloc records how far the work got,
    ''' so the log line on an exception can identify the step that failed before the exception is
    ''' rethrown.
    ''' </summary>
    Private Function ImplementsInterfaceNET(ByVal sObjectsFile As String, ByVal tyType As System.Type, ByVal tyInterfaceId As System.Guid) As Boolean
        Dim Errloc As Integer
        Dim bDone As Boolean

        Try
            Dim O As Object()
            ' Types without ClassInterfaceAttribute, searched including inherited attributes,
            ' count as not implementing anything.
            O = tyType.GetCustomAttributes(GetType(System.Runtime.InteropServices.ClassInterfaceAttribute), True)
            Errloc = 0
            'Verify that the ClassInterfaceAttribute is found on the class
            If O.Length = 0 Then
                Return False
            End If

            Errloc = 1
            Dim i As Integer
            Dim pITI As IntPtr

            ' Get the class TypeInfo from the .NET type
            pITI = System.Runtime.InteropServices.Marshal.GetITypeInfoForType(tyType)
            If pITI.Equals(IntPtr.Zero) Then
                Return False
            End If

            Errloc = 2
            Dim itiClass As System.Runtime.InteropServices.UCOMITypeInfo = CType(System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(pITI), System.Runtime.InteropServices.UCOMITypeInfo)
            ' The wrapper object keeps its own reference to the type info, so the pointer returned
            ' by GetITypeInfoForType can be released straight away.
            System.Runtime.InteropServices.Marshal.Release(pITI)

            Errloc = 3

            ' Get the classe's TYPEATTR
            Dim pINT As IntPtr
            itiClass.GetTypeAttr(pINT)
            Dim tia As System.Runtime.InteropServices.ComTypes.TYPEATTR = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(pINT, GetType(System.Runtime.InteropServices.ComTypes.TYPEATTR)), System.Runtime.InteropServices.ComTypes.TYPEATTR)

            ' The Finally block releases the class TYPEATTR on every exit from this block,
            ' including the early Return for non-coclass types and any exception in the loop.
            Try
                'Make sure .NET type kind is coclass
                If Not tia.typekind = System.Runtime.InteropServices.ComTypes.TYPEKIND.TKIND_COCLASS Then
                    Return False
                End If

                Errloc = 4

                'Loop on the implemented interface count to see if the class implements the interface
                For i = 0 To tia.cImplTypes - 1
                    Dim hRefType As Integer
                    itiClass.GetRefTypeOfImplType(i, hRefType)

                    'If a valid reference handle then see if is the interface we are looking for
                    If hRefType <> 0 Then
                        Errloc = 5

                        'Get the typeinfo for the reference type handle(interface implemented by the class)
                        Dim itiInterface As System.Runtime.InteropServices.UCOMITypeInfo
                        itiClass.GetRefTypeInfo(hRefType, itiInterface)
                        Errloc = 6

                        'Get the TYPEATTR for the interface implemented by the class
                        Dim tiaInterface As System.Runtime.InteropServices.ComTypes.TYPEATTR
                        Errloc = 7
                        Dim pINTInterface As IntPtr
                        itiInterface.GetTypeAttr(pINTInterface)
                        tiaInterface = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(pINTInterface, GetType(System.Runtime.InteropServices.ComTypes.TYPEATTR)), System.Runtime.InteropServices.ComTypes.TYPEATTR)
                        Errloc = 8
                        ' The interface TYPEATTR is copied before being released, so its GUID is
                        ' still valid for this comparison after the release below.
                        bDone = tiaInterface.guid.Equals(tyInterfaceId)
                        Errloc = 9
                        'Release the interface type attribute
                        itiInterface.ReleaseTypeAttr(pINTInterface)

                        Errloc = 10
                        ' Stops at the first matching interface, and bDone stays True for the
                        ' return.
                        If bDone Then
                            Exit For
                        End If
                    End If
                Next i

                Errloc = 11
            Finally
                'Release the class type attribute
                itiClass.ReleaseTypeAttr(pINT)
            End Try

            ' False when no implemented interface had the wanted GUID, including coclasses that
            ' list no interfaces.
            Return bDone
        Catch ex As System.Exception
            modOTError.Log("Error Implementing " & sObjectsFile & " -" & Errloc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates either a COM object by ProgID, or a .NET object by type name from the assembly at
    ''' sPath. The .NET branch uses Activator.CreateInstanceFrom and unwraps the handle it returns,
    ''' so sProgID must be a type name, such as the namespace-qualified names collected by the .NET
    ''' scanners. Failures are logged with the kind, name and path, then rethrown.
    ''' </summary>
    Public Function CreateDotNetObject(ByVal sProgID As String, ByVal sPath As String, ByVal bComObj As Boolean) As Object
        Try
            If bComObj Then
                Return CreateObject(sProgID)
            Else
                ' CreateInstanceFrom returns an ObjectHandle rather than the object, and Unwrap
                ' yields the instance itself.
                Return System.Activator.CreateInstanceFrom(sPath, sProgID).Unwrap
            End If
        Catch ex As System.Exception
            'VB6 StdFormat throws "Wrong number of arguments or invalid property assignment" exception.
            modOTError.Log("Failed to create {0} object. ProgId={1}, Dll={2}", _
                    CStr(IIf(bComObj, "COM", ".NET")), sProgID, sPath)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' True when the ProgID has a non-empty CLSID in the registry. As with GetCLSID, CLSID text
    ''' that is not a GUID throws instead of returning False.
    ''' </summary>
    Public Function ObjectRegistered(ByVal sProgID As String) As Boolean
        Dim idTobj As System.Guid
        ObjectRegistered = GetCLSID(sProgID, idTobj)
    End Function
End Module
