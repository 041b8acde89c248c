Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports SWLiveControl

Public Module modAppUtils

	'Evtl. unwanted characters
	Private Const INVALID_FILE_CHARS As String = "\/:*?""<>|"

	'Reserved Filename:
	Private masInvalidFileName() As String = New String() {"NUL", "LPT?", "COM?", "PRN", "AUX", "CON"}

	''' <summary>
	''' Field order and types mirror the Win32 RECT (four 32-bit values: left, top, right, bottom)
	''' so the API can fill it through a pointer. Reordering or adding fields breaks every
	''' PtrToStructure read. Width is derived: Left 100 and Right 400 give 300.
	''' </summary>
	Private Structure TypeRect

		Dim Left As Integer
		Dim Top As Integer
		Dim Right As Integer
		Dim Bottom As Integer

		Function Width() As Integer
			Width = Right - Left
		End Function

		Function Height() As Integer
			Height = Bottom - Top
		End Function

	End Structure

	''' <summary>
	''' An item with a caption and associated data, for use in lists.
	''' </summary>
	<Guid("878D7DDC-2A1E-4A26-A2DF-404AB4B09E7E")>
	Public Structure ListItem
		Public oData As Object
		Public sCaption As String

		Public Sub New(ByVal oData As Object, ByVal sCaption As String)
			Me.oData = oData
			Me.sCaption = sCaption
		End Sub

		''' <summary>
		''' List controls show items through ToString, so the caption is what appears.
		''' </summary>
		Public Overrides Function ToString() As String
			Return sCaption
		End Function
	End Structure

	''' <summary>
	''' SWP_ flags are combined with Or into the wFlags of SetWindowPos. GWL_ values are the
	''' negative indices that GetWindowLong and SetWindowLong take.
	''' </summary>
	Private Const SWP_NOSIZE As Integer = 1
	Private Const SWP_NOMOVE As Integer = 2
	Private Const SWP_NOZORDER As Integer = 4
	Private Const SWP_NOACTIVATE As Integer = &H10S
	Private Const SWP_FRAMECHANGED As Integer = &H20S
	Private Const SWP_NOOWNERZORDER As Integer = &H200

	Private Const GWL_STYLE As Integer = (-16)
	Private Const GWL_EXSTYLE As Integer = (-20)

	Private Const WS_EX_MDICHILD As Integer = &H40
	Private Const WS_EX_APPWINDOW As Integer = &H40000
	Private Const WS_MINIMIZEBOX As Integer = &H20000
	Private Const WS_MAXIMIZEBOX As Integer = &H10000

	Private Const WS_OVERLAPPED As Integer = &H0
	Private Const WS_POPUP As Integer = &H80000000
	Private Const WS_CHILD As Integer = &H40000000
	Private Const WS_MINIMIZE As Integer = &H20000000
	Private Const WS_VISIBLE As Integer = &H10000000
	Private Const WS_DISABLED As Integer = &H8000000
	Private Const WS_CLIPSIBLINGS As Integer = &H4000000
	Private Const WS_CLIPCHILDREN As Integer = &H2000000
	Private Const WS_MAXIMIZE As Integer = &H1000000
	Private Const WS_CAPTION As Integer = &HC00000     '  /* WS_BORDER Or WS_DLGFRAME  */
	Private Const WS_BORDER As Integer = &H800000
	Private Const WS_DLGFRAME As Integer = &H400000
	Private Const WS_VSCROLL As Integer = &H200000
	Private Const WS_HSCROLL As Integer = &H100000
	Private Const WS_SYSMENU As Integer = &H80000
	Private Const WS_THICKFRAME As Integer = &H40000
	Private Const WS_GROUP As Integer = &H20000
	Private Const WS_TABSTOP As Integer = &H10000

	Private Const SW_HIDE As Integer = 0
	Private Const SW_NORMAL As Integer = 1

	'Note: a z-item value of 0 will move it to the top of the stack
	Private Declare Function GetWindowRectAPI Lib "user32" Alias "GetWindowRect" (ByVal hwnd As Integer, ByVal lpRect As IntPtr) _
	As Integer

	Private Declare Function GetClientRectAPI Lib "user32" Alias "GetClientRect" (ByVal hwnd As Integer, ByVal lpRect As IntPtr) _
	As Integer

	''' <summary>
	''' Handles are declared as 32-bit Integer. Callers pass IntPtr.ToInt32(), which throws
	''' OverflowException for a handle value outside the Integer range.
	''' </summary>
	Friend Declare Function SetWindowPosAPI Lib "user32" Alias "SetWindowPos" (ByVal hwnd As Integer, _
		  ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, _
		  ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

	Private Declare Function SetParentAPI Lib "user32" Alias "SetParent" (ByVal hWndChild As Integer, _
						 ByVal hWndNewParent As Integer) As Integer

	Private Declare Function GetParentAPI Lib "user32" Alias "GetParent" (ByVal hWnd As Integer) As Integer

	'Parent/Child support
	Friend Declare Function SetWindowLongAPI Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, _
										  ByVal nIndex As Integer, ByVal wNewWord As Integer) As Integer

	Private Declare Function GetWindowLongAPI Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As Integer, _
										  ByVal nIndex As Integer) As Integer

	Private Declare Function EnableWindowAPI Lib "user32" Alias "EnableWindow" (ByVal hwnd As Integer, _
							 ByVal fEnable As Integer) As Integer

	Private Declare Function IsWindowVisibleAPI Lib "user32" Alias "IsWindowVisible" (ByVal hwnd As Integer) As Integer

	Private Declare Function GetDesktopWindowAPI Lib "user32" Alias "GetDesktopWindow" () As Integer

	Private msAppPath As String

	''' <summary>
	''' Cashes the entry assembly path
	''' </summary>
	Public Property AppPath() As String
		Get
			'Is there a cached value from before?
			If (Not msAppPath Is Nothing) AndAlso msAppPath.Length > 0 Then
				Return msAppPath
			Else
				'Calculate the value
				Dim sPath As String
				' Use the entry assembly if there is one. Otherwise use the executing assembly
				If Not System.Reflection.Assembly.GetEntryAssembly Is Nothing Then
					sPath = System.Reflection.Assembly.GetEntryAssembly.Location
				Else
					sPath = System.Reflection.Assembly.GetExecutingAssembly().Location
				End If
				sPath = IO.Path.GetDirectoryName(sPath)

				' dlls reside in the plugin folders, which should reference CallaRo.dll
				If IO.Path.GetFileName(sPath).ToLower = "plugins" Or _
				  IO.Path.GetFileName(sPath).ToLower = "dlls" Then
					sPath = IO.Path.GetDirectoryName(sPath)
				End If
				msAppPath = sPath
				'And return it...
				Return sPath
			End If


		End Get
		Set(ByVal Value As String)
			msAppPath = Value
		End Set
	End Property

	''' <summary>
	''' Gets the name of the entry assembly file (without the extension)
	''' </summary>
	Function AppName() As String
		Dim sName As String

		' Based on the executable file, not the entry assembly. An executable named VB6, in any
		' case, yields "NS".
		sName = IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath)

		'For VB6 mode force NS
		If String.Compare(sName, "VB6", True) = 0 Then
			sName = "NS"
		End If

		Return sName
	End Function

	'''	<summary>
	'''	Gets the entry assembly name without extension.
	'''	</summary>
	Public ReadOnly Property AppTitle() As String
		Get
			'Use the entry assembly if there is one. Otherwise use the executing assembly
			If Not System.Reflection.Assembly.GetEntryAssembly Is Nothing Then
				Return System.Reflection.Assembly.GetEntryAssembly.GetName.Name
			Else
				Return System.Reflection.Assembly.GetExecutingAssembly().GetName.Name
			End If
		End Get
	End Property

	'''	<summary>
	'''	Returns the major version number from the entry assembly.
	'''	</summary>
	Public ReadOnly Property AppMajor() As Integer
		Get
			'Use the entry assembly if there is one. Otherwise use the executing assembly
			If Not System.Reflection.Assembly.GetEntryAssembly Is Nothing Then
				' These read the product version from the file's Win32 version resource, not the
				' assembly version.
				Return FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetEntryAssembly.Location).ProductMajorPart
			Else
				Return FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).ProductMajorPart
			End If
		End Get
	End Property

	'''	<summary>
	'''	Returns the minor version number from the entry assembly.
	'''	</summary>
	Public ReadOnly Property AppMinor() As Integer
		Get
			'Use the entry assembly if there is one. Otherwise use the executing assembly
			If Not System.Reflection.Assembly.GetEntryAssembly Is Nothing Then
				Return FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetEntryAssembly.Location).ProductMinorPart
			Else
				Return FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).ProductMinorPart
			End If
		End Get
	End Property
	'''	<summary>
	'''	Returns the revision version number from the entry assembly.
	'''	</summary>
	Public ReadOnly Property AppRevision() As Integer
		Get
			'Use the entry assembly if there is one. Otherwise use the executing assembly
			If Not System.Reflection.Assembly.GetEntryAssembly Is Nothing Then
				Return FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetEntryAssembly.Location).ProductBuildPart
			Else
				Return FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).ProductBuildPart
			End If
		End Get
	End Property

	''' <summary>
	''' Sets/gets the application user path.
	''' </summary>
	Public Property UserAppPath() As String
		Get
			Return msUserAppPath
		End Get
		Set(ByVal Value As String)
			msUserAppPath = Value
		End Set
	End Property
	Private msUserAppPath As String

	''' <summary>
	''' Returns the name of the application that we are working in.
	''' </summary>
	''' <example>If this function is called from within
	''' Data Display the CallaRo.AppPath property will identify
	''' the CallaRo platform and whatever path Data Display is 
	''' called from. This function will return "DATADISPLAY" in
	''' upper case.
	''' </example>
	''' <remarks></remarks>
	Function GetEXEName() As String

		Dim sEXEname As String = IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath)

		'For VB6 mode force NS
		If StrComp(sEXEname, "VB6", CompareMethod.Text) = 0 Then
			sEXEname = "NS"
		End If

		Return sEXEname

	End Function

	''' <summary>
	''' Returns the version of the current application. The version is stored
	''' in the product property of the application.
	''' </summary>
	''' <returns>Product property of the current application</returns>
	''' <remarks></remarks>
	Function GetEXEVersion() As String

		Dim sEXEname As String = IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath)
		Dim oAssy As System.Reflection.Assembly
		Dim sEXEVersion As String

		' Under the VB6 executable, the version of the assembly containing this module is reported
		' instead of the executable's product version.
		If StrComp(sEXEname, "VB6") = 0 Then
			oAssy = System.Reflection.Assembly.GetExecutingAssembly()
			sEXEVersion = oAssy.GetName.Version.ToString()
		Else
			sEXEVersion = FileVersionInfo.GetVersionInfo(Application.ExecutablePath).ProductVersion.ToString
		End If

        Return sEXEVersion

	End Function

	''' <summary>
	''' Returns the Product property of the executing assembly.
	''' </summary>
	''' <returns>Product property of the executing assembly</returns>
	Function GetProductName() As String
		Dim oAssemblyProduct As System.Reflection.AssemblyProductAttribute
		' Reads the assembly containing this module, not the entry assembly.
		oAssemblyProduct = System.Attribute.GetCustomAttribute(
								 System.Reflection.Assembly.GetExecutingAssembly(), GetType(System.Reflection.AssemblyProductAttribute))
        Return oAssemblyProduct.Product
	End Function

	''' <summary>
	''' Returns the version number of the current assembly.
	''' </summary>
	''' <returns>Version number of the current assembly</returns>
	Function GetAssemblyVersion() As String
		Dim oAssy As System.Reflection.Assembly
		oAssy = System.Reflection.Assembly.GetExecutingAssembly()
        Return oAssy.GetName.Version.ToString()
	End Function

	''' <summary>
	''' Returns the version number of the specified .NET assembly file.
	''' </summary>
	''' <returns>Version number of the specified assembly file</returns>
	Function GetAssemblyVersion(ByVal sAssembly As String) As String
		Try
			'Extract the dotnet version from the file rather 
			'than using ProductVersion (better for .net files, provides the actual number built in the dll)
			'Always return the version of the assembly file without probing.
			Dim oAssy As Reflection.Assembly = Reflection.Assembly.ReflectionOnlyLoadFrom(sAssembly)
			Dim sVersion As String = oAssy.GetName.Version.ToString
			oAssy = Nothing

			Return sVersion
		Catch ex As IO.IOException
			' File not found, or invalid assembly file.
			Return ""

		Catch ex As BadImageFormatException
			' Whatever file we got was not an assembly
			Return ""
		Catch ex As Exception
			'Something bad happened
			Return ""
		End Try
	End Function

	''' <summary>
	''' Checks if the specified dotnet assembly is valid.
	''' </summary>
	''' <param name="sTypeLibFile">Path to typelib (dll or ocx file)</param>
	''' <returns>True if the specified file is a dotnet assembly. False otherwise.</returns>
	<System.Diagnostics.DebuggerStepThrough()> _
		 Function IsValidTypeLibNET(ByVal sTypeLibFile As String) As Boolean
		Try
			' Any load failure returns False, so a missing file and a non-.NET file are not told
			' apart.
			Dim oAssy As Reflection.Assembly = Reflection.Assembly.ReflectionOnlyLoadFrom(sTypeLibFile)
			oAssy = Nothing
			Return True

		Catch ex As IO.IOException
			' File not found, or invalid assembly file.
			Return False

		Catch ex As BadImageFormatException
			' Whatever file we got was not an assembly
			Return False
		Catch ex As Exception
			'Something bad happened
			Return False
		End Try
	End Function


	Public Function IsAssemblyInGAC(ByVal sAssembly As String, ByRef sVersion As String) As Boolean
		Dim nResult As Integer
		Dim pAsmEnum As AssemblyCache.IAssemblyEnum
		Dim pAsmName As AssemblyCache.IAssemblyName = Nothing
		Dim sbName As New System.Text.StringBuilder(256)
		Dim dwSize As UInteger
		Dim dwVerHigh, dwVerLow As UInteger
		Dim wVerMajor, wVerMinor, wRevision, wBuildNumber As UShort
		Dim namedisplayflags As AssemblyCache.NameDisplayFlags
		Dim strAsmOrigins() As String = {" "}
		Dim assemblycacheflags As AssemblyCache.CacheFlags

		assemblycacheflags = AssemblyCache.CacheFlags.ASM_CACHE_GAC

		nResult = AssemblyCache.Controllers.GetEnumerator(pAsmEnum, IntPtr.Zero, IntPtr.Zero, assemblycacheflags, IntPtr.Zero)
		' Any nonzero result from creating the enumerator returns False without touching sVersion.
		' This includes 1, which the branch below treats as an empty cache.
		If nResult <> 0 Then
			If nResult = 1 Then
				'no assemblies
			Else
				'error
			End If
			Return False
		End If

		Try
			Do
				' Any nonzero result ends the loop, whether it marks the end of the enumeration or
				' an error. Either way the function then returns False.
				nResult = pAsmEnum.GetNextAssembly(IntPtr.Zero, pAsmName, 0)

				If nResult = 0 Then
#Enable Warning BC42016 ' Conversion from 'UInteger' to 'Integer' may be lossy.
                    ' dwSize is reset to the buffer capacity before every GetName call, because
                    ' that call takes the buffer size in characters through this ByRef argument.
                    dwSize = sbName.Capacity
                    pAsmName.GetName(dwSize, sbName)

                    ' IndexOf is a case-sensitive substring test on the display name, so "Foo"
                    ' also matches "Foo.Bar". The first match in enumeration order wins. sVersion
                    ' is left unchanged when nothing matches.
                    If sbName.ToString().IndexOf(sAssembly) >= 0 Then
						pAsmName.GetVersion(dwVerHigh, dwVerLow)
						wVerMajor = CUShort(dwVerHigh >> 16)
						wVerMinor = CUShort(dwVerHigh And &HFFFFUL)
						wBuildNumber = CUShort(dwVerLow >> 16)
						wRevision = CUShort(dwVerLow And &HFFFFUL)
						sVersion = String.Format("{0}.{1}.{2}.{3}", wVerMajor, wVerMinor, _
												 wBuildNumber, wRevision)

						' Each name object is released as soon as it has been inspected, on both
						' the match and the no-match path, so the enumeration does not hold one
						' COM reference per GAC entry.
						Marshal.ReleaseComObject(pAsmName)
						pAsmName = Nothing
						Return True
					End If
#Enable Warning BC42016 ' Conversion from 'UInteger' to 'Integer' may be lossy.

                    Marshal.ReleaseComObject(pAsmName)
                    pAsmName = Nothing
                Else
                    Exit Do
                End If
            Loop
        Finally
            If pAsmEnum IsNot Nothing Then Marshal.ReleaseComObject(pAsmEnum)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Checks if the specified file exists
    ''' </summary>
    ''' <param name="sPath">File path</param>
	Function FileExists(ByVal sPath As String) As Boolean
		' FileInfo.Exists is False for a folder and for a path that cannot be accessed. An empty
		' or malformed path throws from the constructor instead.
		Dim fi As New FileInfo(sPath)
		Return fi.Exists
	End Function

    ''' <summary>
    ''' Checks if the specified path leads to an existing folder
    ''' </summary>
    ''' <param name="sDirectory">Directory path</param>
	Function DirectoryExists(ByVal sDirectory As String) As Boolean
		' False for a file path. An empty or malformed path throws here too.
		Dim di As New DirectoryInfo(sDirectory)
		Return di.Exists
	End Function

	''' <summary>
	''' Logs the current time and elapsed time
	''' </summary>
	''' <param name="lPrevTicks">Timestamp for calculating the elapsed time</param>
	''' <param name="sMessage">Message to log</param>
	Sub Timing(ByVal lPrevTicks As Long, ByVal sMessage As String)
		' Log the time spent
		Dim lElapsedTicks As Long = Now.Ticks - lPrevTicks
		' Ticks are 100 ns units, 10,000,000 per second, so 25,000,000 elapsed ticks log "2.500
		' sec.". lPrevTicks must come from Now.Ticks. The message is prefixed with no separator
		' added.
		Dim sLog As String = sMessage & Format(lElapsedTicks / (10 * 1000 * 1000), "0.000") & " sec."
		CallaRo.modOTError.Log(sLog)
	End Sub

    ''' <summary>
    ''' Logs the current time and elapsed time to the trace system
    ''' </summary>
    ''' <param name="lPrevTicks">Timestamp for calculating the elapsed time</param>
    ''' <param name="sMessage">Message to log</param>
	Sub TraceTiming(ByVal lPrevTicks As Long, ByVal sMessage As String)
		' Log the time spent
		Dim lElapsedTicks As Long = Now.Ticks - lPrevTicks
		Dim sLog As String = sMessage & Format(lElapsedTicks / (10 * 1000 * 1000), "0.000") & " sec."
	End Sub


	''' <summary>
	''' This function allows us to determine the height of title bar
	''' on a pop up window. This provides dynamic sizing as O/S or settings change.
	''' </summary>
	''' <param name="nBorderStyle"></param>
	''' <returns>Returns the pixel hight of the form caption.</returns>
	''' <remarks>This can be used to dynamically resize a pop up window.
	''' </remarks>
	Public Function GetCaptionHeight(ByVal nBorderStyle As Windows.Forms.FormBorderStyle) As Integer

		' Each case adds the caption height and the border measures for that style, and Case Else
		' uses the Sizable sum. The values come from current system metrics, so they follow
		' display settings.
		Select Case (nBorderStyle)
			Case FormBorderStyle.None
				Return 0
			Case FormBorderStyle.FixedSingle
				Return SystemInformation.CaptionHeight + SystemInformation.FixedFrameBorderSize.Height + SystemInformation.BorderSize.Height
			Case FormBorderStyle.FixedDialog
				Return SystemInformation.CaptionHeight + SystemInformation.BorderSize.Height + SystemInformation.FixedFrameBorderSize.Height
			Case FormBorderStyle.Fixed3D
				Return SystemInformation.CaptionHeight + SystemInformation.Border3DSize.Height + SystemInformation.FixedFrameBorderSize.Height
			Case FormBorderStyle.Sizable
				Return SystemInformation.CaptionHeight + SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height
			Case FormBorderStyle.FixedToolWindow
				Return SystemInformation.ToolWindowCaptionHeight + SystemInformation.BorderSize.Height + SystemInformation.FixedFrameBorderSize.Height
			Case FormBorderStyle.SizableToolWindow
				Return SystemInformation.ToolWindowCaptionHeight + SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height
			Case Else
				Return SystemInformation.CaptionHeight + SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height
		End Select
	End Function


	''' <summary>
	''' removes characters not allowed in a windows file name
	''' </summary>
	''' <param name="sStr"></param>
	Public Function FileNameFixup(ByVal sStr As String) As String
		' For windows file names, these are the characters which
		' are not allowed in a filename.
		'< and > - the <> characters are translated and then mixed with underscores by the code that creates unique filenames.
		sStr = Replace(sStr, "\", "")
		sStr = Replace(sStr, "/", "")
		sStr = Replace(sStr, ":", "")
		sStr = Replace(sStr, "?", "")
		sStr = Replace(sStr, "*", "")
		sStr = Replace(sStr, """", "")
		sStr = Replace(sStr, "<", "")
		sStr = Replace(sStr, ">", "")
		sStr = Replace(sStr, "|", "")
		'More may be invalid: Ampersand '&' and Apostrophe '

		' If due to filename fixup, filename is too long, truncate to 255 chars.
		' characters
		If Not sStr Is Nothing AndAlso sStr.Length > 255 Then sStr = sStr.Substring(0, 255)

		Return sStr
	End Function

	Public Function ValidFileName(ByVal sFile As String, ByVal sPath As String, _
		 ByRef sErrorMessage As String) As Boolean

		' see: FileNameFixup()
		If sFile <> FileNameFixup(sFile) Then
			sErrorMessage = CallaRo.modLocalize.TL("'%1' is an invalid filename! \nFilenames cannot contain the following characters: \/:?*""<>|", sFile)

		ElseIf Len(sPath) > 255 Then
			sErrorMessage = CallaRo.modLocalize.TL("The filename is too long.")

		Else
			sErrorMessage = ""
			ValidFileName = True
		End If

	End Function

	''' <summary>
	''' Convert a string value into a valid windows filename.
	''' </summary>
	''' <param name="sString">The original string name including any
	''' vaild and invalid windows filename characters.</param>
	''' <returns>New string name that is a valid windows filename.</returns>
	''' <remarks>Things like colons (:), slashes(\\ or /) and others... 
	''' Underscores( _ ) will be doubled.  (Underscores)_ are used to escape
	''' other invalid characters, which are replaced by an underscore followed by their character code.</remarks>
	Public Function MakeValidUniqueFileName(ByVal sString As String) As String
		Dim sFileName As String = ""
		Dim nChar As Integer

		' An invalid character becomes "_" plus its decimal character code, and a literal "_" is
		' doubled so it stays distinct from that escape prefix. Example: "a:b_c" gives "a_58b__c".
		' A Nothing argument throws at sString.Length.
		For nChar = 0 To sString.Length - 1
			If INVALID_FILE_CHARS.IndexOf(sString.Chars(nChar)) >= 0 Then
				'Character is invalid
				sFileName &= "_" & AscW(sString.Chars(nChar)).ToString
			ElseIf sString.Chars(nChar) = "_"c Then
				'To avoid collision with the previous rule, double the underscore '_'
				sFileName &= "__"
			Else
				'Character can be used as-is
				sFileName &= sString.Chars(nChar)
			End If
		Next

		'Handle reserved file names
		Return CheckReservedFileName(sFileName)
	End Function

	''' <summary>
	''' Checks if the specified file name is reserved (for example, NUL, etc)
	''' </summary>
	''' <param name="sFileName">File name to check</param>
	''' <returns>A version of the file name that was modified to avoid reserved file names</returns>
	Public Function CheckReservedFileName(ByVal sFileName As String) As String
		Dim sTmp As String
		Dim iWord As Integer
		Dim iSuffix As Integer

		' Entries ending in "?" stand for a device family and expand to the stem plus 1 to 9, such
		' as COM1 to COM9. Other entries are compared whole. The comparison is case-insensitive
		' against the entire string, so "com3" becomes "_com3" while "CON.txt" is returned
		' unchanged.
		For iWord = 0 To masInvalidFileName.Length - 1
			If masInvalidFileName(iWord)(masInvalidFileName(iWord).Length - 1) = "?" Then
				' This is part of a group of devices, such as COM# and LPT#

				' Check every number to avoid reserved files
				For iSuffix = 1 To 9
					sTmp = masInvalidFileName(iWord).Substring(0, masInvalidFileName(iWord).Length - 1) & iSuffix.ToString
					If String.Compare(sFileName, sTmp, True) = 0 Then
						' Match! Change the file name.
						Return "_" & sFileName
					End If
				Next
			Else
				' Check the entire file name
				If String.Compare(sFileName, masInvalidFileName(iWord), True) = 0 Then
					' Match! Change the file name.
					Return "_" & sFileName
				End If
			End If
		Next

		' No match
        Return sFileName
    End Function

    ''' <summary>
    ''' This is a hack, but is needed by SW to call one of the Data Capture add-ins.
    ''' </summary>
    ''' <param name="sValue">The number as a string</param>
    ''' <returns>Double version of the value</returns>
    ''' <remarks>There is a similar routine in SW, SWDSPlugins.NSDSPlugin.ConvertStringToDouble (when this routine is obsolete, delete that one)</remarks>
    Public Function ConvertStringToDouble(ByVal sValue As String) As Double
        ' useUserOverride False keeps the user's regional settings from changing the separators.
        ' "." is the decimal point and "," a group separator, so "1,234.5" gives 1234.5. Nothing
        ' gives 0, and an empty or non-numeric string throws FormatException.
        Dim oUSCulture As CultureInfo = New CultureInfo("en-US", False)
        Return Convert.ToDouble(sValue, oUSCulture.NumberFormat)
    End Function

    ''' <summary>
	''' Creates a string describing the supplied Font object
	''' </summary>
	''' <param name="oFont">The Font object to be described</param>
	''' <returns>A string describing the font in the form: [Font.Name], [Font.Size]pt, [Bold], [Italic], 
	''' where either [Bold] or [Italic] will be included if the font attributes are set</returns>
	''' <remarks>eg: Arial, 16pt, Bold, Italic</remarks>
	Public Function FontDescription(ByVal oFont As Font) As String
		' Math.Round uses banker's rounding here: 10.5 gives "10pt" and 11.5 gives "12pt".
		FontDescription = oFont.Name & ", " & Math.Round(oFont.Size, 0) & "pt"
		If oFont.Bold Then FontDescription = FontDescription & ", Bold"
		If oFont.Italic Then FontDescription = FontDescription & ", Italic"
	End Function

	''' <summary>
	''' Centers a child window with respect to its parent or screen. Positioning is done in
	''' screen coordinates. Non MDI windows centering is done if nWndCenterOn = NULL.
	''' </summary>
	''' <param name="nWndToCenter">Window to center</param>
	''' <param name="nWndCenterOn">Window used as the boundary/guide for the centering process</param>
	''' <param name="bChildParent">If set to FALSE, the window is centered on the screen. If set to TRUE, 
	''' the window is centered based on the coordinates of its parent</param>
	Public Sub CenterWindow(ByVal nWndToCenter As IntPtr, ByVal nWndCenterOn As IntPtr, ByVal bChildParent As Boolean)
		Dim oRect As TypeRect, oRectCenterOn As TypeRect
		Dim nW As Integer, nH As Integer
		Dim lpRect As IntPtr

		If nWndToCenter.ToInt32 = 0 Or nWndCenterOn.ToInt32 = 0 Then Return

		' added window parameter for dialog placement
		' get the GUI resolution coordinates
		lpRect = Marshal.AllocCoTaskMem(Len(oRectCenterOn))
		Marshal.StructureToPtr(oRectCenterOn, lpRect, False)

		' GetClientRect gives coordinates relative to the window itself, with Left and Top at 0,
		' which suits positioning a child inside that window. GetWindowRect gives screen
		' coordinates.
		If bChildParent Then
			GetClientRectAPI(nWndCenterOn.ToInt32, lpRect)
		Else
			GetWindowRectAPI(nWndCenterOn.ToInt32, lpRect)
		End If
		oRectCenterOn = CType(Marshal.PtrToStructure(lpRect, GetType(TypeRect)), TypeRect)

		' get the CallaRo coordinates
		Marshal.StructureToPtr(oRect, lpRect, True)
		GetWindowRectAPI(nWndToCenter.ToInt32, lpRect)
		oRect = CType(Marshal.PtrToStructure(lpRect, GetType(TypeRect)), TypeRect)
		Marshal.FreeCoTaskMem(lpRect)

		' center it
		nW = ((oRectCenterOn.Left + oRectCenterOn.Right) / 2) - (oRect.Width() / 2)
		nH = ((oRectCenterOn.Top + oRectCenterOn.Bottom) / 2) - (oRect.Height() / 2)

		'(Using SetWindowPosAPI instead of SetWindowPos
		'because the later use a TypeRect as the first parameter where the API calls for
		'an IntPtr.)
		SetWindowPosAPI(nWndToCenter.ToInt32(), nWndCenterOn.ToInt32(), nW, nH, -1, -1, (SWP_NOACTIVATE Or SWP_NOSIZE Or SWP_NOZORDER))
	End Sub

	''' <summary>
	''' Moves a window to the left of an MDI form. Used as a workaround to disable an MDI window close button.
	''' </summary>
	''' <param name="nFLHandle">Handle to the MDI form</param>
	''' <param name="nRightFormHandle">Handle to the form being moved</param>
	''' <remarks></remarks>
	Public Sub MoveToLeftOfFL(ByVal nFLHandle As IntPtr, ByVal nRightFormHandle As IntPtr)
		Dim oRect As TypeRect, oRectFr As TypeRect
		Dim nW As Integer, nH As Integer
		Dim lpRect As IntPtr

		If nRightFormHandle.ToInt32 = 0 OrElse nFLHandle.ToInt32 = 0 Then Return

		' get the GUI coordinates
		lpRect = Marshal.AllocCoTaskMem(Len(oRectFr))
		GetWindowRectAPI(nFLHandle.ToInt32(), lpRect)
		oRectFr = CType(Marshal.PtrToStructure(lpRect, GetType(TypeRect)), TypeRect)

		' get the CallaRo coordinates
		Marshal.DestroyStructure(lpRect, GetType(TypeRect))
		GetWindowRectAPI(nRightFormHandle.ToInt32(), lpRect)
		oRect = CType(Marshal.PtrToStructure(lpRect, GetType(TypeRect)), TypeRect)
		Marshal.FreeCoTaskMem(lpRect)

		' The form is moved only while the nFLHandle window's right edge lies beyond the form's
		' left edge. Its left edge is then set 5 pixels past that right edge and its top is kept:
		' a right edge of 600 puts it at x = 605.
		If oRectFr.Right > oRect.Left Then
			nW = oRectFr.Right + 5
			nH = oRect.Top
			SetWindowPosAPI(nRightFormHandle.ToInt32(), nFLHandle.ToInt32(), nW, nH, -1, -1, (SWP_NOACTIVATE Or SWP_NOSIZE Or SWP_NOZORDER))
		End If
	End Sub

	''' <summary>
	''' Enables/disables a window
	''' </summary>
	''' <param name="nWnd">Window</param>
	''' <param name="bEnable">TRUE to enable the window. FALSE to disable the window.</param>
	''' <remarks></remarks>
	Public Sub EnableWindow(ByVal nWnd As IntPtr, ByVal bEnable As Boolean)
		' CInt(True) is -1 in Visual Basic, and EnableWindow treats any nonzero value as TRUE.
		EnableWindowAPI(nWnd.ToInt32(), CInt(bEnable))
	End Sub

	Public Function GetParent(ByVal nWnd As IntPtr) As IntPtr
		' Zero means no parent. For a top-level window, GetParent can return the owner instead.
		GetParent = New IntPtr(GetParentAPI(nWnd.ToInt32()))
	End Function

	Public Sub SetParent(ByVal nWndChild As IntPtr, ByVal nWndParent As IntPtr)
		SetParentAPI(nWndChild.ToInt32, nWndParent.ToInt32)
	End Sub

	Public Sub MakeChildWindow(ByVal oFrm As Form, ByVal nWndParent As IntPtr)
		Dim nCurrStyle As Integer, nCurrExtStyle As Integer, nNewStyle As Integer
		Dim nRet As Integer

		' The parent is changed before the style. The early exit below skips only the style write,
		' never the reparenting.
		SetParent(oFrm.Handle, nWndParent)

		' get current window style and set it to a child style
		nCurrStyle = GetWindowLongAPI(oFrm.Handle.ToInt32(), GWL_STYLE)
		nNewStyle = (nCurrStyle Or WS_CHILD)
		' WS_CHILD is only added and other style bits are kept. Returns early when the bit is
		' already set.
		If nCurrStyle = nNewStyle Then Exit Sub

		nRet = SetWindowLongAPI(oFrm.Handle.ToInt32(), GWL_STYLE, nNewStyle)
	End Sub

	Public Sub ShowTitleBar(ByVal oFrm As Form, ByVal bShow As Boolean)
		Dim lAction As Integer, lWinStyle As Integer, lMaskStyle As Integer, lRetVal As Integer
		Dim oLoc As Point, oSize As Size

		' get current location, size and caption area
		oLoc = oFrm.Location
		oSize = oFrm.Size
		' Caption, system menu and both minimize and maximize buttons are added or removed
		' together.
		lMaskStyle = (WS_CAPTION Or WS_SYSMENU Or WS_MINIMIZEBOX Or WS_MAXIMIZEBOX)
		lWinStyle = GetWindowLongAPI(oFrm.Handle.ToInt32(), GWL_STYLE)

		If bShow Then
			' add the caption and the window buttons
			lAction = (lWinStyle Or lMaskStyle)
		Else
			lAction = (lWinStyle And (Not lMaskStyle))
		End If

		' The window is already in the requested state, so nothing is written and no frame change
		' is forced.
		If lWinStyle = lAction Then Exit Sub
		lRetVal = SetWindowLongAPI(oFrm.Handle.ToInt32(), GWL_STYLE, lAction)

		' ensure that the sub title is added to or removed from the main window
		lMaskStyle = (SWP_FRAMECHANGED Or SWP_NOSIZE Or SWP_NOMOVE Or SWP_NOZORDER)
		lRetVal = SetWindowPosAPI(oFrm.Handle.ToInt32(), 0, _
											oLoc.X, oLoc.Y, oSize.Width, oSize.Height, _
											lMaskStyle)

		oFrm.Refresh()
	End Sub

	Public Function IsWindowVisible(ByVal nWnd As IntPtr) As Boolean
		' Reflects the WS_VISIBLE style of the window and its parents. A visible window may still
		' be covered or off screen.
		IsWindowVisible = (IsWindowVisibleAPI(nWnd.ToInt32()) <> 0)
	End Function

	Public Function GetDesktopWindow() As IntPtr
		GetDesktopWindow = New IntPtr(GetDesktopWindowAPI)
	End Function

	''' <summary>
	''' Returns the index of the specified string in an array of strings.
	''' </summary>
	''' <param name="asValues">Array of strings that we will be searching</param>
	''' <param name="sValue">String we are looking for</param>
	''' <param name="bIgnoreCase">Specifies whether the string comparison should be case sensitive or not.</param>
	''' <returns>The 0-based index of the specified string if it is found in the array. Otherwise, returns -1.</returns>
	Public Function FindString(ByVal asValues As String(), ByVal sValue As String, ByVal bIgnoreCase As Boolean) As Integer
		Dim nIndex As Integer

		For nIndex = 0 To asValues.Length - 1
			If String.Compare(asValues(nIndex), sValue, bIgnoreCase) = 0 Then
				Return nIndex
			End If
		Next

		' Not found
		Return -1
	End Function

	''' <summary>
	''' Checks if the string can be safely converted to a real number.
	''' </summary>
	''' <param name="sNumber">Number to check</param>
	''' <param name="nLen">Number of digits (including decimal separator) in the number</param>
	''' <returns>True if the string contains only digits and/or decimal separators. False otherwise.</returns>
	Public Function CanTextConvertToRealNumber(ByVal sNumber As String, ByVal nLen As Integer) As Boolean
        ' sNumber(0) is read before the loop, so an empty string throws IndexOutOfRangeException
        ' even when nLen is 0.
        Dim cSep As Char = "."
#Enable Warning BC42016 ' Conversion from 'String' to 'Char' may be lossy.
        If sNumber(0).Equals(cSep) Then
			'Should be a digit
		End If

        ' Only the first nLen characters are checked. Characters beyond are ignored, and an nLen
        ' larger than the length throws IndexOutOfRangeException. "." is the only separator
        ' accepted and may appear more than once, so "1.2.3" passes. Char.IsDigit also accepts
        ' digits of other scripts.
        For i As Integer = 0 To nLen - 1
            If Not (Char.IsDigit(sNumber(i)) Or sNumber(i).Equals(cSep)) Then
#Enable Warning BC42016 ' Conversion from 'String' to 'Char' may be lossy.
                Return False
            End If
        Next

        Return True
    End Function

	''' <summary>
	''' Checks if the specified string can be safely converted to a whole number
	''' </summary>
	''' <param name="sNumber">The string to check</param>
	''' <param name="nLen">Number of digits in the number</param>
	''' <returns>True if the string contains only digits. False otherwise.</returns>
	Public Function CanTextConvertToWholeNumber(ByVal sNumber As String, ByVal nLen As Integer) As Boolean
		' Same rule without the separator: only the first nLen characters are checked, and nLen
		' must not exceed the length.
		For i As Integer = 0 To nLen - 1
			If Not Char.IsDigit(sNumber(i)) Then
				'Should be a digit
				Return False
			End If
		Next

		Return True
	End Function

	''' <summary>
	''' Gets the install path of a product
	''' </summary>
	''' <param name="sProduct">Name of the product (whitout the .exe extension)</param>
	''' <returns>The install path of a product. If the product is not installed returns an empty string.</returns>
	Public Function InstallPath(ByVal sProduct As String) As String
		Dim oKey As Microsoft.Win32.RegistryKey
		Dim sKey As String
		Dim sPath As String

		' Note - we are reading the native registry, not the WOW6432 node of the registry
		sKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & sProduct & ".exe"
		' The "Path" value of the App Paths entry for <sProduct>.exe is accepted only if
		' <Path>\<sProduct>.exe exists. A missing key, an empty value or a missing file all give
		' "". Example: Path "D:\Foo" with product "Foo" requires "D:\Foo\Foo.exe".
		oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sKey, False)
		If oKey Is Nothing Then Return ""

		sPath = oKey.GetValue("Path", "")
		oKey.Close()
		If sPath.Length <= 0 Then Return ""

		' Note: starting with FMB 5.0, the registry entry is not the actual path of the product, but the parent folder
		If Not File.Exists(sPath & "\" & sProduct & ".exe") Then Return ""

		Return sPath
	End Function

	''' <summary>
	''' Gets the Windows Directory + \
	''' </summary>
	''' <returns>The environment var Windir + \</returns>
	Public Function GetWinDir() As String
		Dim sPath As String = Environ("windir").Trim

		If Right$(sPath, 1) <> "\" Then sPath &= "\"

		Return sPath
	End Function

	''' <summary>
	''' Converts the specified date to the closest work day
	''' </summary>
	''' <param name="dDate">The date to convert</param>
	''' <param name="bBackward">If True convert the date backwards. If false convert the date forward.</param>
	''' <returns>The closest workday. If the specified date is a work day, the method returns it.</returns>
	Public Function MakeWorkday(ByVal dDate As Date, ByVal bBackward As Boolean) As Date
		Dim nStep As Integer

		If bBackward Then
			nStep = -1
		Else
			nStep = 1
		End If

		' Keep moving the date in the specified direction until we hit a work day
		Do While dDate.DayOfWeek = DayOfWeek.Saturday Or dDate.DayOfWeek = DayOfWeek.Sunday
			' Date is weekend. Move 1 day in the specified direction.
			dDate = dDate.AddDays(nStep)
		Loop

		Return dDate
	End Function

	''' <summary>
	''' Calculates the number of working days between the specified dates (including the start date, excluding the end date)
	''' </summary>
	''' <param name="dStartDate">Start date of the calculation</param>
	''' <param name="dEndDate">End date of the calculation</param>
	''' <returns>Number of working days. If there are no working days within the range, it returns zero (0).</returns>
	Public Function GetNumWorkingDays(ByVal dStartDate As Date, ByVal dEndDate As Date) As Integer
		Dim dCurDate As Date = dStartDate
		Dim nNumDays As Integer = 0

		' The start day counts and the end day does not, and a start on or after the end gives 0.
		' The comparison includes the time of day. Example: Friday to the following Monday gives
		' 1, and Monday to the next Monday gives 5.
		Do While dCurDate < dEndDate
			If dCurDate.DayOfWeek <> DayOfWeek.Saturday And dCurDate.DayOfWeek <> DayOfWeek.Sunday Then
				nNumDays += 1
			End If
			dCurDate = dCurDate.AddDays(1)
		Loop

		Return nNumDays
	End Function

	''' <summary>
	''' Triggers garbage collection.
	''' </summary>
	''' <remarks>Use this method from COM where the modGiveTime timer is not running.
	''' </remarks>
	Public Sub ForceGC()
		' WaitForPendingFinalizers blocks the calling thread until finalizers queued by the
		' collection have run.
		GC.Collect()
		GC.WaitForPendingFinalizers()
	End Sub

	''' <summary>
	''' Converts a mouse pointer the corresponding Cursor object
	''' </summary>
	''' <param name="nPointer">A mouse pointer</param>
	''' <returns>Proper cursor object</returns>
	Public Function ConvertMousePointerToCursor(ByVal nPointer As CallaRo.enuMousePointers) As Cursor
		' algCustom and any unlisted value map to Cursors.Default.
		Select Case nPointer
			Case CallaRo.enuMousePointers.algArrow
				Return Cursors.Arrow

			Case CallaRo.enuMousePointers.algBusy
				Return Cursors.AppStarting

			Case CallaRo.enuMousePointers.algContextHelp
				Return Cursors.Help

			Case CallaRo.enuMousePointers.algCrosshair
				Return Cursors.Cross

			Case CallaRo.enuMousePointers.algCustom
				Return Cursors.Default

			Case CallaRo.enuMousePointers.algDefault
				Return Cursors.Default

			Case CallaRo.enuMousePointers.algHourGlass
				Return Cursors.WaitCursor

			Case CallaRo.enuMousePointers.algNoArrow
				Return Cursors.UpArrow

			Case CallaRo.enuMousePointers.algNormal
				Return Cursors.IBeam

			Case CallaRo.enuMousePointers.algNoDrop
				Return Cursors.No

			Case CallaRo.enuMousePointers.algSizeAll
				Return Cursors.SizeAll

			Case CallaRo.enuMousePointers.algSizeNESW
				Return Cursors.SizeNESW

			Case CallaRo.enuMousePointers.algSizeNS
				Return Cursors.SizeNS

			Case CallaRo.enuMousePointers.algSizeNWSE
				Return Cursors.SizeNWSE

			Case CallaRo.enuMousePointers.algSizeWE
				Return Cursors.SizeWE

			Case Else
				Return Cursors.Default

		End Select
	End Function

	''' <summary>
	''' Gets the most recent date from the last modified date of the specified files
	''' </summary>
	''' <param name="asFiles">An array of file paths</param>
	''' <returns>The most recent last modified date between the files on disk</returns>
	''' <remarks>To be used for application updates</remarks>
	Public Function GetLastModifiedDate(ByVal asFiles As String()) As Date
		Dim dtLastDate As Date = #1/1/1970#
		Dim dtCheck As Date

		' A Nothing entry throws at .Length. File.GetLastWriteTime returns a time earlier than the
		' starting value for a missing file instead of throwing, so missing files never win. Times
		' are local.
		For nFile As Integer = 0 To asFiles.Length - 1
			If asFiles(nFile).Length = 0 Then Continue For

			dtCheck = File.GetLastWriteTime(asFiles(nFile))
			If dtCheck > dtLastDate Then dtLastDate = dtCheck
		Next

		Return dtLastDate
	End Function

	''' <summary>
	''' Calculates the hash code for a group of strings
	''' </summary>
	''' <param name="asValues">Array of strings to convert</param>
	''' <returns>A unique hash code that can be used for caching, optimization, etc</returns>
	Public Function CalculateHash(ByVal asValues As String()) As Integer
		Dim sValue As String

		If asValues Is Nothing OrElse asValues.Length = 0 Then Return 0

		' {"a", "b"} is joined as ";a;b", so {"a;b"} gives the same hash. String.GetHashCode can
		' differ between runtime versions and between 32- and 64-bit processes, so the value is
		' not suited for storing.
		For nIndex As Integer = 0 To asValues.Length - 1
			sValue &= ";" & asValues(nIndex)
		Next

		Return sValue.GetHashCode
	End Function

	''' <summary>
	''' Used to get full path to EXE's - Color.exe,NSPrint.exe, etc.
	''' </summary>
	''' <param name="exeName">Name of EXE we are after. (Don't include ".exe")</param>
	''' <returns>string containing full physical path ot EXE or string.empty if not found.</returns>
	''' <remarks>EXE's typically installed under C:\<i>progrm Files</i>\NSWin.
	''' In most cases a shortcut to this EXE also exists in C:\Windows\</remarks>
	Public Function GetEXEPathFromRegistry(ByVal exeName As String) As String

		Dim sRegistryPath As String = String.Format("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\{0}.exe", exeName)
		Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sRegistryPath)

		If regKey Is Nothing Then
			Return String.Empty
		Else
			' The value is returned without checking that the file exists. A key without a "Path"
			' value returns Nothing rather than String.Empty, and a non-string value makes
			' DirectCast throw InvalidCastException.
			Return DirectCast(regKey.GetValue("Path"), String)
		End If

	End Function

	''' <summary>
	''' Renames/Moves a file from the old path to the new path. Retries  if it fails due to the target file already existing.
	''' </summary>
	''' <param name="sOldPath">The path to rename</param>
	''' <param name="sNewPath">The new path</param>
	''' <param name="nNumTrials">Number of times to retry the operation.</param>
	''' <remarks>This procedure is used to ensure that the file is not open by any other application (e.g. anti-virus)</remarks>
	Public Sub RenameFile(ByVal sOldPath As String, ByVal sNewPath As String, ByVal nNumTrials As Integer)
		Dim nTries As Integer = 0
		Do While True
			Try
                ' The target is deleted first because neither RenameFile nor MoveFile is told to
                ' overwrite an existing file here.
                If My.Computer.FileSystem.FileExists(sNewPath) Then
                    My.Computer.FileSystem.DeleteFile(sNewPath)
                End If
                Dim sDest As String = Path.GetDirectoryName(sOldPath)
                Dim sTarget As String = Path.GetDirectoryName(sNewPath)
				' My.Computer.FileSystem.RenameFile takes a bare new name, not a path, so it is
				' only used when both paths share a folder (compared case-insensitively).
				' Otherwise MoveFile handles the change of folder.
				If String.Compare(sTarget, sDest, True) = 0 Then
                    Dim sTargetName As String = Path.GetFileName(sNewPath)
                    My.Computer.FileSystem.RenameFile(sOldPath, sTargetName)
                Else
                    My.Computer.FileSystem.MoveFile(sOldPath, sNewPath)
                End If
                ' Safety check to make sure that the file is no longer present.
                ' There has been a condition "The file already exists" which MUST be resolved immediately before deployments.
                If My.Computer.FileSystem.FileExists(sOldPath) Then
                    CallaRo.modOTError.Log(String.Format("RenameFile: The file {0} should not exist after renaming it to {1}. Deleting it manually.", sOldPath, sNewPath))
                    My.Computer.FileSystem.DeleteFile(sOldPath)
                End If
                Exit Do

            Catch ex As IO.IOException
                ' If the IOException is a result of the file not found or already existing, retry
                If TypeOf ex Is FileNotFoundException OrElse ex.Message.ToUpper.IndexOf("FILE ALREADY EXISTS") >= 0 Then
                    nTries += 1
                    ' nNumTrials counts attempts, not retries. With 3, the third failure throws
                    ' after two 500 ms sleeps. A value of 1 or less throws on the first retryable
                    ' failure.
                    If nTries >= nNumTrials Then
                        Throw New Exception(String.Format("Rename failed - {0} {1}->{2}, NumTrials={3}", ex.Message, sOldPath, sNewPath, nNumTrials), ex)
                    End If
                    CallaRo.modOTError.Log(String.Format("Rename failed: The file {0} already exists after deleting it. Re-trying ({1})...", sNewPath, nTries))
                    Threading.Thread.Sleep(500)
                Else
                    Throw New Exception(String.Format("Rename failed - {0} {1}->{2}, NumTrials={3}", ex.Message, sOldPath, sNewPath, nNumTrials), ex)
                End If
            End Try
        Loop
	End Sub

    ''' <summary>
    ''' Checks whether another instance of the application is running.
    ''' </summary>
    ''' <remarks>The Application.Run sub checks whether or not another instance is running.  This will check without having to call Application.Run.</remarks>
    Public Function AnotherInstanceIsRunning() As Boolean
        'App title is the same for all SW EXEs.  Process name takes into consideration the different deployments.
        Dim processes() As Process = Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)

        Return processes.Length > 1
    End Function


    ''' <summary>
    ''' Disposes and waits for the callback to complete
    ''' </summary>
    ''' <param name="sName">Logging context</param>
    ''' <param name="timer">The timer to dispose</param>
    ''' <param name="timeout">Timeout</param>
    ''' <returns>True if the timer was disposed. False if the timer was not disposed and there is a risk of concurrent action.</returns>
    Public Function DisposeTimer(ByVal sName As String, timer As Threading.Timer, timeout As Integer) As Boolean
        Dim waitObject As New Threading.AutoResetEvent(False)
        timer.Dispose(waitObject)

        ' Timer.Dispose(WaitHandle) signals waitObject only after every callback already queued
        ' has finished. The timeout is in milliseconds, and Threading.Timeout.Infinite waits
        ' without limit. A False result means a callback may still be running when the caller goes
        ' on.
        If Not waitObject.WaitOne(timeout, False) Then
            CallaRo.modOTError.Log("{0}: Dispose timer timeout.", sName)
            Return False
        End If
        Return True
    End Function

End Module
