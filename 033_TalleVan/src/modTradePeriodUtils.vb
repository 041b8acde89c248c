Option Strict On
Option Explicit On
Option Compare Binary

Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic

Imports PelviLix
Imports CallaRo

Module modTradePeriodUtils
	
	' EvnevioUtils Time Zones Support
	
	' default mkt time offset of TBO
	Public Const BASE_TBO_OFFSET As Integer = 500000
	
	' datafeed compression indicators
	Public Const COMPRESSION_LOADDATA As Short = 1
	
	' Error constants
	Public Const ERROR_BASE As Integer = vbObjectError + 1000
	''' <summary>
	''' The error codes are consecutive offsets from vbObjectError + 1000, so new codes should
	''' continue the sequence.
	''' </summary>
	Public Const ERROR_INVALIDPC As Integer = ERROR_BASE ' // invalid time period compression
	Public Const ERROR_INVALIDDATE As Integer = ERROR_BASE + 1 ' // invalid date
	Public Const ERROR_INVALIDINTERVAL As Integer = ERROR_BASE + 2 ' // invalid time period interval
	Public Const ERROR_MAXTBO As Integer = ERROR_BASE + 3 ' // too many time-based offsets
	Public Const ERROR_GETTIMEZONEINFO As Integer = ERROR_BASE + 4 ' // cannot get time zone information
	
	Public goTZManager As CTimeZonesManager
	Public goSystemTimeZone As CTimeZone
	
	Public gdbExchanges As CADOConnection
	Public gsSettingsFile As String
	Public goIni As CIni
	Public gsAppPath As String
	
	
	Public gbFixedMarketDate As Boolean
	Public gdMarketDate As Date
	
	' TimeZones Methods
	Public Declare Function GetTimeZoneInformation Lib "kernel32" (ByRef lpTimeZoneInformation As TIME_ZONE_INFORMATION) As Integer
	''' <summary>
	''' &amp;HFFFFFFFF as an Integer is -1.
	''' </summary>
	Public Const TIME_ZONE_ID_INVALID As Integer = &HFFFFFFFF 'Invalid Time Zone id (i.e. API proc failed)
	
	Public Const MAX_PATH As Short = 260
	Public Structure SYSTEMTIME
		Dim wYear As Short
		Dim wMonth As Short
		Dim wDayOfWeek As Short
		Dim wDay As Short
		Dim wHour As Short
		Dim wMinute As Short
		Dim wSecond As Short
		Dim wMilliseconds As Short
		
		
		
		''' <summary>
		''' 8 fields times Len(Short) of 2 gives 16 bytes, which is what FromBinary consumes.
		''' </summary>
		Public Shared ReadOnly Property Size() As Integer
			Get
        Dim nCount As Integer = 8
        Dim wTemp As Short
        Return nCount * Len(wTemp)
      End Get
		End Property
		''' <summary>
		''' Reads the fields in declaration order, so the reader must be positioned at wYear.
		''' </summary>
		Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
			wYear = oReader.ReadInt16
			wMonth = oReader.ReadInt16
			wDayOfWeek = oReader.ReadInt16
			wDay = oReader.ReadInt16
			wHour = oReader.ReadInt16
			wMinute = oReader.ReadInt16
			wSecond = oReader.ReadInt16
			wMilliseconds = oReader.ReadInt16
		End Sub
	End Structure
	Public Structure TIME_ZONE_INFORMATION
		Dim Bias As Integer
		<VBFixedArray(31), MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)> Public StandardName() As Short
		Dim StandardDate As SYSTEMTIME
		Dim StandardBias As Integer
		<VBFixedArray(31), MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)> Public DaylightName() As Short
		Dim DaylightDate As SYSTEMTIME
		Dim DaylightBias As Integer
		
		''' <summary>
		''' Allocates both name arrays with 32 elements (0 To 31), the count the MarshalAs
		''' attributes declare. A new instance leaves them Nothing until this runs.
		''' </summary>
		Public Sub Initialize()
			ReDim StandardName(31)
			ReDim DaylightName(31)
		End Sub
	End Structure
	
	
	' TradePeriod Support
	Public Declare Function FindFirstFile Lib "kernel32"  Alias "FindFirstFileA"(ByVal lpFileName As String, ByRef lpFindFileData As WIN32_FIND_DATA) As Integer
	''' <summary>
	''' The ANSI variants match cFileName being marshalled as a MAX_PATH-character ByValTStr.
	''' </summary>
	Public Declare Function FindNextFile Lib "kernel32"  Alias "FindNextFileA"(ByVal hFindFile As Integer, ByRef lpFindFileData As WIN32_FIND_DATA) As Integer
	Public Declare Function GetFileAttributes Lib "kernel32"  Alias "GetFileAttributesA"(ByVal lpFileName As String) As Integer
	''' <summary>
	''' Each handle returned by FindFirstFile has to be closed here.
	''' </summary>
	Public Declare Function FindClose Lib "kernel32" (ByVal hFindFile As Integer) As Integer
	Public Structure FILETIME
		Dim dwLowDateTime As Integer
		Dim dwHighDateTime As Integer
	End Structure
	Public Structure WIN32_FIND_DATA
		Dim dwFileAttributes As Integer
		Dim ftCreationTime As FILETIME
		Dim ftLastAccessTime As FILETIME
		Dim ftLastWriteTime As FILETIME
		Dim nFileSizeHigh As Integer
		Dim nFileSizeLow As Integer
		Dim dwReserved0 As Integer
		Dim dwReserved1 As Integer
		<VBFixedString(MAX_PATH), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> Public cFileName As String
		<VBFixedString(14), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Public cAlternate As String
	End Structure
	
	Public Declare Function FileTimeToLocalFileTime Lib "kernel32" (ByRef lpFileTime As FILETIME, ByRef lpLocalFileTime As FILETIME) As Integer
	Public Declare Function FileTimeToSystemTime Lib "kernel32" (ByRef lpFileTime As FILETIME, ByRef lpSystemTime As SYSTEMTIME) As Integer
	
	''' <summary>
	''' Saturday (1) Or Sunday (2) equals the combined value 3.
	''' </summary>
	Public Enum enuDailyBarsInWeekend
		enuNoDailyBarsInWeekend = 0
		enuDailyBarsSaturday = 1
		enuDailyBarsSunday = 2
		enuDailyBarsBothSundaySaturday = 3
	End Enum
	
	Public DATE_SECOND As New System.TimeSpan(0, 0, 1)
	Public DATE_MINUTE As New System.TimeSpan(0, 1, 0)
	Public DATE_HOUR As New System.TimeSpan(1, 0, 0)
	''' <summary>
	''' Half a second.
	''' </summary>
	Public DATE_EPSILON As New System.TimeSpan(0, 0, 0, 0, 500)
	''' <summary>
	''' A time-only literal takes the date 1/1/0001, so this equals the default Date value.
	''' </summary>
	Public Const DATE_INVALID As Date = #12:00:00 AM#
	Public Const DATE_EARLIEST As Date = #1/1/1970#
	Public Const DATE_LATEST As Date = #1/18/2038#
	Public Const DATE_ANCHOR_DAILY As Date = #10/23/1989#
	' root date for TP managers
	Public Const TP_RootDate As Date = #1/4/1998#
	
	' DateTime Extension Methods
	' The next two functions are very similar to what was done in
	' the DeployMgmt!CTimestamp class however the functionality is
	' slightly different, mainly besides adjusting the date to zero
	' (param1 = 0 hours all mins all secs) the function also determines
	' the actual start of the week.  Hence, the function extends
	' DeployMgmt GetJulianDate which returns a common julian date for all days of
	' the week.  Good if you only want to know the week but not good if you
	' specifiqlly want to know a Monday from a Friday of the week.
	
	Public Function GetDateZero(ByVal dDate As Date, ByRef dDiffDateZero As Date) As Date
		' Returns the Julian date of this week using Sunday as anchor.
		'
		' Where
		'   dDate = Input date.
		'   dDiffDateZero = ref Returns the difference in ticks between dDate
		'                   and its JulianDay.  (dDiffDateZero = dDatw - JulianDay)
		
		
		'Does not take into account any daylight savings time differences because
		'it was implemented with daily aggregates in mind (Daily bars or longer).
		
		
		dDate = FixDate(dDate)
		Dim sWeekDay As Date
		sWeekDay = dDate.Date
		
		' DayOfWeek 0 is Sunday, so this steps back at most 6 days.
		While sWeekDay.DayOfWeek <> 0
			sWeekDay = sWeekDay.AddDays(-1)
		End While
		
		'determine the ticks difference between the two dates, put it into a struct
		'then assign it to the ref parameter.
		dDiffDateZero = FixDate(New Date(dDate.Subtract(sWeekDay).Ticks))
		GetDateZero = sWeekDay
	End Function
	
	Public Function FixDate(ByVal dDate As Date) As Date
		' Milliseconds and sub-second ticks are dropped, so two times within the same second
		' compare equal afterwards.
		Dim retTime As New Date(dDate.Year, dDate.Month, dDate.Day, dDate.Hour, dDate.Minute, dDate.Second)
		FixDate = retTime
	End Function
	
	Public Function TimeValueEx(ByVal dDate As Date) As Date
		' The result carries the date 1/1/0001, so only the time of day survives.
		TimeValueEx = TimeSerial(Hour(dDate), Minute(dDate), Second(dDate))
	End Function
	
	''' <summary>
	''' Turns each ' into ' &amp; Chr(39) &amp; ' and each | into ' &amp; Chr(124) &amp; ', so the
	''' text must sit inside a single-quoted literal where &amp; and Chr are evaluated. For example
	''' O'Neil becomes O' &amp; Chr(39) &amp; 'Neil. bAll is False because the replacement itself
	''' holds a quote.
	''' </summary>
	Public Function SQLFixup(ByVal sStr As String) As String
		ReplaceChar(sStr, "'", "' & Chr(39)  & '", VB.CompareMethod.Binary, False)
		
		'' if the bar name contains the "|" character, there are problems, so just fix it right here...
		ReplaceChar(sStr, "|", "' & Chr(124)  & '", VB.CompareMethod.Binary, False)
		
		SQLFixup = sStr
	End Function
	
	''' <summary>
	''' With bAll True, the search restarts at position 1 after every swap and stops after 200
	''' swaps, so a replacement that contains sChar loops until that cap. With bAll False, every
	''' match is still replaced, but the search resumes just past the inserted text and has no cap.
	''' </summary>
	Public Sub ReplaceChar(ByRef sStr As String, ByVal sChar As String, ByVal sReplace As String, Optional ByVal nCompareMode As VB.CompareMethod = VB.CompareMethod.Binary, Optional ByVal bAll As Boolean = True)
		Dim nPos As Integer
		
		Dim sRetStr As String
		
		Dim nEscape As Integer
		nEscape = 0
		
		nPos = InStr(1, sStr, sChar, nCompareMode)
		
		While nPos > 0 And nEscape < 200
			sRetStr = VB.Left(sStr, nPos - 1)
			sRetStr = sRetStr & sReplace
			sRetStr = sRetStr & Mid(sStr, nPos + Len(sChar))
			
			sStr = sRetStr
			
			If bAll Then
				nPos = InStr(1, sStr, sChar, nCompareMode)
				nEscape = nEscape + 1
			Else
				' nPos + Len(sReplace) is the first character after the inserted text, so the
				' replacement is never rescanned.
				nPos = InStr(nPos + Len(sReplace), sStr, sChar, nCompareMode)
			End If
			
		End While
	End Sub
	
	''' <summary>
	''' Always month/day/year with a 24-hour clock, whatever the current culture; 3 p.m. prints as
	''' 15.
	''' </summary>
	Public Function DateFormatToUS(ByVal dDate As Date) As String
		DateFormatToUS = Format(Month(dDate), "00") & "/" & Format(dDate.Day, "00") & "/" & Format(Year(dDate), "0000") & " " & Format(Hour(dDate), "00") & ":" & Format(Minute(dDate), "00") & ":" & Format(Second(dDate), "00")
	End Function
	
	''' <summary>
	''' Stops at the first zero or after nLen elements. If nLen exceeds the array length, the raw
	''' values are logged and "" is returned.
	''' </summary>
	Public Function StringFromWChar(ByRef awString() As Short, ByVal nLen As Short) As String
		Dim sName As String
		Dim nCtr As Integer
		
		sName = vbNullString
		Try
			For nCtr = 0 To nLen - 1
				If awString(nCtr) = 0 Then Exit For
				sName = sName & VB.ChrW(awString(nCtr))
			Next 
			StringFromWChar = sName
		Catch ex As Exception
			sName = ""
			For nCtr = 0 To System.Math.Min(nLen - 1, UBound(awString))
				sName = sName & Format(awString(nCtr), "") & ","
			Next 
			
			Log("StringFromWChar: WString=" & sName)
			
			LogError(ex, Err.Number, ex.Message, False)
			StringFromWChar = ""
		End Try
	End Function
	
	''' <summary>
	''' Cuts at the first Chr(0) and then trims spaces, as fixed-length buffers such as cFileName
	''' need.
	''' </summary>
	Public Sub FixZStr(ByRef sz As String)
		Dim nPos As Integer
        nPos = InStr(sz, Chr(0))
        If nPos > 0 Then
            sz = Left(sz, nPos - 1)
        End If

        sz = Trim(sz)
    End Sub

    ''' <summary>
    ''' Any error, such as a missing path, yields FileAttribute.Normal instead of raising.
    ''' </summary>
    Public Function SafeGetAttr(ByVal sPath As String) As FileAttribute
        On Error Resume Next
        SafeGetAttr = FileAttribute.Normal
        SafeGetAttr = GetAttr(sPath)
        Err.Clear()
    End Function
	
	''' <summary>
	''' Compression is used only for minutes. Compression of zero or less gives 0, and a periodicity
	''' not listed here gives -1.
	''' </summary>
	Public Function CalcDateDiffPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
		
		Select Case nPeriodicity
			Case enuPeriodicity.enuMinutes
				If nCompression > 0 Then
					' CInt rounds halves to even: 7 minutes at compression 2 gives 4, and 5
					' minutes gives 2. The result is negative when dDate2 is earlier than dDate1.
					CalcDateDiffPC = CInt(DateDiff(VB.DateInterval.Minute, dDate1, dDate2) / nCompression)
				Else
					CalcDateDiffPC = 0
				End If
			Case enuPeriodicity.enuDaily
				CalcDateDiffPC = CInt(DateDiff(VB.DateInterval.Day, dDate1, dDate2))
			Case enuPeriodicity.enuWeekly
				' WeekOfYear counts calendar-week boundaries crossed, not elapsed 7-day spans.
				CalcDateDiffPC = CInt(DateDiff(VB.DateInterval.WeekOfYear, dDate1, dDate2))
			Case enuPeriodicity.enuMonthly
				CalcDateDiffPC = CInt(DateDiff(VB.DateInterval.Month, dDate1, dDate2))
			Case enuPeriodicity.enuQuarterly
				CalcDateDiffPC = CInt(DateDiff(VB.DateInterval.Quarter, dDate1, dDate2))
			Case enuPeriodicity.enuYearly
				CalcDateDiffPC = CInt(DateDiff(VB.DateInterval.Year, dDate1, dDate2))
			Case Else
				CalcDateDiffPC = -1
		End Select
	End Function
	
	''' <summary>
	''' nCompression is not read. Non-time-based and minute periodicities share the largest cap.
	''' </summary>
	Public Function MaxTBOSize(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
		If PelviLix.CPeriod.IsNonTimeBased(nPeriodicity) Then
			MaxTBOSize = BASE_TBO_OFFSET
		Else
			Select Case nPeriodicity
				Case enuPeriodicity.enuMinutes
					MaxTBOSize = BASE_TBO_OFFSET
				Case enuPeriodicity.enuDaily
					MaxTBOSize = 14000
				Case enuPeriodicity.enuWeekly
					MaxTBOSize = 2250
				Case enuPeriodicity.enuMonthly
					MaxTBOSize = 480
				Case enuPeriodicity.enuQuarterly
					MaxTBOSize = 160
				Case enuPeriodicity.enuYearly
					MaxTBOSize = 40
				Case Else
					MaxTBOSize = 10000
			End Select
		End If
	End Function
	
	Public Function IsIntradayPeriodicity(ByVal nPeriodicity As enuPeriodicity) As Boolean
		IsIntradayPeriodicity = PelviLix.CPeriod.IsIntradayPeriodicity(nPeriodicity)
	End Function
	
	''' <summary>
	''' While gbFixedMarketDate is set, every caller sees the same frozen gdMarketDate.
	''' </summary>
	Public Function MyNow() As Date
		If gbFixedMarketDate Then
			MyNow = gdMarketDate
		Else
			MyNow = VB.Now
		End If
	End Function
	
	Public Enum enuOSVersion
		enuWinNT351
		enuWinNT40
		enuWin2000
		enuWinXP
		enuWinServer2003
		enuWinNTx
		enuWinVista
		enuWin95
		enuWin98
		enuWinMe
		enuWin9x
		enuWin32s
		enuError
	End Enum
	''' <summary>
	''' Every 6.x version maps to enuWinVista, and a major version of 7 or more maps to enuWinNTx. A
	''' platform not listed here leaves enuError.
	''' </summary>
	Public Function GetOSVersion() As modTradePeriodUtils.enuOSVersion
		Dim eResult As enuOSVersion
		eResult = enuOSVersion.enuError
		
		Select Case System.Environment.OSVersion.Platform
			Case PlatformID.Win32NT
				Select Case System.Environment.OSVersion.Version.Major
					Case 3
						eResult = enuOSVersion.enuWinNT351
					Case 4
						eResult = enuOSVersion.enuWinNT40
					Case 5
						Select Case System.Environment.OSVersion.Version.Minor
							Case 0
								eResult = enuOSVersion.enuWin2000
							Case 1
								eResult = enuOSVersion.enuWinXP
							Case 2
								eResult = enuOSVersion.enuWinServer2003
							Case Else
								eResult = enuOSVersion.enuWinNTx
						End Select
					Case 6
						eResult = enuOSVersion.enuWinVista
					Case Else
						eResult = enuOSVersion.enuWinNTx
				End Select
			Case PlatformID.Win32Windows
				' Major 4 or less with minor 0 covers the 4.0 release.
				If System.Environment.OSVersion.Version.Major <= 4 And System.Environment.OSVersion.Version.Minor <= 0 Then
					eResult = enuOSVersion.enuWin95
				ElseIf System.Environment.OSVersion.Version.Major = 4 And System.Environment.OSVersion.Version.Minor = 10 Then 
					eResult = enuOSVersion.enuWin98
				ElseIf System.Environment.OSVersion.Version.Major = 4 And System.Environment.OSVersion.Version.Minor >= 90 Or System.Environment.OSVersion.Version.Major > 4 Then 
					eResult = enuOSVersion.enuWinMe
				Else
					eResult = enuOSVersion.enuWin9x
				End If
			Case PlatformID.Win32S
				eResult = enuOSVersion.enuWin32s
		End Select
		GetOSVersion = eResult
	End Function
End Module
