' Maps the file database's file types to extensions and folders, builds and parses file names that
' start with an eight-digit year-month-day stamp, and scans those folders for matching files and
' their latest dates. Path helpers such as GetQuotesPath and GetFundamentalsPath pick a folder,
' and scanners such as GetDirectoryFileInfo collect TypeFileInfo entries into an array and counter
' owned by the caller, which successive calls extend. A file's date comes either from its name
' prefix through FileToDate or from its last write time. It also reads history-file headers,
' copies history files, and appends corporate-action records through a temporary file.
Imports System.IO

Imports CallaRo
Imports PelviLix
Imports VeltaDor

Imports PrilaVik.modPrilaVikStorage

Partial Public Class CFileDatabase
	Inherits COmniDatabase

	''' <summary>
	''' Each extension is appended to the eight-digit date stem by the DateTo helpers, and the
	''' scanners match it case-insensitively; GetFileExt maps each enuFileType to one of these.
	''' </summary>
	Public Const QUOTES_EXT As String = ".quo"
	Public Const CORRECTIONS_EXT As String = ".cor"
	Public Const CACHE_CORRECTIONS_EXT As String = ".ccr"
	Public Const SPLITS_EXT As String = ".spl"
	Public Const DIVIDENDS_EXT As String = ".div"

	Public Const SYMUPD_EXT As String = ".ca"
	Public Const SYMUPDV2_EXT As String = ".ca2"
	Public Const FUNCRITERIA_EXT As String = ".fcr"
	Public Const FUNINDGROUP_EXT As String = ".fgp"
	Public Const FUNLISTCAT_EXT As String = ".fct"
	Public Const FUNLISTS_EXT As String = ".fls"
	Public Const DBUPGRADE_EXT As String = ".dbu"
	Public Const SQLCMD_EXT As String = ".sql"
	Public Const FILECMD_EXT As String = ".fcm"
	Public Const GROUPTRADER_EXT As String = ".grp"
	Public Const SUBSCRIPTIONS_EXT As String = ".ps"
	Public Const GENERIC_UPDATE_EXT As String = ".upd"

	Public Const FUNDAMENTALS_HISTORY_EXT As String = ".fis"

	Public Function GetFundamentalFileInfo(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal bModifiedDate As Boolean, ByRef atFileInfo() As TypeFileInfo, ByRef nNumFiles As Integer) As Boolean
		Return GetFileInfoInternal(GetFundamentalsPath(sCountry, nSymbolType), nFileType, sCountry, nSymbolType, dStartDate, bModifiedDate, atFileInfo, nNumFiles)
	End Function

	''' <summary>
	''' When bInitialUpdate is set, the scan goes to an InitialUpdate subfolder of the subscription
	''' folder instead of the folder itself.
	''' </summary>
	Public Function GetSubscriptionFileInfo(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sSubscription As String, ByVal bInitialUpdate As Boolean, ByVal dStartDate As Date, ByVal bModifiedDate As Boolean, ByRef atFileInfo() As TypeFileInfo, ByRef nNumFiles As Integer) As Boolean
		Dim sPath As String = GetSubscriptionsPath(sCountry, nSymbolType, sSubscription)
		If bInitialUpdate Then
			sPath &= "\InitialUpdate\"
		End If
		Return GetFileInfoInternal(sPath, nFileType, sCountry, nSymbolType, dStartDate, bModifiedDate, atFileInfo, nNumFiles)
	End Function

	Public Function GetFileInfo(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal bModifiedDate As Boolean, ByRef atFileInfo() As TypeFileInfo, ByRef nNumFiles As Integer) As Boolean
		Return GetFileInfoInternal(GetQuotesPath(sCountry, nSymbolType), nFileType, sCountry, nSymbolType, dStartDate, bModifiedDate, atFileInfo, nNumFiles)
	End Function

	Public Function GetSpecialDownloadsFileInfo(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sProtocolVersion As String, ByVal sProductName As String, ByVal sProductVersion As String, ByVal dStartDate As Date, ByVal bModifiedDate As Boolean, ByRef atFileInfo() As TypeFileInfo, ByRef nNumFiles As Integer) As Boolean
		' The counter is reset only here, so each of the four GetDirectoryFileInfo calls appends
		' to what the earlier ones found; the result is True if any folder yielded a file.
		nNumFiles = 0
		Dim sPath As String = GetSpecialDownloadsPath(sCountry, nSymbolType)
		GetDirectoryFileInfo(sPath, ".ZIP", dStartDate, bModifiedDate, atFileInfo, nNumFiles)
		sPath = GetSpecialDownloadsPathForProtocol(sCountry, nSymbolType, sProtocolVersion)
		GetDirectoryFileInfo(sPath, ".ZIP", dStartDate, bModifiedDate, atFileInfo, nNumFiles)
		sPath = GetSpecialDownloadsPathForProduct(sCountry, nSymbolType, sProductName, "")
		GetDirectoryFileInfo(sPath, ".ZIP", dStartDate, bModifiedDate, atFileInfo, nNumFiles)
		sPath = GetSpecialDownloadsPathForProduct(sCountry, nSymbolType, sProductName, sProductVersion)
		GetDirectoryFileInfo(sPath, ".ZIP", dStartDate, bModifiedDate, atFileInfo, nNumFiles)
		Return (nNumFiles > 0)
	End Function

	''' <summary>
	''' Appends to atFileInfo starting at index nNumFiles, so the caller must pass a counter
	''' consistent with the array. A missing folder or one with no matching files returns False with
	''' both arguments untouched.
	''' </summary>
	Public Function GetDirectoryFileInfo(ByVal sPath As String, ByVal sExt As String, ByVal dStartDate As Date, ByVal bModifiedDate As Boolean, ByRef atFileInfo() As TypeFileInfo, ByRef nNumFiles As Integer) As Boolean
		Dim dFileDate As Date = Nothing
		Dim oPath As New DirectoryInfo(sPath)
		If Not oPath.Exists Then Return False
		Dim aoFiles() As FileInfo = oPath.GetFiles("*" & sExt)
		If aoFiles.Length = 0 Then Return False
		' Grows the array by the number of candidates first, then trims it to the real count after
		' filtering.
		ReDim Preserve atFileInfo(nNumFiles + aoFiles.Length - 1)

		Dim nInd As Integer
		For nInd = 0 To aoFiles.Length - 1
			' A three-letter mask in GetFiles can also return files whose extension only begins
			' with those letters, so the exact extension is checked again here.
			If String.Compare(aoFiles(nInd).Extension, sExt, True) = 0 Then
				If bModifiedDate Then dFileDate = aoFiles(nInd).LastWriteTime Else dFileDate = FileToDate(aoFiles(nInd).Name)
				' A Nothing date means FileToDate rejected the name. Only files that CompareDates
				' ranks after dStartDate are kept.
				If dFileDate <> Nothing AndAlso CompareDates(dFileDate, dStartDate) > 0 Then
					atFileInfo(nNumFiles).sFileName = aoFiles(nInd).FullName
					atFileInfo(nNumFiles).dFileDate = dFileDate
					atFileInfo(nNumFiles).nFileSize = aoFiles(nInd).Length
					atFileInfo(nNumFiles).dLastUpdated = aoFiles(nInd).LastWriteTime
					nNumFiles += 1
				End If
			End If
		Next
		ReDim Preserve atFileInfo(nNumFiles - 1)
		' Sorts the whole accumulated array, including entries from earlier calls, using the
		' element type's own comparison.
		Array.Sort(atFileInfo)
		Return (nNumFiles > 0)
	End Function

	''' <summary>
	''' Always uses the "US" country and returns the latest quote write time across every type in
	''' manAllTypes, or Nothing when no quote files exist.
	''' </summary>
	Public Function GetQuoteUpdateTime() As Date
		Dim dUpdate As Date = Nothing
		Dim dTemp As Date
		For nInd As Integer = 0 To manAllTypes.Length - 1
			dTemp = GetQuoteUpdateTime("US", manAllTypes(nInd))
			If dTemp > dUpdate Then dUpdate = dTemp
		Next
		Return dUpdate
	End Function

	''' <summary>
	''' Uses last write times rather than name dates, so a rewritten older quote file still counts
	''' as recent.
	''' </summary>
	Public Function GetQuoteUpdateTime(ByVal sCountry As String, ByVal nType As enuSymbolType) As Date
		Dim sPath As String = GetQuotesPath(sCountry, nType)
		Dim oPath As New DirectoryInfo(sPath)
		Dim dFileDate As Date = Nothing
		If Not oPath.Exists Then Return Nothing
		Dim aoFiles() As FileInfo = oPath.GetFiles("*.quo")
		For nInd As Integer = 0 To aoFiles.Length - 1
			If String.Compare(aoFiles(nInd).Extension, QUOTES_EXT, True) = 0 Then
				If aoFiles(nInd).LastWriteTime > dFileDate Then dFileDate = aoFiles(nInd).LastWriteTime
			End If
		Next
		Return dFileDate
	End Function

	''' <summary>
	''' Unlike GetQuoteUpdateTime, this returns the newest date parsed from the file names. It reads
	''' ".cor" files when bCorrections is set and ".quo" files otherwise; names without a date
	''' prefix are skipped.
	''' </summary>
	Public Function GetLastQuotesDate(ByVal bCorrections As Boolean, ByVal sCountry As String, ByVal nType As enuSymbolType) As Date
		Dim sPath As String = GetQuotesPath(sCountry, nType)
		Dim oPath As New DirectoryInfo(sPath)
		Dim dFileDate As Date = Nothing
		Dim dCurDate As Date
		If Not oPath.Exists Then Return Nothing
		Dim sExt As String = IIf(bCorrections, CORRECTIONS_EXT, QUOTES_EXT)
		Dim aoFiles() As FileInfo = oPath.GetFiles("*" & sExt)
		For nInd As Integer = 0 To aoFiles.Length - 1
			If String.Compare(aoFiles(nInd).Extension, sExt, True) = 0 Then
				dCurDate = FileToDate(aoFiles(nInd).Name)
				If dCurDate <> Nothing And dCurDate > dFileDate Then
					dFileDate = dCurDate
				End If
			End If
		Next
		Return dFileDate
	End Function

	Public Function GetLastUpdateTime(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal bFundamentals As Boolean, ByVal sProtocolVersion As String, ByVal sProductName As String, ByVal sProductVersion As String) As Date
		' The array has eleven slots but only five or six are filled; nNumCfgDirs bounds the loop
		' so the empty slots are never read.
		Dim asDirs(10) As String
		asDirs(0) = GetQuotesPath(sCountry, nType)
		asDirs(1) = GetSpecialDownloadsPath(sCountry, nType)
		asDirs(2) = GetSpecialDownloadsPathForProtocol(sCountry, nType, sProtocolVersion)
		asDirs(3) = GetSpecialDownloadsPathForProduct(sCountry, nType, sProductName, "")
		asDirs(4) = GetSpecialDownloadsPathForProduct(sCountry, nType, sProductName, sProductVersion)
		Dim nNumCfgDirs As Integer = 5
		If bFundamentals Then
			asDirs(nNumCfgDirs) = GetFundamentalsPath(sCountry, nType)
			nNumCfgDirs += 1
		End If
		Dim dRet As Date = Nothing
		Dim dTemp As Date
		For nInd As Integer = 0 To nNumCfgDirs - 1
			' The "*.*" mask contains a wildcard, so GetDirectoryLastUpdateTime accepts every file
			' in each folder.
			dTemp = GetDirectoryLastUpdateTime(asDirs(nInd), "*.*")
			If dTemp > dRet Then dRet = dTemp
		Next
		Return dRet
	End Function

	''' <summary>
	''' Checks only the quotes folder and only files with the extension GetFileExt gives for
	''' nFileType.
	''' </summary>
	Public Function GetLastUpdateTime(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal nFileType As enuFileType) As Date
		Dim dRet As Date
		Dim dTemp As Date
		Dim asDirs(10) As String
		asDirs(0) = GetQuotesPath(sCountry, nType)
		Dim nNumCfgDirs As Integer = 1
		dRet = Nothing
		For nInd As Integer = 0 To nNumCfgDirs - 1
			dTemp = GetDirectoryLastUpdateTime(asDirs(nInd), "*" & GetFileExt(nFileType))
			If dTemp > dRet Then dRet = dTemp
		Next
		Return dRet
	End Function

	Public Function GetSubscriptionFilesLastUpdated(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSubscription As String, ByVal bInitialUpdate As Boolean) As Date
		Dim sDir As String = GetSubscriptionsPath(sCountry, nType, sSubscription)
		If bInitialUpdate Then sDir &= "\InitialUpdate\"
		Return GetDirectoryLastUpdateTime(sDir, "*.*")
	End Function

	''' <summary>
	''' Returns the latest LastWriteTime among the matched files, or Nothing if the folder is
	''' missing or empty.
	''' </summary>
	Public Function GetDirectoryLastUpdateTime(ByVal sDir As String, ByVal sMask As String) As Date
		Dim dRet As Date = Nothing
		Dim oPath As New DirectoryInfo(sDir)
		If Not oPath.Exists Then
			Return Nothing
		End If
		Dim oFiles() As FileInfo = oPath.GetFiles(sMask)
		For nInd As Integer = 0 To oFiles.Length - 1
			' Masks that contain '*' or '?' accept every file GetFiles returned. A mask without
			' wildcards is also compared against each file's extension.
			If sMask.IndexOfAny("*?".ToCharArray) >= 0 OrElse String.Compare(oFiles(nInd).Extension, sMask, True) = 0 Then
				If oFiles(nInd).LastWriteTime > dRet Then dRet = oFiles(nInd).LastWriteTime
			End If
		Next
		Return dRet
	End Function

	''' <summary>
	''' Reads a yyyyMMdd prefix: characters 0–3 become the year, 4–5 the month and 6–7 the day, so
	''' "20010203.quo" gives year 2001, month 2, day 3. It returns Nothing unless the first eight
	''' characters are all digits. Anything after them, such as the extension, is ignored.
	''' </summary>
	Public Shared Function FileToDate(ByVal sFile As String) As Date
		Dim nYear As Integer
		Dim nMonth As Integer
		Dim nDay As Integer

		' The first character is tested before the length, so a name such as "ABC" is rejected
		' without the length check.
		If Not Char.IsDigit(sFile.Chars(0)) Then
			Return Nothing
		End If
		If sFile.Length < 8 Then
			Return Nothing
		End If
		For nInd As Integer = 1 To 7
			If Not Char.IsDigit(sFile.Chars(nInd)) Then Return Nothing
		Next
		nYear = Integer.Parse(sFile.Substring(0, 4))
		nMonth = Integer.Parse(sFile.Substring(4, 2))
		nDay = Integer.Parse(sFile.Substring(6, 2))

		' Digits that form an impossible month or day make the Date constructor throw rather than
		' return Nothing.
		Return New Date(nYear, nMonth, nDay)
	End Function

	''' <summary>
	''' Each DateTo helper produces the eight-digit stem that FileToDate parses back, zero-padded so
	''' the names sort in date order.
	''' </summary>
	Public Shared Function DateToQuoteFile(ByVal dDate As Date) As String
		Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & QUOTES_EXT
	End Function

	Public Shared Function DateToSplitsFile(ByVal dDate As Date) As String
		Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & SPLITS_EXT
	End Function

	Public Shared Function DateToFundamentalFile(ByVal dDate As Date) As String
		Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & FUNDAMENTAL_EXT
	End Function

	Public Shared Function DateToFunCriteriaFile(ByVal dDate As Date) As String
		Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & FUNCRITERIA_EXT
	End Function

	Public Shared Function DateToFundamentalListFile(ByVal dDate As Date) As String
		Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & FUNLISTS_EXT
	End Function

	Public Shared Function DateToFile(ByVal dDate As Date) As String
		Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00")
	End Function

	Public Shared Function DateToFileName(ByVal dDate As Date, ByVal nFileType As enuFileType) As String
		Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & GetFileExt(nFileType)
	End Function

	''' <summary>
	''' Produces "&lt;stem&gt;.&lt;subscription&gt;.ps", for example "20010203.Gold.ps" for the
	''' subscription "Gold".
	''' </summary>
	Public Shared Function DateToSubscriptionsFile(ByVal dDate As Date, ByVal sSubscription As String) As String
		Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & "." & sSubscription & SUBSCRIPTIONS_EXT
	End Function

	Public Shared Function DateToGenericUpdateFile(ByVal dDate As Date, ByVal sName As String, ByVal sItem As String) As String
		' An empty sItem gives "<stem>.<name>.upd". Otherwise the item follows the name after a
		' space, as in "<stem>.<name> <item>.upd".
		Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & "." & sName & IIf(sItem <> String.Empty, " " & sItem, "") & GENERIC_UPDATE_EXT
	End Function

	''' <summary>
	''' Gives the text form of a subscription type; any value other than the three handled ones
	''' throws CPriviNix with an invalid-argument code.
	''' </summary>
	Public Shared Function SubscriptionsTypeToString(nSubscriptionType As enuSubscriptionType) As String
		Select Case nSubscriptionType
			Case enuSubscriptionType.enuNone
				Return "NONE"
			Case enuSubscriptionType.enuSqueezeTrigger
				Return "SqueezeTrigger"
			Case enuSubscriptionType.enuPatternScans
				Return "PatternScans"
			Case Else
				Throw New CPriviNix(enuGardaRix.enuInvalidArgument, "Invalid Subscription Type.")
		End Select
	End Function

	Public Shared Function SubscriptionsTermToString(nTerm As enuSubscriptionTerm) As String
		Select Case nTerm
			Case enuSubscriptionTerm.enuNone
				Return "NONE"
			Case enuSubscriptionTerm.enuAll
				Return "ALL"
			Case enuSubscriptionTerm.enuLongTerm
				Return "LONG"
			Case enuSubscriptionTerm.enuShortTerm
				Return "SHORT"
			Case Else
				Throw New CPriviNix(enuGardaRix.enuInvalidArgument, "Invalid  Subscription Term.")
		End Select
	End Function

	''' <summary>
	''' Writes month/day/year with zero padding. A time of " HH:mm:ss" in 24-hour form is added only
	''' when the time part is not exactly midnight.
	''' </summary>
	Public Shared Function DateFormatToUS(ByVal dDate As Date) As String
		Dim sRet As String = Format(Month(dDate), "00") & "/" & Format(dDate.Day, "00") & "/" & Format(dDate.Year, "0000")
		If dDate.TimeOfDay.Ticks <> 0 Then
			sRet &= " " & Format(dDate.Hour, "00") & ":" & Format(dDate.Minute, "00") & ":" & Format(dDate.Second, "00")
		End If
		Return sRet
	End Function

	''' <summary>
	''' This is the inverse of the extension choice in DateToFileName; a file type with no case here
	''' throws CPriviNix.
	''' </summary>
	Public Shared Function GetFileExt(ByVal nFileType As enuFileType) As String
		Select Case nFileType
			Case enuFileType.enuQuote
				Return QUOTES_EXT
			Case enuFileType.enuCorrections
				Return CORRECTIONS_EXT
			Case enuFileType.enuCacheCorrections
				Return CACHE_CORRECTIONS_EXT
			Case enuFileType.enuSplits
				Return SPLITS_EXT
			Case enuFileType.enuDividends
				Return DIVIDENDS_EXT
			Case enuFileType.enuHistory
				Return HISTORY_EXT
			Case enuFileType.enuSymbolInfo
				Return SYMUPD_EXT
			Case enuFileType.enuSymbolInfoV2
				Return SYMUPDV2_EXT
			Case enuFileType.enuFundamental
				Return FUNDAMENTAL_EXT
			Case enuFileType.enuFunCriteria
				Return FUNCRITERIA_EXT
			Case enuFileType.enuFunIndustryGroup
				Return FUNINDGROUP_EXT
			Case enuFileType.enuFunLists
				Return FUNLISTS_EXT
			Case enuFileType.enuFunFolders
				Return FUNLISTCAT_EXT
			Case enuFileType.enuDatabaseUpdate
				Return DBUPGRADE_EXT
			Case enuFileType.enuSQLCommands
				Return SQLCMD_EXT
			Case enuFileType.enuFileCommands
				Return FILECMD_EXT
			Case enuFileType.enuGroupTrader
				Return GROUPTRADER_EXT
			Case enuFileType.enuSubscriptions
				Return SUBSCRIPTIONS_EXT
			Case enuFileType.enuGenericUpdate
				Return GENERIC_UPDATE_EXT
			Case enuFileType.enuFundamentalsHistory
				Return FUNDAMENTALS_HISTORY_EXT
			Case Else
				Throw New CPriviNix(enuGardaRix.enuInvalidArgument, "Invalid file type.")
		End Select
	End Function

	''' <summary>
	''' Appends one record by copying the current file to a "TMP" sibling, appending to that copy,
	''' then swapping it in. Readers therefore never see a partially written original.
	''' </summary>
	Public Overloads Sub SaveCorporateActionsRecord(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal oRow As DataRow, ByVal sExceptColumns As String)
		Dim sDir As String = GetQuotesPath(sCountry, nType)
		If Not DirectoryExists(sDir) Then
			' The quotes folder is created on demand so the first record for a country and type
			' can be written.
			MkDir(sDir)
		End If

		Dim sFile As String = GetCorporateActionsFileName(sCountry, nType, dDate)
		Dim sTempFile As String = sFile & "TMP"
		If File.Exists(sFile) Then
			File.Copy(sFile, sTempFile)
		End If
		' The writer opens in append mode, so the new record follows the content copied from the
		' existing file.
		Dim oWriter As New StreamWriter(sTempFile, True)
		Try
			SaveCorporateActionsRecord(oWriter, oRow, sExceptColumns)
			' The original is locked before it is deleted, and the writer is closed before the
			' rename so the temporary file is no longer held open.
			LockFile(sFile, FileShare.None, LOCK_TIMEOUT)
			File.Delete(sFile)
			oWriter.Close()
			RenameFile(sTempFile, sFile, 3)
		Finally
			oWriter.Close()
			' The temporary file is removed only when both files still exist, which means the
			' rename did not take place; the lock is released in every case.
			If File.Exists(sTempFile) AndAlso File.Exists(sFile) Then
				File.Delete(sTempFile)
			End If
			UnlockFile(sFile)
		End Try
	End Sub

	''' <summary>
	''' Fills tInfo from the history file's header and first and last bars without reading the bars
	''' in between. It returns False only when the file does not exist.
	''' </summary>
	Private Function GetSymbolInfoFromFileInternal(ByVal sFile As String, ByVal nSymbolType As enuSymbolType, ByRef tInfo As TypeHistoryInfo) As Boolean
		If Not FileExists(sFile) Then Return False

		Dim oStream As Stream = New FileStream(sFile, FileMode.Open, FileAccess.Read)
		Dim oReader As New BinaryReader(oStream, System.Text.Encoding.ASCII)
		Try
			Dim tHeader As New TypeHistHeader
			tHeader.FromBinary(oReader)
			' Versions above 2 are rejected as corrupt before any symbol data is used.
			If tHeader.nVersion > 2 Then
				Throw New ApplicationException(sFile & ": Invalid file version (" & tHeader.nVersion & "). Possible corrupted file.")
			End If
			tInfo.tSymbol = tHeader.tSymbol
			tInfo.tSymbol.nType = nSymbolType
			' The stored type is overridden from the symbol text. A leading "$" marks an index,
			' and "ZG" or "MG" followed by a digit, as in "ZG5", marks a future.
			If tInfo.tSymbol.sSymbol.Chars(0) = "$"c Then
				tInfo.tSymbol.nType = enuSymbolType.nstIndex
			Else
				If tInfo.tSymbol.sSymbol.Length > 2 Then
					If tInfo.tSymbol.sSymbol.Substring(0, 2).ToUpper = "ZG" OrElse tInfo.tSymbol.sSymbol.Substring(0, 2).ToUpper = "MG" Then
						If Char.IsDigit(tInfo.tSymbol.sSymbol.Chars(2)) Then
							tInfo.tSymbol.nType = enuSymbolType.nstFut
						End If
					End If
				End If
			End If
			tInfo.sFile = sFile
			' The bar count is the data length after the header divided by the bar size for the
			' header's price type. For example, 1,000 data bytes with 40-byte bars give 25 bars.
			tInfo.nNumBars = (oStream.Length - tHeader.nSize) / TypeBar.Size(tHeader.nPriceType)
			If tInfo.nNumBars = 0 Then
				' An empty history gets the same fixed tick value for both the start and end date,
				' the same value ParseHistoryUpdateFile uses when a name has no date.
				tInfo.dStartDate = New Date(599266080000000000)
				tInfo.dEndDate = New Date(599266080000000000)
			Else
				Dim tBar As New TypeBar
				' The reader sits just past the header, so this reads the first bar. The later
				' seeks count back from the end to reach the last bar and the one before it.
				tBar.FromBinary(oReader, tHeader.nPriceType)
				tInfo.dStartDate = tBar.dDate
				oReader.BaseStream.Seek(-TypeBar.Size(tHeader.nPriceType), SeekOrigin.End)
				tBar.FromBinary(oReader, tHeader.nPriceType)
				tInfo.dEndDate = tBar.dDate
				tInfo.tLastBar = tBar.tQuote
				' The previous close needs a second-to-last bar, so a single-bar history reports
				' 0.
				If tInfo.nNumBars > 1 Then
					oReader.BaseStream.Seek(-2 * TypeBar.Size(tHeader.nPriceType), SeekOrigin.End)
					tBar.FromBinary(oReader, tHeader.nPriceType)
					tInfo.fPrevClose = tBar.tQuote.fClose
				Else
					tInfo.fPrevClose = 0
				End If
			End If
		Finally
			oReader.Close()
		End Try

		Return True
	End Function

	''' <summary>
	''' Mirrors every history file under sDstDbDir, keeping its path relative to msRootPath, and
	''' returns how many files were copied. Existing destination files are overwritten.
	''' </summary>
	Public Function CopyHistory(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sDstDbDir As String) As Integer
		If sDstDbDir(sDstDbDir.Length - 1) <> "\" Then sDstDbDir &= "\"

		Dim asFiles() As String
		Dim nNumFiles As Integer
		GetHistoryFiles(sCountry, nType, asFiles, nNumFiles)
		For nInd As Integer = 0 To nNumFiles - 1
			Dim oFile As New FileInfo(asFiles(nInd))
			' Strips the root path plus one separator character to get the subfolder part that is
			' rebuilt under the destination.
			Dim sMidDir As String = oFile.DirectoryName.Substring(msRootPath.Length + 1)
			Dim sDir As String = sDstDbDir & sMidDir
			If Not DirectoryExists(sDir) Then MkDir(sDir)
			Dim sDstFile As String = sDir & "\" & oFile.Name
			oFile.CopyTo(sDstFile, True)
		Next
		Return nNumFiles
	End Function

	Public Sub CopyHistory(ByVal tSrcSym As TypeSymbol, ByVal tDstSym As TypeSymbol)
		If HistoryExists(tSrcSym) Then
			Dim sFile1 As String = GetHistoryFileName(tSrcSym)
			Dim sFile2 As String = GetHistoryFileName(tDstSym)
			' File.Copy without overwrite throws if the target exists, so any old destination file
			' is deleted first.
			If File.Exists(sFile2) Then
				File.Delete(sFile2)
			End If
			File.Copy(sFile1, sFile2)
		End If
	End Sub

	Public Sub CopyHistoryUpdateFile(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sHistFile As String)
		Dim sHistoryFile As String = sHistFile

		Dim sFile As String
		Dim sSymbol As String
		Dim dDate As Date = Nothing
		' Only the symbol taken from the file name is used; the parsed date is discarded. The file
		' then overwrites the symbol's history file for the given country and type.
		ParseHistoryUpdateFile(sHistoryFile, dDate, sSymbol)
		Dim tSym As New TypeSymbol(sSymbol, sCountry, "", nType)
		sFile = GetHistoryFileName(tSym)

		File.Copy(sHistFile, sFile, True)
	End Sub

	''' <summary>
	''' Splits the file name on dots and drops the last part as the extension. "ABC.his" gives the
	''' symbol "ABC" with the fixed default date. With three or more parts, a first part such as
	''' "20010203" is read as the date and the middle parts form the symbol, so "20010203.BRK.A.his"
	''' gives "BRK.A". Otherwise every part but the last joins the symbol, so "BRK.A.his" gives
	''' "BRK.A".
	''' </summary>
	Public Shared Sub ParseHistoryUpdateFile(ByVal sFile As String, ByRef dDate As Date, ByRef sSymbol As String)
		Dim oFile As New FileInfo(sFile)
		Dim sParts() As String = oFile.Name.Split("."c)

		If sParts.Length > 2 Then
			dDate = FileToDate(sParts(0))
			If dDate = Nothing Then
				sSymbol = sParts(0)
				For nInd As Integer = 1 To sParts.Length - 2
					sSymbol &= "." & sParts(nInd)
				Next
			Else
				sSymbol = sParts(1)
				For nInd As Integer = 2 To sParts.Length - 2
					sSymbol &= "." & sParts(nInd)
				Next
			End If
		Else
			dDate = New Date(599266080000000000)
			sSymbol = sParts(0)
		End If
	End Sub

	Public Shared Sub ParseHistoryUpdateFileFutures(ByVal sFile As String, ByRef dDate As Date, ByRef sSymbol As String)
		Dim oFile As New FileInfo(sFile)
		Dim sFileName As String = Path.GetFileNameWithoutExtension(sFile)
		' A name without its extension that contains ".." after its first character is taken whole
		' as the symbol, and the dotted split is skipped.
		If sFileName.IndexOf("..") > 0 Then
			dDate = New Date(599266080000000000)
			sSymbol = sFileName
		Else
			Call ParseHistoryUpdateFile(sFile, dDate, sSymbol)
		End If
	End Sub

	Public Sub GetHistoryFiles(ByVal sCountry As String, ByVal nType As enuSymbolType, ByRef asFiles() As String, ByRef nNumFiles As Integer)
		GetHistoryFiles(sCountry, SymbolTypeToPath(nType), asFiles, nNumFiles)
	End Sub

	''' <summary>
	''' Collects "*.his" files from each direct subfolder of the country's History folder for sList.
	''' Files lying directly in that folder are not collected. A missing folder leaves asFiles
	''' unchanged with a count of 0.
	''' </summary>
	Public Sub GetHistoryFiles(ByVal sCountry As String, ByVal sList As String, ByRef asFiles() As String, ByRef nNumFiles As Integer)
		nNumFiles = 0
		Dim sDir As String = msRootPath & sCountry & "\History\" & sList
		Dim oDir As New DirectoryInfo(sDir)
		If oDir.Exists Then
			For Each oSubDir As DirectoryInfo In oDir.GetDirectories()
				Dim aoFiles() As FileInfo = oSubDir.GetFiles("*.his")
				ReDim Preserve asFiles(nNumFiles + aoFiles.Length - 1)
				Dim nInd As Integer
				For nInd = 0 To aoFiles.Length - 1
					asFiles(nNumFiles) = aoFiles(nInd).FullName
					nNumFiles += 1
				Next
			Next
			' When no subfolders exist, asFiles can still be Nothing here, and the trim turns it
			' into an empty array.
			If asFiles Is Nothing OrElse asFiles.Length <> nNumFiles Then
				ReDim Preserve asFiles(nNumFiles - 1)
			End If
		End If
	End Sub

	''' <summary>
	''' Several file types share a folder: corrections, symbol info and command files live in the
	''' quotes folder, dividends go with splits, and group-trader files go with fundamentals. Types
	''' with no case here throw ApplicationException.
	''' </summary>
	Public Function GetPath(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal nFileType As enuFileType, ByVal sSymbol As String) As String
		Dim sPath As String
		Select Case nFileType
			Case enuFileType.enuQuote
				sPath = GetQuotesPath(sCountry, nType)
			Case enuFileType.enuCorrections
				sPath = GetCorrectionsPath(sCountry, nType)
			Case enuFileType.enuCacheCorrections
				sPath = GetCorrectionsPath(sCountry, nType)
			Case enuFileType.enuSplits, enuFileType.enuDividends
				sPath = GetSplitsPath(sCountry, nType)
			Case enuFileType.enuSymbolInfo
				sPath = GetQuotesPath(sCountry, nType)
			Case enuFileType.enuSymbolInfoV2
				sPath = GetQuotesPath(sCountry, nType)
			Case enuFileType.enuSQLCommands
				sPath = GetQuotesPath(sCountry, nType)
			Case enuFileType.enuFileCommands
				sPath = GetQuotesPath(sCountry, nType)
			Case enuFileType.enuFundamental
				sPath = GetFundamentalsPath(sCountry, nType)
			Case enuFileType.enuGroupTrader
				sPath = GetFundamentalsPath(sCountry, nType)
			Case enuFileType.enuSubscriptions
				sPath = GetSubscriptionsPath(sCountry, nType, "")
			Case enuFileType.enuHistory
				Dim tSym As New TypeSymbol(sSymbol, sCountry, "", nType)
				sPath = GetHistoryPath(tSym)
			Case enuFileType.enuFundamentalsHistory
				' The symbol is built but not used; fundamentals history resolves to the shared
				' fundamentals folder.
				Dim tSym As New TypeSymbol(sSymbol, sCountry, "", nType)
				sPath = GetFundamentalsPath(sCountry, nType)
			Case Else
				Throw New ApplicationException("Invalid file type: " & nFileType)
		End Select
		Return sPath
	End Function

	Public Function GetQuotesPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
		Return GetQuotesPath(msRootPath, sCountry, nType)
	End Function

	Public Shared Function GetQuotesPath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
		' Builds "<root>\<country>\Quotes\<type folder>", so each symbol type has its own quotes
		' subfolder.
		Return sRootPath & "\" & sCountry & "\Quotes\" & SymbolTypeToPath(nType)
	End Function

	Public Function GetFundamentalsPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
		Return GetFundamentalsPath(msRootPath, sCountry, nType)
	End Function
	Public Shared Function GetFundamentalsPath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
		' The symbol type does not affect the result, so every type shares one fundamentals
		' folder, whose path ends with a separator.
		Return sRootPath & "\" & sCountry & "\Fundamentals\"
	End Function

	''' <summary>
	''' Corrections live beside quotes, which is why GetLastQuotesDate can scan one folder for
	''' either extension.
	''' </summary>
	Public Function GetCorrectionsPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
		Return GetQuotesPath(sCountry, nType)
	End Function

	Public Shared Function GetCorrectionsPath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
		Return GetQuotesPath(sRootPath, sCountry, nType)
	End Function

End Class
