' Shared application plumbing covering INI file access through the kernel32 private profile
' functions, the DALRIZA.INI and OmniData locations, global startup and shutdown, vendor symbol
' translation, computer identification and exception routing. InitializeGlobals loads the vendor
' translation database into moTranslation, fills gsComputerId and optionally the data globals, and
' TerminateGlobals releases them. VendorSymbol translates only after that load has succeeded.
' GetOmniDataPath reads DALRIZA.INI through LoadStringFromIni, whose null-padded buffer CString
' trims. GetComputerID prefers GetMACAddress and falls back to the host's first IP address.
Option Strict On
Option Explicit On

Imports PelviLix.modAppUtils
Imports PelviLix
Imports CallaRo

Public Module modGeneral
	Public Enum enuFundsGroups As Integer
		All = 0
		AL = 1
		MZ = 2
	End Enum
	
	''' <summary>
	''' ANSI profile functions. For GPPS the caller must pass a preallocated string buffer and its
	''' size.
	''' </summary>
	Private Declare Function GPPS Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
	Private Declare Function WPPS Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal sSection As String, ByVal sItem As String, ByVal sValue As String, ByVal sFileName As String) As Integer
	Private Declare Function GPPI Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
	
	''' <summary>
	''' Uses the standard MsgBox when gbServerScans is set, otherwise routes through gctlOmniScans.
	''' </summary>
	Function NSMsgBox(ByVal sMessage As String, ByVal nStyle As MsgBoxStyle, ByVal sTitle As String) As MsgBoxResult

		If gbServerScans = True Then
			NSMsgBox = MsgBox(sMessage, nStyle, sTitle)
		Else
			NSMsgBox = gctlOmniScans.MsgBox(sMessage, nStyle, sTitle)
		End If
		
	End Function
	
	''' <summary>
	''' This method returns the path to be used as the common application directory.
	''' </summary>
	Public Function GetCommonApplicationDirectory() As String
		Dim o As New CUtility
		Return o.GetDirectoryCommonApplicationData
	End Function

	Public Function GetDalrizaIniFile() As String
		Return GetCommonApplicationDirectory() & "\DALRIZA.INI"
	End Function
	
	Public Function GetOmniDataPath() As String
		' The INI value overrides the default, an OmniData folder beside the executable's folder.
		GetOmniDataPath = GetOmniDataPath(GetDefaultOmniDataPath())
	End Function
	
	Public Function GetOmniDataPath(ByVal sDefaultPath As String) As String
		GetOmniDataPath = LoadStringFromIni(GetDalrizaIniFile(), "OmniData", "Path", sDefaultPath)
	End Function
	
	Public Sub SetOmniDataPath(ByVal sPath As String)
		SaveStringToIni(GetDalrizaIniFile(), "OmniData", "Path", sPath)
	End Sub
	
	Public Sub InitializeGlobals(ByVal bData As Boolean, ByVal bMaintenance As Boolean, ByVal bForce As Boolean)
	    ' Runs first, and its FileNotFoundException stops the remaining steps; the computer id is
	    ' skipped in maintenance mode.
	    InitializeVendorUtils()
		If bMaintenance = False Then SetComputerId()
        If bData = True Then InitializeDataGlobals(bMaintenance, bForce)
	End Sub
	
	Public Sub TerminateGlobals()
	    TerminateVendorUtils()
		TerminateDataGlobals()
	End Sub
	
	Public Sub InitializeVendorUtils()

		' mnTranslation marks a loaded database, so calls after a success do nothing.
		If mnTranslation = 0 Then
            ' moTranslation is set before the file check, so it stays assigned even if the throw
            ' follows, and TerminateVendorUtils disposes it either way.
            moTranslation = DorteZo.CVendorsUtils.GetInstance()

            Dim sDBVendorsFileName As String = gsPath & "\Database\Vendors.otd"
			If Len(Dir(sDBVendorsFileName)) > 0 Then
				moTranslation.InitDatabase(sDBVendorsFileName)
				mnTranslation = 1
			Else
				' Leaving the flag at 0 makes the next call try the load again.
				mnTranslation = 0
                Throw New IO.FileNotFoundException("Vendors translation database not found(" & sDBVendorsFileName & "). Indexes will not work!!!", sDBVendorsFileName)
			End If
		End If
		
	End Sub

	Public Sub SetComputerId()

		Dim sComputerId As String

		' The id is computed once, and later calls keep the stored value.
		If gsComputerId.Length = 0 Then
			sComputerId = GetComputerID()
			gsComputerId = sComputerId
		End If
		
	End Sub

	Public Sub TerminateVendorUtils()

		If Not (moTranslation Is Nothing) Then moTranslation.Dispose()

		moTranslation = Nothing
		mnTranslation = 0
		
	End Sub
	
	Public Function VendorSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
		' Without a loaded translation database the symbol passes through unchanged.
		If Not moTranslation Is Nothing Then
            ' Futures are translated with vendor code 14 and no vendor name. Every other type uses
            ' 11 with "PrilaVik".
            If nSymbolType = enuSymbolType.enuFuture Then
                VendorSymbol = moTranslation.VendorSymbol(CInt("14"), "", sSymbol, sCountry, sExchange, nSymbolType)
            Else
                VendorSymbol = moTranslation.VendorSymbol(CInt("11"), "PrilaVik", sSymbol, sCountry, sExchange, nSymbolType)
            End If
		Else
			VendorSymbol = sSymbol
		End If
		
	End Function

	Public Function DalrizaSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
		' Country, exchange and type are ignored; the symbol is returned as given.
		DalrizaSymbol = sSymbol
	End Function

	Public Function LoadStringFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
		Dim sValue As String
		Dim nSize As Integer
		Dim nCopied As Integer
		
		Do 
			' GetPrivateProfileString returns size-1 when it truncates, so the buffer grows by 50
			' until the value fits. For a 70-character value: size 50 returns 49 and loops, then
			' size 100 returns 70 and stops.
			nSize = nSize + 50
			sValue = New String(CChar(vbNullChar), nSize)
			nCopied = GPPS(sSection, sItem, sDefault, sValue, nSize, sPath)
			
		Loop While nCopied >= nSize - 1
		
		' CString drops the null padding after the value, and Trim removes surrounding spaces,
		' including from the default.
		LoadStringFromIni = Trim(CString((sValue)))
		
	End Function

	Public Sub SaveStringToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
		WPPS(sSection, sItem, sValue, sPath)
	End Sub

	Public Function LoadIntFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Integer) As Integer
		LoadIntFromIni = GPPI(sSection, sItem, nDefault, sPath)
	End Function
	Public Sub SaveIntToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal nValue As Integer)
		Dim sValue As String
		' Win32 has no integer write counterpart, so the value is written as text.
		sValue = PelviLix.modDBUtils.NumericToUS(nValue)
		WPPS(sSection, sItem, sValue, sPath)
	End Sub

	Public Function CString(ByVal sz As String) As String
		Dim lPos As Integer

		' Cuts at the first null, so "abc" followed by nulls gives "abc"; a string without a null
		' is returned whole.
		lPos = InStr(sz, vbNullChar)

		If lPos > 0 Then
			CString = Left(sz, lPos - 1)
		Else
			CString = sz
		End If
		
	End Function

	''' <summary>
	''' Returns the sentinel "ERROR!" instead of throwing when no identifier can be found.
	''' </summary>
	Public Function GetComputerID() As String
		Dim oHost As System.Net.IPHostEntry
		Dim sComputerID As String
		Dim oEx As Exception

		Try
			sComputerID = GetMACAddress("-"c)
			If sComputerID.Length = 0 Then
				' Fallback when no IP-enabled adapter reported a MAC address.
				oHost = System.Net.Dns.GetHostByName(System.Net.Dns.GetHostName)
				If oHost Is Nothing Then
					GetComputerID = "ERROR!"
					Exit Function
				Else
					If oHost.AddressList.Length = 0 Then
						GetComputerID = "ERROR!"
						Exit Function
					Else
						sComputerID = oHost.AddressList(0).ToString()
						If sComputerID.Length = 0 Then
							GetComputerID = "ERROR!"
							Exit Function
						End If
					End If
				End If
			End If

			GetComputerID = sComputerID


		Catch oEx
			' On Windows 95/98 only a fixed message is logged, without the exception text.
			if Environment.OSVersion.Platform = PlatformID.Win32Windows then
				Log("GetComputerID error: WIN95/98 OS, so the actual error is not logged.")
			else
				Log("GetComputerID error: " & oEx.Message)
			end if
			GetComputerID = "ERROR!"
		End Try
	End Function
	Public Function GetMACAddress(ByVal cDelimiter As Char) As String
		Dim oConfig As System.Management.ManagementObject
		Dim oSearcher As System.Management.ManagementObjectSearcher
		Dim oCollection As System.Management.ManagementObjectCollection
		Dim oEx As Exception

		Try
			oSearcher =  New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration")
			oCollection = oSearcher.Get()
			For Each oConfig In oCollection
			    ' The first IP-enabled adapter wins, and colons become the delimiter, so
			    ' "00:1A:2B" with "-"c gives "00-1A-2B".
			    If CBool(oConfig("IPEnabled")) Then Return CStr(oConfig("MacAddress")).Replace(":", CStr( cDelimiter))
			Next
		Catch oEx
			if Environment.OSVersion.Platform = PlatformID.Win32Windows then
				Log("GetMACAddress error: WIN95/98 OS, so the actual error is not logged.")
			else
				Log("GetMACAddress error: " & oEx.Message)
			end if
		Finally
			' Runs after the Return above too; the Nothing checks cover an exception thrown before
			' assignment.
			If Not oCollection Is Nothing Then oCollection.Dispose()
			If Not oSearcher Is Nothing Then oSearcher.Dispose()
		End Try

		' Reached only when no adapter qualifies or the query failed.
		GetMACAddress = ""
	End Function

	Public Function GetConnectionHandle() As Integer
		' The atomic increment gives concurrent callers distinct handles.
		GetConnectionHandle = System.Threading.Interlocked.Increment(mnConnectionHandle)
	End Function
	
	Public Function GetOmniScanProductName() As String
		Dim sProductName As String
		sProductName = GetProductName
		If sProductName Is Nothing OrElse sProductName.Length = 0 Then
			' Falls back to the executable name when no product name is set.
			sProductName = GetEXEName
		End If
		GetOmniScanProductName = sProductName
	End Function
	
	Private Function GetDefaultOmniDataPath() As String
		
		Dim sPath As String
		
		sPath = AppPath
		' Strips characters back to the last backslash, so "C:\Apps\Scan" gives "C:\Apps\" and
		' then "C:\Apps\OmniData". AppPath must contain a backslash, or Left receives a negative
		' length and throws.
		Do While Right(sPath, 1) <> "\"
			sPath = Left(sPath, Len(sPath) - 1)
		Loop 
		
		GetDefaultOmniDataPath = sPath & "OmniData"
		
	End Function

	Friend Sub CheckException(ByVal e As Exception, _
							  ByVal bReport As Boolean, _
							  ByVal bGenerateError As Boolean, _
							  ByVal sTitle As String)
        Dim bThrow As Boolean, nError As enuGardaRix

		' bGenerateError forces a rethrow. Otherwise socket and GardaRix errors are absorbed and
		' only optionally reported, with user aborts never reported, while any other exception is
		' rethrown.
		If bGenerateError = True Then
			bThrow = True
		Else
			If CPriviNix.IsSocketException(e) = True Then
				bThrow = False
            ElseIf CPriviNix.IsGardaRix(e, nError) = True Then
                bThrow = False
                If nError = enuGardaRix.enuUserAbort Then
                    bReport = False
                End If
            Else
				bThrow = True
			End If
		End If

		If bThrow = True Then
			' Wraps the original as the inner exception, so its type and stack stay available.
			Throw New CException(e.Message, e)
		Else
			If bReport = True Then
				Report(sTitle & " - " & e.Message)
			End If
		End If
		
	End Sub
End Module
