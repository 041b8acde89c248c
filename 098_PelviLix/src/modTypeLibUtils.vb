' Finds creatable components in a COM type library or a .NET assembly, either by the interfaces
' they implement or by the class they derive from, and creates them by ProgID or by type name. The
' COM path reads the library with TLI and compares its file with the registered copy. It then
' looks up the ProgID of each qualifying coclass under HKEY_CLASSES_ROOT and confirms that the
' ProgID points back to the same CLSID before listing it. The .NET path first compares the
' assembly's references with the application config's bindingRedirect, which can show a Yes/No
' prompt, and then loads the assembly and filters its public types by COM type info or base type.
' The listing functions return names through a ByRef array and a Short counter, and the .NET scans
' let exceptions whose message starts with "Incompatible version" reach the caller even where they
' log and swallow other errors.
Option Strict On
Imports System.Xml
Imports System.Xml.XPath
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports CallaRo

Public Module modTypeLibUtils

    ''' <summary>
    ''' Resolves a ProgID to its class GUID from the default value of the ProgID's CLSID subkey
    ''' under HKEY_CLASSES_ROOT. It returns False and leaves tGUID untouched when the key or value
    ''' is missing or empty. A value that is not GUID text makes New Guid throw FormatException, and
    ''' that exception reaches the caller, including ObjectRegistered and the Safe* wrappers, which
    ''' call this outside their Try.
    ''' </summary>
    Public Function GetCLSID(ByVal sProgID As String, ByRef tGUID As System.Guid) As Boolean
        Dim sGUID As String
        Dim tRegKey As RegistryKey
        Dim oClsidKey As Object
        Dim tRoot As RegistryKey = Registry.ClassesRoot
        tRegKey = tRoot.OpenSubKey(sProgID & "\Clsid", False)
        ' Some systems seem to register it as CLSID instead of Clsid
        If (tRegKey Is Nothing) Then
            tRegKey = tRoot.OpenSubKey(sProgID & "\CLSID", False)
        End If
        If (tRegKey Is Nothing) Then
            Return False
        End If
        ' Passing "" as the default makes a missing default value come back as an empty string,
        ' which the length check below turns into False.
        oClsidKey = tRegKey.GetValue("", "")
        tRegKey.Close()
        If (oClsidKey Is Nothing) Then
            Return False
        End If
        sGUID = CStr(oClsidKey)
        If (sGUID.Length = 0) Then
            Return False
        End If
        tRoot = Nothing
        ' Create the guid
        tGUID = New Guid(sGUID)
        Return True
    End Function

    ''' <summary>
    ''' Does the reverse lookup of GetCLSID by reading the default value of CLSID\{guid}\ProgId.
    ''' tGUID is only read even though it is ByRef. When the value is empty, sProgID is left as ""
    ''' while False is returned.
    ''' </summary>
    Public Function GetProgId(ByRef tGUID As System.Guid, ByRef sProgID As String) As Boolean
        Dim oRegkey As RegistryKey
        Dim sGUID As String
        Dim oClsidKey As RegistryKey
        Dim tRoot As RegistryKey = Registry.ClassesRoot

        ' Fix so leading zeroes are preserved.
        sGUID = tGUID.ToString()

        ' Guid.ToString gives the hyphenated form without braces, so the braces are added here to
        ' match the registry key name.
        oClsidKey = tRoot.OpenSubKey("CLSID\{" & tGUID.ToString & "}\ProgId")
        If oClsidKey Is Nothing Then
            Return False
        End If
        sProgID = CStr(oClsidKey.GetValue("", ""))
        oClsidKey.Close()
        If sProgID.Length = 0 Then
            modOTError.Log("GetProgId: CLSID Value not set (empty) in registry." & vbCrLf & vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToUpper & "}}")
            Return False
        End If
        tRoot = Nothing
        Return True
    End Function

    ' Safe CreateObject method, checks that the ProgID is actually registered before execution
    ' Otherwise it will bring up the Windows CreateObject dialog

    Public Function SafeCreateObject(ByVal sProgID As String) As Object
        ' Returns Nothing when the ProgID has no CLSID entry or when CreateObject throws. On a
        ' throw the failure is logged and the VB Err object is cleared, so no stale error is left
        ' behind.
        Dim oObject As Object = Nothing
        Dim tGUID As System.Guid
        ' Get CLSID
        If GetCLSID(sProgID, tGUID) Then
            Try
                oObject = CreateObject(sProgID)
            Catch ex As System.Exception
                Err.Clear()
                modOTError.Log("SafeCreateObject; Error while creating object: '" & sProgID & "'")
            End Try
        End If
        Return oObject
    End Function

    ' Safe GetObject method, checks that the ClsID is actually registered before execution.

    Public Function SafeGetObject(ByVal sPath As String, ByVal sProgID As String) As Object
        ' Follows the same pattern as SafeCreateObject but binds through GetObject with a file
        ' path plus class. Nothing means the class is not registered or the bind failed.
        Dim oObject As Object = Nothing
        Dim tGUID As System.Guid
        ' Get CLSID
        If GetCLSID(sProgID, tGUID) Then
            Try
                oObject = GetObject(sPath, sProgID)
            Catch ex As System.Exception
                Err.Clear()
                modOTError.Log("SafeGetObject; Error while creating object: '" & sPath & "' ; '" & sProgID & "'")
            End Try
        End If
        Return oObject
    End Function

    ''' <summary>
    ''' Wraps a single interface GUID in a one-element array for the multi-GUID overload below.
    ''' </summary>
    Public Function GetObjectsByInterface(ByVal sObjectsFile As String, ByVal sInterfaceGUID As String, ByVal sCOMPrefix As String, ByVal oBaseType As System.Type, ByVal bCheckRegistrationLocation As Boolean, ByVal bDotNet As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        Dim asInterfaceGUID(0) As String
        asInterfaceGUID(0) = sInterfaceGUID
        Return GetObjectsByInterface(sObjectsFile, asInterfaceGUID, sCOMPrefix, oBaseType, bCheckRegistrationLocation, bDotNet, asProgIDs, nCount)
    End Function

    ''' <summary>
    ''' Chooses between the COM and .NET scans for the file. With bDotNet set, a file that loads as
    ''' an assembly goes straight to the .NET scan. Otherwise a file that passes the COM
    ''' type-library check is scanned as COM, and an assembly is the fallback. Example: with bDotNet
    ''' False, a plain assembly fails IsValidTypeLibCOM, passes IsValidTypeLibNET and is still
    ''' scanned as .NET. Any exception is logged with the file name and rethrown.
    ''' </summary>
    Public Function GetObjectsByInterface(ByVal sObjectsFile As String, ByVal asInterfaceGUID() As String, ByVal sCOMPrefix As String, ByVal oBaseType As System.Type, ByVal bCheckRegistrationLocation As Boolean, ByVal bDotNet As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        Try
            If bDotNet Then
                If IsValidTypeLibNET(sObjectsFile) Then
                    Return GetObjectsByInterfaceNET(sObjectsFile, asInterfaceGUID, oBaseType, bCheckRegistrationLocation, asProgIDs, nCount)
                End If
            End If

            ' Always check COM
            If IsValidTypeLibCOM(sObjectsFile) Then
                Return GetObjectsByInterfaceCOM(sObjectsFile, asInterfaceGUID, sCOMPrefix, bCheckRegistrationLocation, asProgIDs, nCount)
                ' Add a fallback check to .NET assembly if invalid COM type lib.
            ElseIf IsValidTypeLibNET(sObjectsFile) Then
                Return GetObjectsByInterfaceNET(sObjectsFile, asInterfaceGUID, oBaseType, bCheckRegistrationLocation, asProgIDs, nCount)
            Else
                ' Type library invalid or not registered
                modOTError.Log("GetObjectsByInterface: Type library invalid or not registered - " & sObjectsFile)
                ' nCount and asProgIDs are not reset on this path, so callers must rely on the
                ' False result rather than on the counter.
                Return False
            End If
        Catch excep As System.Exception
            modOTError.Log("{0}: GetObjectsByInterface failed - {1}", sObjectsFile, excep.Message)
            Throw excep
        End Try
    End Function


    ''' <summary>
    ''' A file counts as a valid COM type library only if TLI can read it and the registry holds a
    ''' library with the same GUID, major and minor version and LCID. Either failure throws inside
    ''' the Try and becomes False. Creating the TLI object sits outside the Try, so a failure there
    ''' propagates instead.
    ''' </summary>
    Public Function IsValidTypeLibCOM(ByVal sTypeLibFile As String) As Boolean
        Dim tTLIApp As TLI.TLIApplication
        Dim tTypeLib As TLI.TypeLibInfo
        Dim tRegTypelib As TLI.TypeLibInfo
        Dim oTypeLibInfoClass As System.Type
        ' Class GUID used to create the TLI application object through late-bound activation;
        ' GetObjectsByInterfaceCOM uses the same one.
        oTypeLibInfoClass = System.Runtime.InteropServices.Marshal.GetTypeFromCLSID(New System.Guid("8B21775E-717D-11CE-AB5B-D41203C10000"))
        ' Create TLI object
        tTLIApp = CType(Activator.CreateInstance(oTypeLibInfoClass), TLI.TLIApplication)
        ' Get typelib information for the type library from the file
        Try
            tTypeLib = tTLIApp.TypeLibInfoFromFile(sTypeLibFile)
            ' Get registerred information
            tRegTypelib = tTLIApp.TypeLibInfoFromRegistry(tTypeLib.GUID, tTypeLib.MajorVersion, tTypeLib.MinorVersion, tTypeLib.LCID)
        Catch oErr As System.Exception
            ' Invalid types library 
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns True when Assembly.LoadFrom succeeds on the path; any load failure, such as a native
    ''' DLL or a missing file, returns False. The loaded assembly stays in the application domain
    ''' even though the reference is dropped.
    ''' </summary>
    Public Function IsValidTypeLibNET(ByVal sTypeLibFile As String) As Boolean
        Dim tAsm As System.Reflection.Assembly
        Try
            ' Loads from Windows\Assembly
            tAsm = System.Reflection.Assembly.LoadFrom(sTypeLibFile)
            tAsm = Nothing
        Catch oErr As System.Exception
            Return False
        End Try
        Return True
    End Function

    ' For additional validation check registry also.
    Public Function CheckRegistryProgId(ByVal sProgID As String, ByRef tGUID As Guid) As Boolean
        Dim sRegistryCLSID As String
        Dim sInprocServer As String
        Dim tLicenseGuid As Guid
        Dim tRegKey As RegistryKey
        Dim tRoot As RegistryKey = Registry.ClassesRoot

        tRegKey = tRoot.OpenSubKey(sProgID & "\CLSID")
        If tRegKey Is Nothing Then
            ' ProgId not registered, should really never happen here
            modOTError.Log("CheckRegistryProgId: Failed to open CLSID subkey." & vbCrLf & vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToUpper & "}}")
            Return False
        End If
        ' Get the Clsid value
        sRegistryCLSID = CStr(tRegKey.GetValue(""))
        tRegKey.Close()
        If Len(sRegistryCLSID) = 0 Then
            modOTError.Log("CheckRegistryProgId: CLSID value not set (empty) in registry." & vbCrLf & vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToUpper & "}}")
            Return False
        End If
        ' Check inprocserver to find out if it's made in VB6
        tRegKey = tRoot.OpenSubKey("CLSID\" & sRegistryCLSID & "\InprocServer32")
        If tRegKey Is Nothing Then
            ' Really should never happen here
            modOTError.Log("CheckRegistryProgId: Failed to open InprocServer32 subkey." & vbCrLf & vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToUpper & "}}")
            Return False
        End If
        ' Only the file-name part of the server path is kept, so the comparison below ignores the
        ' folder.
        sInprocServer = System.IO.Path.GetFileName(CStr(tRegKey.GetValue("")))
        tRegKey.Close()
        tRoot = Nothing
        ' Special case for VB5/VB6 "internal DLL running in IDE"
        If StrComp(sInprocServer, "VB6DEBUG.DLL", CompareMethod.Text) = 0 Then
            modOTError.Log("CheckRegistryProgId: Detected DLL running in VB6 debug mode." & vbCrLf & vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToUpper & "}}")
            Return True
        End If
        ' Create license guid from the registry clsid
        tLicenseGuid = New Guid(sRegistryCLSID)
        ' Compare object guid with the License class guid
        If Not tGUID.Equals(tLicenseGuid) Then
            modOTError.Log("CheckRegistryProgId: Not equals GUIDs. " & sProgID & vbCrLf & vbTab & "Required GUID={{" & tGUID.ToString.ToUpper & "}}, " & vbCrLf & vbTab & "Registry GUID={{" & tLicenseGuid.ToString.ToUpper & "}}")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Single-GUID overload that wraps the GUID in a one-element array.
    ''' </summary>
    Public Function GetObjectsByInterfaceCOM(ByVal sObjectsFile As String, ByVal sInterfaceGUID As String, ByVal sCOMPrefix As String, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        Dim asInterfaceGUID(0) As String

        asInterfaceGUID(0) = sInterfaceGUID
        Return GetObjectsByInterfaceCOM(sObjectsFile, asInterfaceGUID, sCOMPrefix, bCheckRegistrationLocation, asProgIDs, nCount)
    End Function

    ''' <summary>
    ''' Lists coclasses of a registered COM type library that implement every requested interface.
    ''' Each found ProgID is prefixed with sCOMPrefix and appended to asProgIDs, with nCount
    ''' counting them. Unlike IsValidTypeLibCOM, this does not catch TLI errors, so an unreadable or
    ''' unregistered library throws. It returns True after the scan even when nothing matched.
    ''' </summary>
    Public Function GetObjectsByInterfaceCOM(ByVal sObjectsFile As String, ByVal asInterfaceGUID() As String, ByVal sCOMPrefix As String, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        Dim tTLIApp As TLI.TLIApplication
        Dim tTypeLib As TLI.TypeLibInfo
        Dim tRegTypelib As TLI.TypeLibInfo
        Dim tCoClass As TLI.CoClassInfo
        Dim tIntf As TLI.InterfaceInfo
        Dim sProgID As String = Nothing
        Dim tTargetGuid As System.Guid
        Dim atIntfGuids() As System.Guid
        Dim abMatchedIntf() As Boolean, nIdx As Integer, nIdx2 As Integer, bMatched As Boolean
        Dim oTypeLibInfoClass As System.Type

        oTypeLibInfoClass = System.Runtime.InteropServices.Marshal.GetTypeFromCLSID(New System.Guid("8B21775E-717D-11CE-AB5B-D41203C10000"))
        ' Create TLI object
        tTLIApp = CType(Activator.CreateInstance(oTypeLibInfoClass), TLI.TLIApplication)
        ' nCount restarts at zero, but the array is only resized when a match is added. With no
        ' match, asProgIDs keeps whatever the caller passed in, so read only the first nCount
        ' entries.
        nCount = 0
        ' Create the GUID
        ReDim atIntfGuids(asInterfaceGUID.Length - 1)
        ' atIntfGuids and abMatchedIntf are parallel: abMatchedIntf(n) records whether the current
        ' coclass has shown interface atIntfGuids(n).
        ReDim abMatchedIntf(asInterfaceGUID.Length - 1)
        ' A malformed GUID string throws here, before the library is opened.
        For nIdx = 0 To asInterfaceGUID.Length - 1
            ' Crate the guid
            atIntfGuids(nIdx) = New System.Guid(asInterfaceGUID(nIdx))
        Next nIdx
        ' Get typelib information for the type library from the file
        tTypeLib = tTLIApp.TypeLibInfoFromFile(sObjectsFile)
        ' Get registerred information
        tRegTypelib = tTLIApp.TypeLibInfoFromRegistry(tTypeLib.GUID, tTypeLib.MajorVersion, tTypeLib.MinorVersion, tTypeLib.LCID)
        ' Check that the file matches the file in the registry
        If StrComp(tTypeLib.ContainingFile, tRegTypelib.ContainingFile, CompareMethod.Text) <> 0 Then
            ' Special case - if we're running in VB IDE and the registered version is a .vbp or .vbg file,
            ' don't return false from here.
            If StrComp(Microsoft.VisualBasic.Right(tRegTypelib.ContainingFile, 4), ".vbp") <> 0 And StrComp(Microsoft.VisualBasic.Right(tRegTypelib.ContainingFile, 4), ".vbg") <> 0 Then
                ' Reached when the registered path differs and does not end in .vbp or .vbg. Those
                ' suffixes are compared with StrComp's default binary mode, so only the lowercase
                ' forms are treated as an IDE project. The mismatch is always logged, but it
                ' becomes a False result only when bCheckRegistrationLocation is set.
                modOTError.Log("GetObjectsByInterfaceCOM: Library registered on different location. File=" & tTypeLib.ContainingFile & ", Registered: " & tRegTypelib.ContainingFile)
                ' Library file registered?
                If bCheckRegistrationLocation Then
                    Return False
                End If
            Else
                ' In the IDE case the mismatch is only logged, and the scan goes on with the
                ' file's own library.
                modOTError.Log("Running in VB IDE: " & tRegTypelib.ContainingFile & " (" & tTypeLib.ContainingFile & ")")
            End If
            ' some components are for internal compilation only (test files), causing false failures in PST.
        End If
        ' Loop through the coclasses..
        For Each tCoClass In tTypeLib.CoClasses
            ' Reset bMatched
            For nIdx2 = 0 To abMatchedIntf.Length - 1
                ' The flags start clear for each coclass, so interfaces seen on one coclass never
                ' count toward another.
                abMatchedIntf(nIdx2) = False
            Next nIdx2
            ' Loop through the interfaces
            For Each tIntf In tCoClass.Interfaces
                ' tIntf.GUID is the interface GUID text from TLI, parsed here so it compares by
                ' value with the requested GUIDs.
                tTargetGuid = New System.Guid(tIntf.GUID)
                ' Check that we have a match on one of the interface id's
                For nIdx = 0 To atIntfGuids.Length - 1
                    ' When this interface is one of the requested ones, its flag is set and all
                    ' flags are re-checked. Example: requested {A, B} and a coclass listing B, X,
                    ' A. B sets flag 1 only, X matches nothing, and A sets flag 0, so all flags
                    ' are true and the coclass is taken.
                    If tTargetGuid.Equals(atIntfGuids(nIdx)) Then
                        ' Set matched to true
                        abMatchedIntf(nIdx) = True
                        ' Check if all matched then
                        bMatched = True
                        For nIdx2 = 0 To abMatchedIntf.Length - 1
                            If Not abMatchedIntf(nIdx2) Then
                                bMatched = False
                                Exit For
                            End If
                        Next nIdx2
                        ' The coclass qualifies. Its CLSID is turned into a ProgID through the
                        ' registry and then cross-checked by CheckRegistryProgId, so an entry
                        ' whose registration is missing or points elsewhere is logged and skipped.
                        ' A coclass with no ProgId key is skipped without a log line.
                        If bMatched Then
                            ' Get class id from typelib
                            tTargetGuid = New System.Guid(tCoClass.GUID)
                            ' Get Progid from type library
                            If GetProgId(tTargetGuid, sProgID) Then
                                ' Check that the object is still registered in the registry & that the GUID matches
                                If CheckRegistryProgId(sProgID, tTargetGuid) Then
                                    ' Replace with resize redim preserve
                                    ReDim Preserve asProgIDs(nCount)
                                    ' ReDim Preserve grows the array by one per hit, so after at
                                    ' least one hit the array length equals nCount. The prefix is
                                    ' concatenated as given, with no separator.
                                    asProgIDs(nCount) = sCOMPrefix & sProgID
                                    ' nCount is a Short, so more than 32767 hits would raise an
                                    ' overflow.
                                    nCount = nCount + 1S
                                Else
                                    modOTError.Log("GetObjectsByInterfaceCOM: ProgId and CLSID didn't match the registry." & vbCrLf & vbTab & sProgID & ", GUID={{" & tTargetGuid.ToString.ToString & "}}")
                                End If
                            End If
                            ' Skip out of outer look
                            Exit For
                        End If
                    End If
                Next nIdx
            Next tIntf
        Next tCoClass
        Return True
    End Function

    ''' <summary>
    ''' Single-GUID overload of the .NET scan.
    ''' </summary>
    Public Function GetObjectsByInterfaceNET(ByVal sObjectsFile As String, ByVal sInterfaceGUID As String, ByVal oBaseType As System.Type, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        Dim asInterfaceGUID(0) As String
        asInterfaceGUID(0) = sInterfaceGUID
        Return GetObjectsByInterfaceNET(sObjectsFile, asInterfaceGUID, oBaseType, bCheckRegistrationLocation, asProgIDs, nCount)
    End Function

    ''' <summary>
    ''' Decides whether a referenced assembly version passes the config's bindingRedirect. sOldVer
    ''' holds a range "low-high" split at the last '-', or one version. Once
    ''' past the early returns, all five strings must parse as System.Version or this throws.
    ''' </summary>
    Private Function IsVersionValid(ByVal sCheckVer As String, ByVal sOldVer As String, ByVal sNewVer As String, ByVal sAppVer As String) As Boolean
        Dim oVer1 As System.Version
        Dim oVer2 As System.Version
        Dim oVer3 As System.Version
        Dim oNewVer As System.Version
        Dim oAppVer As System.Version
        Dim sOldVer1 As String
        Dim sOldVer2 As String
        Dim nSpaceIndex As Integer

        ' A newVersion that equals the reference version as a string is accepted at once, before
        ' any parsing.
        If (sNewVer.CompareTo(sCheckVer) = 0) Then
            Return True
        End If

        nSpaceIndex = sOldVer.LastIndexOf("-"c)
        If nSpaceIndex < 0 Then
            sOldVer1 = sOldVer
            sOldVer2 = sOldVer
        Else
            sOldVer1 = sOldVer.Substring(0, nSpaceIndex)
            sOldVer2 = sOldVer.Substring(nSpaceIndex + 1, sOldVer.Length - nSpaceIndex - 1)
        End If

        ' A '*' anywhere in either bound accepts any version.
        If sOldVer1.IndexOf("*"c) >= 0 Or sOldVer2.IndexOf("*"c) >= 0 Then
            Return True
        End If
        oVer1 = New System.Version(sCheckVer)
        oVer2 = New System.Version(sOldVer1)
        oVer3 = New System.Version(sOldVer2)
        oNewVer = New System.Version(sNewVer)
        oAppVer = New System.Version(sAppVer)
        If oNewVer.CompareTo(oAppVer) <> 0 Then
            ' Allow .net types compiled in VB6 to run in a patched VB6 environment
            If oVer1.CompareTo(oAppVer) <> 0 Then
                Return False
            Else
                Return True
            End If
        Else
            ' A single old version equal to newVersion accepts any reference version.
            If oVer2.CompareTo(oVer3) = 0 And oVer2.CompareTo(oNewVer) = 0 Then
                Return True
            Else
                ' A range written high-low is swapped, so oVer2 is always the low bound and oVer3
                ' the high one.
                If oVer3.CompareTo(oVer2) < 0 Then
                    oVer2 = New System.Version(sOldVer2)
                    oVer3 = New System.Version(sOldVer1)
                End If
                If oVer1.CompareTo(oVer2) < 0 Then
                    Return False
                ElseIf oVer1.CompareTo(oVer2) >= 0 And oVer1.CompareTo(oVer3) <= 0 Then
                    Return True
                ElseIf oVer1.CompareTo(oVer3) > 0 Then
                    Return False
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Checks the references of the assembly at sObjectsFile against the application config's
    ''' bindingRedirect before any type is listed. With no usable redirect the file is accepted.
    ''' Otherwise references are walked from the last to the first, and the first one whose name
    ''' matches decides the result. A pass returns True; a failed check, or no matching reference at
    ''' all, becomes an "Incompatible version" exception that the Catch turns into a Yes/No prompt.
    ''' </summary>
    Private Function IsAssemblyVersionMatched(ByVal sObjectsFile As String) As Boolean
        Dim nIdx As Integer
        ' This is for OTBase.dll and strong name
        Dim sLibAssemblyName As String = "otbase"
        Dim sAssemblyName As String
        Dim sNewVerString As String = Nothing    ' [Assembly\bindingRedirect\newVer]
        Dim sAssemblyString As String = Nothing  ' Used by random dll with strong name
        Dim sOldVerString As String = Nothing
        Try

            ' A missing config file or any missing attribute leaves nothing to enforce, so the
            ' file passes.
            If Not GetOTBindRedirectString(sAssemblyString, sOldVerString, sNewVerString) Then
                Return True
            End If
            Dim assembly As System.Reflection.Assembly
            ' LoadFrom loads the assembly into the application domain, and the listing functions
            ' call LoadFrom again on the same path afterward.
            assembly = System.Reflection.Assembly.LoadFrom(sObjectsFile)
            Dim assemblyName() As System.Reflection.AssemblyName
            assemblyName = assembly.GetReferencedAssemblies()
            Dim lowerBound As Integer = assemblyName.GetLowerBound(0)
            Dim upperBound As Integer = assemblyName.GetUpperBound(0)
            '  Iterates through the referenced assemblies
            Dim aName As System.Reflection.AssemblyName
            Dim sAppVer As String
            ' sAppVer is compared with reference versions as text or parsed inside IsVersionValid,
            ' so it must be text that System.Version can parse when the redirect path is used.
            sAppVer = GetAssemblyVersion()
            For nIdx = upperBound To lowerBound Step -1  ' assemblyName
                aName = CType(assemblyName.GetValue(nIdx), System.Reflection.AssemblyName)
                sAssemblyName = aName.Name.ToString().ToLower()

                ' Search for "OTBase" or strong name
                If (sAssemblyString.Length > 0) Then
                    '  compare binding version with the systemVersion if the assembly long name is matched
                    If sAssemblyName.ToLower().CompareTo(sAssemblyString.ToLower()) = 0 Then
                        ' Names are compared in lowercase. The config's assembly name selects
                        ' which reference is checked, and its version goes through the range rules
                        ' of IsVersionValid.
                        If Not IsVersionValid(aName.Version.ToString(), sOldVerString, sNewVerString, sAppVer) Then
                            aName = Nothing
                            assembly = Nothing
                            assemblyName = Nothing
                            Throw New System.Exception("Incompatible version found: " & sObjectsFile)
                        End If

                        Return True
                    End If
                Else
                    ' Used by otbase.dll
                    If sAssemblyName.ToLower().StartsWith(sLibAssemblyName.ToLower()) Then
                        ' This branch runs only when the config's name attribute is empty. A
                        ' reference whose name starts with the hard-coded prefix must then carry
                        ' exactly the application's version string.
                        If aName.Version.ToString() = sAppVer Then
                            Return True
                        End If
                        aName = Nothing
                        assembly = Nothing
                        assemblyName = Nothing
                        Throw New System.Exception("Incompatible version found: " & sObjectsFile)
                    End If
                End If
            Next nIdx
            aName = Nothing
            assembly = Nothing
            assemblyName = Nothing
            ' Reached when no reference matched the configured name or prefix, which is treated as
            ' incompatible as well.
            Throw New System.Exception("Incompatible version found: " & sObjectsFile & " - No matching Assembly.")
        Catch e As System.Exception
            modOTError.Log("IsAssemblyVersionMatched(" & sObjectsFile & "). Exception: " & e.Message)
            ' The message prefix is what the listing functions test for in order to rethrow
            ' instead of logging the error away. Choosing No rethrows it with the same message;
            ' choosing Yes returns False, so the caller skips the file.
            If e.Message.StartsWith("Incompatible version") = True Then
                Dim myDialogResult As System.Windows.Forms.DialogResult
                myDialogResult = System.Windows.Forms.MessageBox.Show("Incompatible version found: " & sObjectsFile & " may need to be recompiled." & vbCrLf & vbCrLf & "Select Yes button to continue running OmniTrader and all your setting related to this file will be lost." & vbCrLf & "Select No button to terminate OmniTrader and prevent lost settings related to this file.", "WARNING - File incompatible", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning)
                If myDialogResult = System.Windows.Forms.DialogResult.No Then
                    modOTError.Log("IsAssemblyVersionMatched(" & sObjectsFile & "). Exception: " & e.Message & "  User select terminating OT.")
                    Throw New System.Exception(e.Message)
                Else
                    Return False
                End If
            Else
                ' Other failures, such as a load error, are rethrown as a plain Exception carrying
                ' the same message.
                Throw New System.Exception(e.Message)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists types of a .NET assembly that are visible to COM and that either implement every
    ''' requested interface in their COM type info or derive directly from oBaseType. Interface
    ''' matches must also pass CheckRegistryProgId and are listed by ProgID. Base-type matches are
    ''' listed as Namespace.Name without a registry check. bCheckRegistrationLocation is not read
    ''' here.
    ''' </summary>
    Public Function GetObjectsByInterfaceNET(ByVal sObjectsFile As String, ByVal asInterfaceGUID() As String, ByVal oBaseType As System.Type, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        Dim oAsm As System.Reflection.Assembly
        Dim oType As System.Type
        Dim acInterfaceGUID() As System.Guid
        Dim sProgId As String
        Dim nIdx As Integer
        Try
            If Not IsAssemblyVersionMatched(sObjectsFile) Then
                Return False
            End If
            Dim tInterfaceGUID As System.Guid
            ReDim acInterfaceGUID(asInterfaceGUID.Length - 1)
            For nIdx = 0 To asInterfaceGUID.Length - 1
                ' A malformed GUID throws FormatException, which the Catch logs and turns into
                ' False.
                acInterfaceGUID(nIdx) = New System.Guid(asInterfaceGUID(nIdx))
            Next nIdx

            nCount = 0
            ' Loads from Windows\Assembly
            oAsm = System.Reflection.Assembly.LoadFrom(sObjectsFile)
            For Each oType In GetTypes(oAsm)
                ' Check that the type info is public
                If System.Runtime.InteropServices.Marshal.IsTypeVisibleFromCom(oType) = True Then
                    ' ImplementsInterfaceNET returns True for an empty GUID array, so with no
                    ' interfaces requested every COM-visible type takes this branch.
                    If ImplementsInterfaceNET(sObjectsFile, oType, acInterfaceGUID) = True Then

                        ' Get  Object name
                        sProgId = GetProgIdNET(oType)
                        ' oType.GUID is the CLSID the runtime gives the type, and it must equal
                        ' the CLSID registered for its ProgID.
                        If CheckRegistryProgId(sProgId, oType.GUID) Then
                            ' Replace with resize redim preserve
                            ReDim Preserve asProgIDs(nCount)
                            asProgIDs(nCount) = sProgId
                            nCount = nCount + 1S
                        Else
                            modOTError.Log("GetObjectsByInterfaceNET: ProgId and CLSID didn't match the registry." & vbCrLf & vbTab & sProgId & ", GUID={{" & oType.GUID.ToString.ToUpper & "}}")
                        End If
                    ElseIf (oType.BaseType Is oBaseType) And Not (oBaseType Is Nothing) Then
                        ' Replace with resize redim preserve
                        ReDim Preserve asProgIDs(nCount)
                        ' Only the immediate base type is compared, unlike
                        ' GetObjectsByBaseTypeNET, which walks the whole chain.
                        asProgIDs(nCount) = oType.Namespace & "." & oType.Name
                        nCount = nCount + 1S
                    End If
                End If
            Next oType

            Return True
            ' Check exception
        Catch excep As System.Exception
            ' Throw rethrows the incompatibility raised by IsAssemblyVersionMatched unchanged;
            ' every other error is logged and becomes False.
            If excep.Message.StartsWith("Incompatible version") Then Throw
            modOTError.Log("GetObjectsByInterfaceNET(" & sObjectsFile & "). Exception: " & excep.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists types whose interface list holds the given interface Type by object identity, so both
    ''' must resolve to the same loaded Type. GetInterfaces includes inherited interfaces, and no
    ''' COM-visibility or registry check is made here.
    ''' </summary>
    Public Function GetObjectsByInterfaceNET(ByVal sObjectsFile As String, ByVal oInterface As System.Type, ByRef asObjects() As String, ByRef nCount As Short) As Boolean
        Dim oAsm As System.Reflection.Assembly
        Dim oType As System.Type
        Dim bFound As Boolean
        Dim oParentType As System.Type

        Try
            If Not IsAssemblyVersionMatched(sObjectsFile) Then
                Return False
            End If
            nCount = 0
            ' Loads from Windows\Assembly
            oAsm = System.Reflection.Assembly.LoadFrom(sObjectsFile)
            For Each oType In GetTypes(oAsm)
                ' Check that the interface is implemented
                bFound = False
                For Each oParentType In oType.GetInterfaces()
                    If oInterface Is oParentType Then
                        bFound = True
                        ' Add to list and exit for...
                        ReDim Preserve asObjects(nCount)
                        asObjects(nCount) = oType.Namespace & "." & oType.Name
                        nCount = nCount + 1S
                        ' Exit For stops after the first match, so each type is listed at most
                        ' once.
                        Exit For
                    End If
                Next oParentType
            Next oType
            Return True
            ' Check exception
        Catch excep As System.Exception
            If excep.Message.StartsWith("Incompatible version") Then Throw
            modOTError.Log("GetObjectsByInterfaceNET(" & sObjectsFile & "). Exception: " & excep.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks the navigator's following siblings, starting at its current node, until one has the
    ''' given name, ignoring case. The navigator is moved in place, so the caller's navigator ends
    ''' on the match. When nothing matches, it ends on the last sibling and the result is False.
    ''' </summary>
    Private Function IsNameFound(ByVal sNode As String, ByRef nav As XPathNavigator) As Boolean
        Dim sNodeValue As String
        Dim found As Boolean = False
        Do While True
            sNodeValue = nav.Name.ToLower()
            found = (sNodeValue.CompareTo(sNode.ToLower()) = 0)
            If found = True Then Exit Do
            If Not nav.MoveToNext() Then
                Exit Do
            End If
        Loop
        Return found
    End Function
    ' bind redirect for "/OTBase"
    ' bind redirect for random dll with strong name.
    Private Function GetOTBindRedirectString(ByRef sAssembly As String, ByRef sOldVer As String, ByRef sNewVer As String) As Boolean
        ' Reads the assembly name and bindingRedirect range from the executable's .config file in
        ' the application folder. Each SelectSingleNode takes the first match in document order,
        ' so with several dependentAssembly entries the values come from the first name and the
        ' first redirect found. It returns False when the file or any of the three attributes is
        ' missing, and outputs read before that point stay set.
        Dim xmlDoc As XmlDocument = New XmlDocument()
        Dim xmlnsManager As XmlNamespaceManager = New XmlNamespaceManager(xmlDoc.NameTable)
        Dim xmlNode As XmlNode
        Dim sExePath As String = AppPath & "\" & GetEXEName() & ".exe.config"

        If Not FileExists(sExePath) Then
            Return False
        End If

        ' The prefix "a" is bound to the assembly-binding namespace because the config elements
        ' sit in that default namespace, and an unprefixed XPath name would not match them.
        xmlnsManager.AddNamespace("a", "urn:schemas-microsoft-com:asm.v1")

        xmlDoc.Load(sExePath)
        ' <assemblyIdentity name="TalleVik" publicKeyToken="BA3182E2971B4046" culture="neutral" />
        xmlNode = xmlDoc.SelectSingleNode("//a:assemblyIdentity/@name", xmlnsManager)
        If xmlNode Is Nothing Then
            Return False
        End If
        sAssembly = xmlNode.Value
        ' <bindingRedirect oldVersion="0.0.0.0-2.0.0.3" newVersion="2.0.0.3" />
        xmlNode = xmlDoc.SelectSingleNode("//a:bindingRedirect/@oldVersion", xmlnsManager)
        If xmlNode Is Nothing Then
            Return False
        End If
        sOldVer = xmlNode.Value

        xmlNode = xmlDoc.SelectSingleNode("//a:bindingRedirect/@newVersion", xmlnsManager)
        If xmlNode Is Nothing Then
            Return False
        End If
        sNewVer = xmlNode.Value
        xmlDoc = Nothing
        xmlNode = Nothing
        xmlnsManager = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Lists non-abstract types that derive from oBaseClassType at any depth, as Namespace.Name.
    ''' Unlike the other .NET scans, every exception is logged and rethrown with its message kept,
    ''' so the "Incompatible version" prefix still reaches the caller.
    ''' </summary>
    Public Function GetObjectsByBaseTypeNET(ByVal sObjectsFile As String, ByVal oBaseClassType As System.Type, ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
        Dim oAsm As System.Reflection.Assembly = Nothing
        Dim oType As System.Type
        Dim oCurrentBaseClass As System.Type
        Dim bIsSubclass As Boolean
        Try
            If Not IsAssemblyVersionMatched(sObjectsFile) Then
                Return False
            End If


            ' This check comes after the version check, so a null base type can still trigger the
            ' incompatibility prompt.
            If oBaseClassType Is Nothing Then
                Return False
            End If

            nCount = 0
            oAsm = System.Reflection.Assembly.LoadFrom(sObjectsFile)

            For Each oType In GetTypes(oAsm)
                ' Check that the type is a subclass of baseType and not abstract
                bIsSubclass = False
                ' Walks the whole base chain; Or keeps the loop going after a hit, but the flag
                ' stays True. Interfaces have no BaseType, so they never qualify.
                oCurrentBaseClass = oType.BaseType
                While oCurrentBaseClass IsNot Nothing
                    bIsSubclass = bIsSubclass Or (oCurrentBaseClass Is oBaseClassType)
                    oCurrentBaseClass = oCurrentBaseClass.BaseType
                End While
                If bIsSubclass And Not oType.IsAbstract Then
                    ReDim Preserve asProgIDs(nCount)
                    asProgIDs(nCount) = oType.Namespace & "." & oType.Name
                    nCount = nCount + 1S
                End If
            Next oType
            Return True
        Catch excep As System.Exception
            modOTError.Log("GetObjectsByBaseTypeNET(" & sObjectsFile & "). Exception: " & excep.Message)
            Throw New System.Exception(excep.Message)
        End Try
    End Function

    ''' <summary>
    ''' Collects the public and nested-public classes and interfaces of every module in the
    ''' assembly. tmpMod remembers the module being scanned, so a failure, such as a type that
    ''' cannot be loaded, names that module in the log and in a message box. A failure before the
    ''' first module shows "Nothing" instead. Either way, only the message is rethrown.
    ''' </summary>
    Private Function GetTypes(ByVal oAssembly As System.Reflection.Assembly) As Object()
        Dim listOfTypes As ArrayList = New ArrayList()
        Dim tmpMod As System.Reflection.Module = Nothing

        If oAssembly Is Nothing Then Throw New ArgumentNullException("assembly")
        Try
            Dim tmod As System.Reflection.Module
            For Each tmod In oAssembly.GetModules()
                tmpMod = tmod
                Dim t As System.Type
                For Each t In tmod.GetTypes()
                    If (t.IsPublic Or t.IsNestedPublic) And (t.IsClass Or t.IsInterface) Then
                        listOfTypes.Add(t)
                    End If
                Next
            Next
        Catch e As System.Exception
            If tmpMod Is Nothing Then
                modOTError.Log("Module GetTypes(" & "Nothing" & "). Exception: " & e.Message)
                MsgBox("Module GetTypes(" & "Nothing" & "). Exception: " & e.Message)
            Else
                modOTError.Log("Module GetTypes(" & tmpMod.Name & "). Exception: " & e.Message)
                MsgBox("Module GetTypes(" & tmpMod.Name & "). Exception: " & e.Message)
            End If
            Throw New System.Exception(e.Message)
        End Try

        ' Returned as an Object array built from the ArrayList; the callers iterate it with a Type
        ' loop variable.
        Return listOfTypes.ToArray()
    End Function

    ' Obtains basic registration information about a .NET type 
    ' This is not the same as the Interop.ComClass attribute. 
    Private Function GetClassInfoNET(ByVal tyType As System.Type, ByRef sProgId As String, ByRef tyClassId As System.Guid, ByRef atyInterfaces() As System.Guid) As Boolean
        ' Reads a type's COM registration data. It requires a ClassInterfaceAttribute, a type info
        ' of kind coclass, at least one implemented interface and a non-empty GUID. Interface
        ' GUIDs come from each implemented interface's TYPEATTR. The ProgID comes from
        ' ProgIdAttribute and falls back to the full type name, the same rule as GetProgIdNET.
        ' Outputs are reset first, so early failures leave them empty.
        Dim pITI As IntPtr
        Dim uTA As ComTypes.TYPEATTR
        Dim i As Integer
        Dim nAttrs() As Object
        Dim nHref As Integer
        Dim pTA As IntPtr
        Dim pTAInterface As IntPtr
        Dim uTAInterface As ComTypes.TYPEATTR
        Dim uITI As System.Runtime.InteropServices.UCOMITypeInfo
        Dim uITIImpl As System.Runtime.InteropServices.UCOMITypeInfo = Nothing
        Dim nIfaces As Integer

        ' Check for attributes
        ' Must have <Microsoft.VisualBasic.ComClass()> Or in C#: <ComClass()>
        nAttrs = tyType.GetCustomAttributes(GetType(System.Runtime.InteropServices.ClassInterfaceAttribute), True)

        ' Set default return values
        sProgId = ""
        tyClassId = System.Guid.Empty
        atyInterfaces = Nothing

        ' Check for attributes
        If nAttrs.Length = 0 Then
            ' Not a public COM class
            Return False
        End If

        ' Get Class's ITypeInfo
        pITI = System.Runtime.InteropServices.Marshal.GetITypeInfoForType(tyType)

        ' Check for failure, possibly interface
        If pITI.Equals(System.IntPtr.Zero) Then
            Return False
        End If

        ' Get ITypeInfo object
        uITI = CType(System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(pITI), System.Runtime.InteropServices.UCOMITypeInfo)
        ' The wrapper object holds its own reference, so the raw pointer's reference is released
        ' at once.
        System.Runtime.InteropServices.Marshal.Release(pITI)

        ' Get this type's attributes
        uITI.GetTypeAttr(pTA)

        ' Retrieve TYPEATTR structure
        uTA = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(pTA, GetType(ComTypes.TYPEATTR)), ComTypes.TYPEATTR)

        ' Must be a CoClass
        If uTA.typekind <> ComTypes.TYPEKIND.TKIND_COCLASS Then
            ' Each GetTypeAttr allocation must be matched by ReleaseTypeAttr, including on this
            ' early return.
            uITI.ReleaseTypeAttr(pTA)
            Return False
        End If

        ' cImplTypes counts the implemented interfaces. An href of 0 is skipped, so nIfaces can
        ' end below cImplTypes.
        For i = 0 To uTA.cImplTypes - 1
            ' Get HREF of interface
            uITI.GetRefTypeOfImplType(i, nHref)

            ' Should always have default interface, but skip if not
            If nHref <> 0 Then
                ' Get ITypeInfo for Interface
                uITI.GetRefTypeInfo(nHref, uITIImpl)

                ' Get pointer to interface typeattr
                uITIImpl.GetTypeAttr(pTAInterface)

                ' Retrieve interface GUID
                uTAInterface = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(pTAInterface, GetType(ComTypes.TYPEATTR)), ComTypes.TYPEATTR)

                ' Store interface GUID in array
                ReDim Preserve atyInterfaces(nIfaces)
                ' ReDim Preserve grows the array by one per interface found.
                atyInterfaces(nIfaces) = uTAInterface.guid
                nIfaces += 1

                ' Release interface typeattr
                uITIImpl.ReleaseTypeAttr(pTAInterface)
            End If
        Next i

        ' Done with class
        uITI.ReleaseTypeAttr(pTA)

        ' Get ClassID from associated type
        tyClassId = tyType.GUID

        ' Check for failure
        If (nIfaces = 0) Or (tyClassId.Equals(System.Guid.Empty)) Then
            Return False
        End If

        ' Set return value
        nAttrs = tyType.GetCustomAttributes(GetType(System.Runtime.InteropServices.ProgIdAttribute), True)
        If nAttrs.Length = 0 Then
            sProgId = tyType.FullName
        Else
            sProgId = CStr(DirectCast(nAttrs(0), System.Runtime.InteropServices.ProgIdAttribute).Value)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Gives the first ProgIdAttribute value on the type, inherited ones included, or else the full
    ''' type name.
    ''' </summary>
    Private Function GetProgIdNET(ByVal tyType As System.Type) As String
        Dim nAttrs() As Object
        ' Check for attributes
        ' Must have <Microsoft.VisualBasic.ComClass()> Or in C#: <ComClass()>
        nAttrs = tyType.GetCustomAttributes(GetType(System.Runtime.InteropServices.ProgIdAttribute), True)
        If nAttrs.Length = 0 Then
            Return tyType.FullName
        Else
            Return CStr(DirectCast(nAttrs(0), System.Runtime.InteropServices.ProgIdAttribute).Value)
        End If
    End Function

    ''' <summary>
    ''' Returns True only if the type implements every GUID in the array, and True for an empty
    ''' array. Each GUID re-reads the type info through the single-GUID overload.
    ''' </summary>
    Private Function ImplementsInterfaceNET(ByVal sObjectsFile As String, ByVal tyType As System.Type, ByVal atyInterfaceId() As System.Guid) As Boolean
        Dim i As Integer

        ' Check inclusion of all IDs
        For i = 0 To atyInterfaceId.Length - 1
            If Not ImplementsInterfaceNET(sObjectsFile, tyType, atyInterfaceId(i)) Then
                Return False
            End If
        Next i

        Return True
    End Function

    ''' <summary>
    ''' Decides whether a COM-visible class's type info lists the given interface among its
    ''' implemented interfaces. Types without a ClassInterfaceAttribute, or whose type info is not a
    ''' coclass, give False. THIS_STEP records how far the COM calls got, so the log line written on
    ''' an exception shows the failing step.
    ''' </summary>
    Private Function ImplementsInterfaceNET(ByVal sObjectsFile As String, ByVal tyType As System.Type, ByVal tyInterfaceId As System.Guid) As Boolean
        Dim nAttrs() As Object
        Dim pITI As IntPtr
        Dim uTA As ComTypes.TYPEATTR
        Dim nIfaces As Integer
        Dim i As Integer
        Dim nHref As Integer
        Dim pTA As IntPtr
        Dim pTAInterface As IntPtr
        Dim uTAInterface As ComTypes.TYPEATTR
        Dim uITI As System.Runtime.InteropServices.UCOMITypeInfo
        Dim uITIImpl As System.Runtime.InteropServices.UCOMITypeInfo = Nothing
        Dim bImplements As Boolean
        Dim THIS_STEP As Integer

        Try
            ' Skip those types that don't have the class interface attribute
            nAttrs = tyType.GetCustomAttributes(GetType(System.Runtime.InteropServices.ClassInterfaceAttribute), True)
            THIS_STEP = 0
            If nAttrs.Length = 0 Then
                Return False
            End If
            THIS_STEP = 1

            ' Get Class's ITypeInfo
            pITI = System.Runtime.InteropServices.Marshal.GetITypeInfoForType(tyType)
            ' Check for failure, possibly interface
            If pITI.Equals(System.IntPtr.Zero) Then
                Return False
            End If
            THIS_STEP = 2
            ' Get ITypeInfo object
            uITI = CType(System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(pITI), System.Runtime.InteropServices.UCOMITypeInfo)
            ' The wrapper holds its own reference, so the pointer from GetITypeInfoForType is
            ' released right away.
            System.Runtime.InteropServices.Marshal.Release(pITI)
            THIS_STEP = 3
            ' Get this type's attributes
            uITI.GetTypeAttr(pTA)
            ' Retrieve TYPEATTR structure
            uTA = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(pTA, GetType(ComTypes.TYPEATTR)), ComTypes.TYPEATTR)

            ' Must be a CoClass
            If uTA.typekind <> ComTypes.TYPEKIND.TKIND_COCLASS Then
                uITI.ReleaseTypeAttr(pTA)
                Return False
            End If
            THIS_STEP = 4

            For i = 0 To uTA.cImplTypes - 1
                ' Get HREF of interface
                uITI.GetRefTypeOfImplType(i, nHref)
                ' Should always have default interface, but skip if not
                If nHref <> 0 Then
                    THIS_STEP = 5
                    ' Get ITypeInfo for Interface
                    uITI.GetRefTypeInfo(nHref, uITIImpl)
                    THIS_STEP = 6

                    ' Get pointer to interface typeattr
                    THIS_STEP = 7
                    uITIImpl.GetTypeAttr(pTAInterface)
                    ' Retrieve interface GUID
                    uTAInterface = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(pTAInterface, GetType(ComTypes.TYPEATTR)), ComTypes.TYPEATTR)

                    ' Test for exit condition
                    THIS_STEP = 8
                    ' bImplements is overwritten for each interface checked, so after the loop it
                    ' is True only if the loop exited on a match.
                    bImplements = uTAInterface.guid.Equals(tyInterfaceId)
                    THIS_STEP = 9
                    ' The interface TYPEATTR is released before the match exit, so no allocation
                    ' is left behind on that path.
                    uITIImpl.ReleaseTypeAttr(pTAInterface)
                    THIS_STEP = 10
                    If bImplements Then
                        Exit For
                    End If
                End If
            Next i
            THIS_STEP = 11
            ' Release class's typeattr
            uITI.ReleaseTypeAttr(pTA)

            Return bImplements
        Catch e As System.Exception
            Log("Error Implementing " & sObjectsFile & " -" & CStr(THIS_STEP))
            ' The exception is rethrown to the caller after the step number is logged.
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Creates an instance either by ProgID through COM or, for a .NET class, by type name from the
    ''' assembly file at sPath. In the .NET case sProgID is the type name, and the Namespace.Name
    ''' strings the listing functions produce fit that form. Unwrap returns the object from the
    ''' handle. Failures are logged with kind, name and path, then rethrown.
    ''' </summary>
    Public Function CreateDotNetObject(ByVal sProgID As String, ByVal sPath As String, ByVal bComObj As Boolean) As Object
        Dim oHandle As System.Runtime.Remoting.ObjectHandle
        Dim oObj As Object
        Try
            If bComObj Then
                oObj = CreateObject(sProgID)
            Else
                oHandle = System.Activator.CreateInstanceFrom(sPath, sProgID)
                oObj = oHandle.Unwrap()
            End If
        Catch e As System.Exception
            Log("Failed to create {0} object. ProgId={1}, Dll={2}", CStr(IIf(bComObj, "COM", ".NET")), sProgID, sPath)
            Throw e
        End Try
        Return oObj
    End Function

    ''' <summary>
    ''' Returns True when the ProgID has a non-empty CLSID registration; the GUID itself is
    ''' discarded. A registered value that is not GUID text makes this throw rather than return
    ''' False.
    ''' </summary>
    Public Function ObjectRegistered(ByVal sProgID As String) As Boolean
        Dim tGUID As System.Guid
        Return GetCLSID(sProgID, tGUID)
    End Function

End Module
