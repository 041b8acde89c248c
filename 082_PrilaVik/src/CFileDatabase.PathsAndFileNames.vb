' Builds every folder and file name of the file database as root\country\<category>\<symbol-type
' folder>, where the category is History, Quotes, SpecialDownloads, Subscriptions or the
' fundamentals folder. Most names have a shared overload that takes the root explicitly and an
' instance overload that passes msRootPath, so both give the same path for the same root. Symbols
' become file-safe names through SymbolToFile and SymbolToPath, and MakeReadableFileName reverses
' the brace encoding. The bar-position helpers read binary history files whose bars are sorted by
' date, scanning back from the end. They open files with OpenFile and must release them with
' CloseFile, using the same locking flag, so that any lock taken is dropped.
Option Strict Off
Option Explicit On

Imports CallaRo

Partial Public Class CFileDatabase
	Inherits COmniDatabase

    'subscriptions
    Public Const INFO_EXT As String = ".inf"

    'fundamentals history

    Public Const INVALID_FILE_CHARS As String = "\/:*?""<>|"

    'the absolute path to the root folder
    'flag indicating the use of file locking

	'additional symbol types as obtained from all brokers

	'additional symbol databases for the brokers


    Public Function GetDBUpgradePath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        ' Only supplies msRootPath to the shared overload; the same holds for the other
        ' instance/shared pairs below.
        Return GetDBUpgradePath(msRootPath, sCountry, nType)
    End Function
    Public Shared Function GetDBUpgradePath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        ' The upgrade folder is the fundamentals folder itself, so upgrade files and fundamentals
        ' files share one directory and differ only by extension.
        Return GetFundamentalsPath(sRootPath, sCountry, nType)
    End Function

    Public Function GetHistoryPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        ' No trailing backslash is added, so callers must append "\" before a file or bucket name.
        Return msRootPath & "\" & sCountry & "\History\" & SymbolTypeToPath(nType)
    End Function
    Public Shared Function GetHistoryPath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return sRootPath & "\" & sCountry & "\History\" & SymbolTypeToPath(nType)
    End Function

    ''' <summary>
    ''' Adds a one-character bucket folder chosen by SymbolToPath. For symbol type 6 only the part
    ''' after a prefix picks the bucket; for other types the whole symbol does.
    ''' </summary>
    Public Function GetHistoryPath(ByVal tSymbol As TypeSymbol) As String
        Dim sSymbolFile As String = tSymbol.sSymbol

        If tSymbol.nType = 6 Then
            Dim nPos As Integer
            ' A raw colon is searched first; the encoded form "{58}" that SymbolToFile writes for
            ' a colon is tried only when no raw colon is present.
            nPos = tSymbol.sSymbol.IndexOf(":")
            If nPos >= 0 Then
                ' Keeps everything after the first colon, e.g. "XX:ABC" gives "ABC", so the bucket
                ' is "A" rather than "X".
                sSymbolFile = sSymbolFile.Substring(nPos + 1, sSymbolFile.Length - nPos - 1)
            Else
                nPos = sSymbolFile.IndexOf("{58}")
                If nPos >= 0 Then
                    ' Skips the four characters of the code, e.g. "XX{58}ABC" gives "ABC"; with
                    ' neither form present the whole symbol is used.
                    sSymbolFile = sSymbolFile.Substring(nPos + 4, sSymbolFile.Length - nPos - 4)
                End If
            End If
        End If

        ' Only the bucket uses the stripped name; GetHistoryFileName still builds the file name
        ' from the full symbol, so "XX:ABC" ends up in ...\A\ as "XX{58}ABC" plus HISTORY_EXT.
        Return GetHistoryPath(tSymbol.sCountry, tSymbol.nType) & "\" & SymbolToPath(sSymbolFile)
    End Function

    Public Function GetSplitsPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return GetSplitsPath(msRootPath, sCountry, nType)
    End Function
    Public Shared Function GetSplitsPath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        ' Splits and dividends files for every date sit together in this one Quotes type folder.
        Return sRootPath & "\" & sCountry & "\Quotes\" & SymbolTypeToPath(nType)
    End Function

    Public Function GetSpecialDownloadsPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return msRootPath & "\" & sCountry & "\SpecialDownloads\" & SymbolTypeToPath(nType)
    End Function

    Public Function GetSpecialDownloadsPathForProtocol(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sProtocolVersion As String) As String
        Dim sPath As String = GetSpecialDownloadsPath(sCountry, nType)
        ' An empty protocol version leaves the plain special downloads folder unchanged.
        If sProtocolVersion.Length() <> 0 Then
            sPath = sPath & "\" & sProtocolVersion
        End If

        Return sPath
    End Function

    Public Function GetSpecialDownloadsPathForProduct(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sProductName As String, ByVal sProductVersion As String) As String
        Dim sPath As String = GetSpecialDownloadsPath(sCountry, nType)
        If sProductName.Length() <> 0 Then
            sPath = sPath & "\" & sProductName

            ' A version is appended only beneath a product name; when the name is empty, the
            ' version is ignored.
            If sProductVersion.Length <> 0 Then
                sPath = sPath & "\" & sProductVersion
            End If
        End If

        Return sPath
    End Function

    Public Function GetQuotesFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetQuotesPath(sCountry, nType) & "\" & DateToFile(dDate) & QUOTES_EXT
    End Function

    Public Function GetCorrectionsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal bCacheCorr As Boolean, ByVal dDate As Date) As String
        ' IIf chooses between the two correction extensions, so cached and normal corrections for
        ' one date sit side by side with the same date-based name.
        Return GetQuotesPath(sCountry, nType) & "\" & DateToFile(dDate) & IIf(bCacheCorr, CACHE_CORRECTIONS_EXT, CORRECTIONS_EXT)
    End Function

    Public Function GetHistoryFileName(ByVal tSymbol As TypeSymbol) As String
        ' History and info files share folder and base name (the encoded symbol) and differ only
        ' by extension.
        Return GetHistoryPath(tSymbol) & "\" & SymbolToFile(tSymbol.sSymbol) & HISTORY_EXT
    End Function

    Public Function GetInfoFileName(ByVal tSymbol As TypeSymbol) As String
        Return GetHistoryPath(tSymbol) & "\" & SymbolToFile(tSymbol.sSymbol) & INFO_EXT
    End Function

    Public Function GetHistoryUpdateFileName(ByVal dDate As Date, ByVal tSymbol As TypeSymbol) As String
        ' The date comes first, then a dot and the encoded symbol, e.g. DateToFile(d) & ".A{47}B"
        ' & HISTORY_EXT, so one Quotes folder holds per-symbol updates for many dates.
        Return GetQuotesPath(tSymbol.sCountry, tSymbol.nType) & "\" & DateToFile(dDate) & "." & SymbolToFile(tSymbol.sSymbol) & HISTORY_EXT
    End Function

    Public Shared Function GetCorporateActionsFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetQuotesPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & SYMUPD_EXT
    End Function
    Public Function GetCorporateActionsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetCorporateActionsFileName(msRootPath, sCountry, nType, dDate)
    End Function
    Public Function GetCorporateActionsFileNameV2(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetCorporateActionsFileNameV2(msRootPath, sCountry, nType, dDate)
    End Function
    Public Shared Function GetCorporateActionsFileNameV2(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetQuotesPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & SYMUPDV2_EXT
    End Function

    Public Shared Function GetDBUpgradeFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        ' The fundamentals-folder names below all follow DateToFile(date) plus a type-specific
        ' extension, so one date can have one file of each kind in the same folder.
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & DBUPGRADE_EXT
    End Function
    Public Function GetDBUpgradeFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetDBUpgradeFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetFundamentalCriteriaFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNCRITERIA_EXT
    End Function
    Public Function GetFundamentalCriteriaFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalCriteriaFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Function GetFundamentalFoldersFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalFoldersFileName(msRootPath, sCountry, nType, dDate)
    End Function
    Public Shared Function GetFundamentalFoldersFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNLISTCAT_EXT
    End Function
    Public Function GetFundamentalListsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalListsFileName(msRootPath, sCountry, nType, dDate)
    End Function
    Public Shared Function GetFundamentalListsFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNLISTS_EXT
    End Function

    Public Shared Function GetIndustryGroupFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNINDGROUP_EXT
    End Function
    Public Function GetIndustryGroupFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetIndustryGroupFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetFundamentalsFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNDAMENTAL_EXT
    End Function
    Public Function GetFundamentalsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetFundamentalsHistoryFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNDAMENTALS_HISTORY_EXT
    End Function
    Public Function GetFundamentalsHistoryFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsHistoryFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetGroupTraderFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & GROUPTRADER_EXT
    End Function
    Public Function GetGroupTraderFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetGroupTraderFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetSplitsFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal bArchive As Boolean, ByVal dDate As Date, ByVal bDividends As Boolean) As String
        ' For an archived file ".arc" goes between the date and the extension, e.g. DateToFile(d)
        ' & ".arc" & DIVIDENDS_EXT; bDividends picks dividends over splits.
        Return GetSplitsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & IIf(bArchive, ".arc", "") & IIf(bDividends, DIVIDENDS_EXT, SPLITS_EXT)
    End Function
    Public Function GetSplitsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean) As String
        ' The instance overload takes dDate before bArchive, while the shared one takes bArchive
        ' before dDate, so this call reorders them.
        Return GetSplitsFileName(msRootPath, sCountry, nType, bArchive, dDate, bDividends)
    End Function

    Public Shared Function GetSQLCommandsFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetQuotesPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & SQLCMD_EXT
    End Function
    Public Function GetSQLCommandsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetSQLCommandsFileName(msRootPath, sCountry, nType, dDate)
    End Function

    ''' <summary>
    ''' This uses the same folder as GetSQLCommandsFileName, with an extension of its own.
    ''' </summary>
    Public Shared Function GetFileCommandsFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetQuotesPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FILECMD_EXT
    End Function
    Public Function GetFileCommandsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFileCommandsFileName(msRootPath, sCountry, nType, dDate)
    End Function

    ''' <summary>
    ''' Maps a file type to its naming method. bArchive matters only for splits and dividends; every
    ''' other case ignores it.
    ''' </summary>
    Public Function GetFileName(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean) As String
        Select Case nFileType
            Case enuFileType.enuQuote
                Return GetQuotesFileName(sCountry, nType, dDate)
            Case enuFileType.enuCorrections
                Return GetCorrectionsFileName(sCountry, nType, False, dDate)
            Case enuFileType.enuCacheCorrections
                Return GetCorrectionsFileName(sCountry, nType, True, dDate)
            Case enuFileType.enuSplits
                Return GetSplitsFileName(sCountry, nType, dDate, bArchive, False)
            Case enuFileType.enuDividends
                Return GetSplitsFileName(sCountry, nType, dDate, bArchive, True)
            Case enuFileType.enuSymbolInfo
                Return GetCorporateActionsFileName(sCountry, nType, dDate)
            Case enuFileType.enuSymbolInfoV2
                Return GetCorporateActionsFileNameV2(sCountry, nType, dDate)
            Case enuFileType.enuFundamental
                Return GetFundamentalsFileName(sCountry, nType, dDate)
            Case enuFileType.enuFundamentalsHistory
                Return GetFundamentalsHistoryFileName(sCountry, nType, dDate)
            Case enuFileType.enuSQLCommands
                Return GetSQLCommandsFileName(sCountry, nType, dDate)
            Case enuFileType.enuFileCommands
                Return GetFileCommandsFileName(sCountry, nType, dDate)
            Case enuFileType.enuGroupTrader
                Return GetGroupTraderFileName(sCountry, nType, dDate)
            Case Else
                ' Any file type without a branch here, including ones valid elsewhere, throws with
                ' its numeric value.
                Throw New ApplicationException("Invalid file type: " & CInt(nFileType))
        End Select
    End Function

    ''' <summary>
    ''' Returns the first character that is a letter or digit as the bucket folder name, keeping its
    ''' case. For example, "^DJI" gives "D"; an empty symbol or one with no letter or digit, such as
    ''' "$%", gives "(Other)".
    ''' </summary>
    Public Shared Function SymbolToPath(ByVal sSymbol As String) As String
        Dim nPos As Integer

        For nPos = 0 To sSymbol.Length() - 1
            If Char.IsLetterOrDigit(sSymbol, nPos) AndAlso INVALID_FILE_CHARS.IndexOf(sSymbol.Chars(nPos)) < 0 Then
                Return sSymbol.Chars(nPos)
            End If
        Next

        Return "(Other)"
    End Function

    ''' <summary>
    ''' Encodes a symbol so it can serve as a file name: each character found in INVALID_FILE_CHARS
    ''' becomes "{" plus its character code plus "}", and a result equal to a name in
    ''' masInvalidFileName gets a leading underscore.
    ''' </summary>
    Public Shared Function SymbolToFile(ByVal sSymbol As String) As String
        Dim sResult As String = Nothing, sVariant As String
        Dim nPos As Integer, nTrial As Integer

        For nPos = 0 To sSymbol.Length() - 1
            If INVALID_FILE_CHARS.IndexOf(sSymbol.Chars(nPos)) >= 0 Then
                ' Example: "A/B" becomes "A{47}B", since Asc("/") is 47; MakeReadableFileName
                ' turns it back.
                sResult &= "{" & Asc(sSymbol.Chars(nPos)).ToString() & "}"
            Else
                sResult &= sSymbol.Chars(nPos)
            End If
        Next

        ' The comparisons ignore case. An entry ending in "?" stands for that stem followed by any
        ' single digit 1 to 9, so an entry "AB?" matches "ab1" through "ab9" but not "ab0" or
        ' "ab".
        For nPos = 0 To masInvalidFileName.Length() - 1
            If masInvalidFileName(nPos).Chars(masInvalidFileName(nPos).Length() - 1) = "?" Then
                For nTrial = 1 To 9
                    sVariant = masInvalidFileName(nPos).Substring(0, masInvalidFileName(nPos).Length() - 1) & nTrial.ToString()
                    If String.Compare(sResult, sVariant, True) = 0 Then
                        ' A leading underscore moves the name off the listed entry; the rest of
                        ' the encoded name is kept.
                        Return "_" & sResult
                    End If
                Next
            ElseIf String.Compare(sResult, masInvalidFileName(nPos), True) = 0 Then
                Return "_" & sResult
            End If
        Next
        Return sResult
    End Function

    ''' <summary>
    ''' Reverses the brace encoding of SymbolToFile: each "{digits}" becomes the character with that
    ''' code, e.g. "A{47}B" gives "A/B". An empty input returns Nothing, because sResult is never
    ''' assigned.
    ''' </summary>
    Public Shared Function MakeReadableFileName(ByVal sFile As String) As String
        Dim nPos As Integer, nEndPos As Integer, sCode As String
        Dim sResult As String

        For nPos = 0 To sFile.Length() - 1
            If sFile.Chars(nPos) = "{" Then
                nEndPos = sFile.IndexOf("}", nPos + 1)

                ' IndexOf starts after the "{", so any match is greater than zero; an unclosed "{"
                ' is copied literally.
                If nEndPos > 0 Then
                    sCode = sFile.Substring(nPos + 1, nEndPos - nPos - 1)
                    ' Braces whose content is not numeric, such as "{x}", are copied one character
                    ' at a time, so the text stays unchanged.
                    If IsNumeric(sCode) Then
                        sResult &= Chr(Int32.Parse(sCode))
                        ' Jumping to the closing brace lets Next resume right after it, so the
                        ' code is not copied again.
                        nPos = nEndPos
                    Else
                        sResult &= sFile.Chars(nPos)
                    End If
                Else
                    sResult &= sFile.Chars(nPos)
                End If
            Else
                sResult &= sFile.Chars(nPos)
            End If
        Next

        Return sResult
    End Function

    Public Shared Function FileToSymbol(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sFile As String) As TypeSymbol
        ' Uses the file name without extension as the symbol and does no decoding, so braces or an
        ' underscore added by SymbolToFile remain; the third TypeSymbol argument is left empty.
        Return New TypeSymbol(System.IO.Path.GetFileNameWithoutExtension(sFile), sCountry, "", nSymbolType)
    End Function

    ''' <summary>
    ''' Finds the byte offset of the bar dated exactly dBarDate by reading bars backwards from the
    ''' end of the history file. This relies on bars being stored in ascending date order. dLastDate
    ''' receives the date of the file's last bar, or stays 1/1/1900 when there is no file or no bar.
    ''' </summary>
    Private Function GetBarPosition(ByVal tSymbol As TypeSymbol, ByVal dBarDate As Date, ByRef tHeader As TypeHistHeader, ByRef dLastDate As Date, ByRef lBarPos As Long) As Boolean
        Dim bFound As Boolean, bFirst As Boolean, tBar As TypeBar
        Dim fsHist As IO.FileStream, histReader As IO.BinaryReader = Nothing
        Dim lBarEndPos As Long, lBarSize As Long
        Dim sHistFile As String

        dLastDate = #1/1/1900#

        sHistFile = GetHistoryFileName(tSymbol)
        If Not IO.File.Exists(sHistFile) Then
            Return False
        End If

        ' Opened with FileShare.None, so other readers and writers are shut out until CloseFile in
        ' the Finally.
        fsHist = OpenFile(sHistFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None, mbFileLocking, LOCK_TIMEOUT)

        Try
            histReader = New IO.BinaryReader(fsHist, System.Text.Encoding.ASCII)

            If fsHist.Length() > 0 Then
                'read historical header
                tHeader.FromBinary(histReader)

                ' The header occupies nSize bytes, so this is the number of bytes left for bars.
                lBarEndPos = fsHist.Length() - tHeader.nSize

                ' Bars are scanned only when the bar area holds at least one bar's worth of bytes,
                ' as rounded by CInt.
                If CInt(lBarEndPos / TypeBar.Size(tHeader.nPriceType)) > 0 Then
                    lBarSize = TypeBar.Size(tHeader.nPriceType)
                    'check if we already have the update composed by chronological sort
                    While lBarSize <= lBarEndPos And Not bFound
                        'get the last bar in file
                        histReader.BaseStream.Seek(-lBarSize, IO.SeekOrigin.End)

                        ' lBarSize grows by one bar per pass, so seeking -lBarSize from the end
                        ' reads the last bar, then the one before it, and so on toward the header.
                        tBar.FromBinary(histReader, tHeader.nPriceType)

                        ' Only the first bar read, the newest one, sets dLastDate.
                        If Not bFirst Then
                            dLastDate = tBar.dDate
                            bFirst = True
                        End If

                        ' Once a bar is older than the target, no earlier bar can match, so the
                        ' search stops; dLastDate has already been set.
                        If tBar.dDate < dBarDate Then
                            Return False
                        ElseIf tBar.dDate = dBarDate Then
                            'found the bar
                            lBarPos = histReader.BaseStream.Position() - TypeBar.Size(tHeader.nPriceType)
                            bFound = True
                        Else
                            ' The bar is newer than the target, so the next pass steps one bar
                            ' further back.
                            lBarSize = lBarSize + TypeBar.Size(tHeader.nPriceType)
                        End If
                    End While
                End If
            End If
        Finally
            ' The stream is closed through CloseFile, so the lock is released even when reading
            ' throws. The BinaryReader is closed afterwards on the already closed stream.
            CloseFile(fsHist, mbFileLocking)
            fsHist = Nothing
            If histReader IsNot Nothing Then
                histReader.Close()
                histReader = Nothing
            End If
        End Try

        Return bFound

    End Function

    ''' <summary>
    ''' Works on a stream the caller already has open. It returns the newest bar dated on or before
    ''' dBarDate, not only an exact match, and restores the stream position afterwards.
    ''' </summary>
    Private Function GetBarPosition(ByVal sHistFile As String, ByVal oReader As IO.BinaryReader, ByVal dBarDate As Date, ByRef tHeader As TypeHistHeader, ByRef lBarPos As Long) As Boolean
        Dim tBar As TypeBar
        Dim lBarEndPos As Long, lOrigPos As Long, lBarSize As Long

        If oReader.BaseStream.Length() = 0 Then
            Return False
        End If

        Try
            ' The position is saved so that the Finally can put the reader back where the caller
            ' left it, whether the method returns or throws.
            lOrigPos = oReader.BaseStream.Position
            'read historical header
            tHeader.FromBinary(oReader)
            ' History files above version 2 are refused with an exception rather than read.
            If tHeader.nVersion > 2 Then
                Throw New ApplicationException(sHistFile & ": Invalid file version (" & CInt(tHeader.nVersion) & "). Possible corrupted file.")
            End If

            lBarEndPos = oReader.BaseStream.Length() - tHeader.nSize

            ' A file with a header but less than one bar's worth of bytes after it returns False
            ' before any bar is read.
            If CInt(lBarEndPos / TypeBar.Size(tHeader.nPriceType)) = 0 Then
                Return False
            End If

            lBarSize = TypeBar.Size(tHeader.nPriceType)

            'check if we already have the update composed by chronological sort
            While lBarSize <= lBarEndPos

                'get the last bar in file
                oReader.BaseStream.Seek(-lBarSize, IO.SeekOrigin.End)
                tBar.FromBinary(oReader, tHeader.nPriceType)

                ' Bars are newest first in this scan, so the first one not after the target is the
                ' closest bar on or before it. With bars on days 1, 3 and 5 and a target of day 4,
                ' the second pass stops at day 3.
                If tBar.dDate <= dBarDate Then
                    'found the bar
                    lBarPos = oReader.BaseStream.Position() - TypeBar.Size(tHeader.nPriceType)
                    Return True
                End If

                lBarSize = lBarSize + TypeBar.Size(tHeader.nPriceType)
            End While
        Finally
            oReader.BaseStream.Position = lOrigPos
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Checks only the last bar: dLastSavedDate gets its date, and the result is True with lBarPos
    ''' set only when that date equals dBarDate exactly.
    ''' </summary>
    Private Function GetLastBarPosition(ByVal tSymbol As TypeSymbol, ByVal dBarDate As Date, ByRef tHeader As TypeHistHeader, ByRef dLastSavedDate As Date, ByRef lBarPos As Long) As Boolean
        Dim tBar As TypeBar
        Dim fsHist As IO.FileStream, histReader As IO.BinaryReader = Nothing
        Dim bFound As Boolean
        Dim sHistFile As String

        dLastSavedDate = #1/1/1900#

        sHistFile = GetHistoryFileName(tSymbol)
        If Not IO.File.Exists(sHistFile) Then
            Return False
        End If

        fsHist = OpenFile(sHistFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None, mbFileLocking, LOCK_TIMEOUT)

        Try
            histReader = New IO.BinaryReader(fsHist, System.Text.Encoding.ASCII)
            If fsHist.Length() > 0 Then
                'read historical header
                tHeader.FromBinary(histReader)
                If tHeader.nVersion > 2 Then
                    Throw New ApplicationException(sHistFile & ": Invalid history file version (" & CInt(tHeader.nVersion) & "). Possible corrupted file.")
                End If

                ' An empty bar area leaves dLastSavedDate at 1/1/1900 and returns False.
                If CInt((fsHist.Length() - tHeader.nSize) / TypeBar.Size(tHeader.nPriceType)) > 0 Then
                    'get the last bar in history file
                    histReader.BaseStream.Seek(-TypeBar.Size(tHeader.nPriceType), IO.SeekOrigin.End)
                    tBar.FromBinary(histReader, tHeader.nPriceType)
                    dLastSavedDate = tBar.dDate

                    'check if we already have the update composed by chronological sort
                    If dLastSavedDate = dBarDate Then
                        'found the bar
                        lBarPos = histReader.BaseStream.Position() - TypeBar.Size(tHeader.nPriceType)
                        bFound = True
                    End If
                End If
            End If
        Finally
            CloseFile(fsHist, mbFileLocking)
            fsHist = Nothing
            If histReader IsNot Nothing Then
                histReader.Close()
                histReader = Nothing
            End If
        End Try

        Return bFound

    End Function

    Public Function GetSymbolsDatabaseName(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return GetSymbolsDatabaseName(msRootPath, sCountry, nType, enuDatabaseType.enuWorking)
    End Function

    ''' <summary>
    ''' Appends a backslash when the path lacks one, so "C:\DB" and "C:\DB\" give the same result;
    ''' an empty sDBPath throws, because Chars(-1) is out of range.
    ''' </summary>
    Public Shared Function GetSymbolsDatabaseName(ByVal sDBPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal nDatabaseType As enuDatabaseType) As String
        If sDBPath.Chars(sDBPath.Length() - 1) <> "\"c Then
            sDBPath &= "\"
        End If

        ' Database types differ only in the name: "~" prefix for OriginalV1, "_" prefix for
        ' Original, "_Install" suffix for Install, and a plain name for every other type. For
        ' example, with country "US" the Original name is "C:\DB\US\_" plus the list name plus
        ' ".OTD".
        If nDatabaseType = enuDatabaseType.enuOriginalV1 Then
            Return sDBPath & sCountry & "\~" & SymbolTypeToList(nType) & ".OTD"
        ElseIf nDatabaseType = enuDatabaseType.enuOriginal Then
            Return sDBPath & sCountry & "\_" & SymbolTypeToList(nType) & ".OTD"
        ElseIf nDatabaseType = enuDatabaseType.enuInstall Then
            Return sDBPath & sCountry & "\" & SymbolTypeToList(nType) & "_Install.OTD"
        Else
            Return sDBPath & sCountry & "\" & SymbolTypeToList(nType) & ".OTD"
        End If
    End Function

    Private Function GetSymbolsDatabaseName(ByVal nType As enuSymbolType) As String
        ' Gives only the bare file name with no folder or country.
        Return SymbolTypeToList(nType) & ".OTD"
    End Function

    Public Function GetSymbolsDatabase(ByVal sCountry As String, ByVal nType As enuSymbolType) As CClientDatabase
        Dim nDatabase As Integer

        ' These two symbol types are served by the index database.
        If nType = enuSymbolType.enuKondor Or nType = enuSymbolType.enuLKondor Then
            'this symbol types are stripped off
            nType = enuSymbolType.enuIndex
        End If

        ' manAllTypes and madbSymbols are parallel arrays: the position of the type in the first
        ' selects the database in the second, and the first match wins.
        For nDatabase = 0 To manAllTypes.Length() - 1
            If manAllTypes(nDatabase) = nType Then Return madbSymbols(nDatabase)
        Next

        ' Nothing is returned for a type with no database, so callers must check for it.
        Return Nothing
    End Function

    Public Sub DeleteFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nFileType As enuFileType)
        Dim nIndex As Integer
        Dim atFiles() As TypeFileInfo, nNumFiles As Integer

        ' Deletes each file that GetFileInfo lists for this file type, country and symbol type; a
        ' delete that fails throws and leaves the remaining files in place.
        GetFileInfo(nFileType, sCountry, nSymbolType, #1/1/1970#, False, atFiles, nNumFiles)

        For nIndex = 0 To nNumFiles - 1
            IO.File.Delete(atFiles(nIndex).sFileName)
        Next
    End Sub

    ''' <summary>
    ''' Returns only the files whose data LoadData accepted, in GetFileInfo order; nNumDataFiles
    ''' counts them and atDataFiles is cut to that length.
    ''' </summary>
    Public Sub LoadDataFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nFileType As enuFileType, ByRef atDataFiles() As TypeFileInfo, ByRef nNumDataFiles As Integer)
        Dim nFile As Integer, atFoundFiles() As TypeFileInfo, nNumFoundFiles As Integer

        nNumDataFiles = 0

        GetFileInfo(nFileType, sCountry, nSymbolType, #1/1/1970#, False, atFoundFiles, nNumFoundFiles)

        If nNumFoundFiles <> 0 Then
            ' The array is sized for the full count first, so files that load can be copied in
            ' without a resize each time.
            ReDim Preserve atDataFiles(nNumFoundFiles - 1)

            For nFile = 0 To nNumFoundFiles - 1
                ' A file that fails to load is skipped without stopping the loop.
                If LoadData(nFileType, sCountry, nSymbolType, atFoundFiles(nFile).dFileDate, atFoundFiles(nFile).bArchive, atFoundFiles(nFile).bTimeStamps, atFoundFiles(nFile).colData) Then
                    atDataFiles(nNumDataFiles) = atFoundFiles(nFile)
                    nNumDataFiles = nNumDataFiles + 1
                End If
            Next

            If nNumFoundFiles <> nNumDataFiles Then
                ' If no file loaded, this resizes to -1, which in VB yields an empty array rather
                ' than an error.
                ReDim Preserve atDataFiles(nNumDataFiles - 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Subscription types without a branch get an empty descriptor.
    ''' </summary>
    Public Shared Function GetSubscriptionsFileDescriptor(ByVal nPSType As enuSubscriptionType) As String
        Select Case nPSType
            Case enuSubscriptionType.enuPatternScans
                Return ".PatternScans"
            Case enuSubscriptionType.enuSqueezeTrigger
                Return ".SqueezeTrigger"
            Case Else
                Return ""
        End Select
    End Function

    Public Function GetSubscriptionsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSubscription As String, ByVal sItem As String, ByVal bGenericFile As Boolean, ByVal dDate As Date) As String
        Return GetSubscriptionsFileName(msRootPath, sCountry, nType, sSubscription, sItem, bGenericFile, dDate)
    End Function
    Public Shared Function GetSubscriptionsFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSubscription As String, ByVal sItem As String, ByVal bGenericFile As Boolean, ByVal dDate As Date) As String
        ' Example: subscription "S" and item "I" give DateToFile(d) & ".S I" plus the extension;
        ' an empty item drops the space. bGenericFile picks the generic update extension over the
        ' subscription one.
        Return GetSubscriptionsPath(sRootPath, sCountry, nType, sSubscription) & "\" & DateToFile(dDate) & "." & sSubscription & IIf(sItem.Length = 0, "", " " & sItem) & IIf(bGenericFile, GENERIC_UPDATE_EXT, SUBSCRIPTIONS_EXT)
    End Function

    Public Function GetSubscriptionsPath(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSubscription As String) As String
        Return GetSubscriptionsPath(msRootPath, sCountry, nType, sSubscription)
    End Function
    Public Shared Function GetSubscriptionsPath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSubscription As String) As String
        ' With no subscription name, the type folder sits directly under Subscriptions instead of
        ' under a subfolder named for the subscription.
        If sSubscription.Length() = 0 Then
            Return sRootPath & "\" & sCountry & "\Subscriptions\" & SymbolTypeToPath(nType)
        Else
            Return sRootPath & "\" & sCountry & "\Subscriptions\" & sSubscription & "\" & SymbolTypeToPath(nType)
        End If
    End Function

    Public Function GetRootSubscriptionsPath(ByVal sCountry As String) As String
        ' This is the parent folder of every path GetSubscriptionsPath builds for the country.
        Return msRootPath & "\" & sCountry & "\Subscriptions"
    End Function

    ''' <summary>
    ''' There is always at least one attempt, even with a zero timeout. Only an IOException is
    ''' retried, after a 10 ms pause, until nTimeout milliseconds have passed since the first
    ''' attempt. Any other exception goes straight to the caller. When locking is on, LockFile runs
    ''' again on every attempt. On timeout, a CPriviNix with the number of failed attempts is
    ''' thrown.
    ''' </summary>
    Public Shared Function OpenFile(ByVal sPath As String, ByVal nMode As IO.FileMode, ByVal nAccess As System.IO.FileAccess, ByVal nShare As System.IO.FileShare, ByVal bUseFileLocking As Boolean, ByVal nTimeout As Integer) As IO.FileStream
        Dim oFile As IO.FileStream, oStart As Date, nTrials As Integer
        Dim tWaitTimeout As TimeSpan

        ' Elapsed time is measured with Date.Now from before the first attempt, so time spent in
        ' LockFile counts toward the timeout.
        oStart = Date.Now
        tWaitTimeout = TimeSpan.FromMilliseconds(nTimeout)

        Do
            Try
                If bUseFileLocking Then
                    LockFile(sPath, nShare, nTimeout)
                End If

                oFile = IO.File.Open(sPath, nMode, nAccess, nShare)

                Return oFile
            Catch eIO As IO.IOException
                ' Each failed attempt is logged before the retry, so a long wait leaves one log
                ' entry per attempt.
                NSLogException(eIO)

                nTrials = nTrials + 1
            End Try

            Threading.Thread.Sleep(10)
        Loop While tWaitTimeout >= Date.Now.Subtract(oStart)

        Throw New CPriviNix(enuGardaRix.enuTimeout, String.Format("Access to {0} timeout. NumTrials={1}", sPath, nTrials))
    End Function

    ''' <summary>
    ''' Captures the name before Close so the file can still be unlocked if Close throws. If oFile
    ''' is Nothing, reading Name throws, sFilePath stays Nothing, and no unlock is tried.
    ''' </summary>
    Public Shared Sub CloseFile(ByVal oFile As IO.FileStream, ByVal bUseFileLocking As Boolean)
        Dim sFilePath As String = Nothing

        Try
            sFilePath = oFile.Name

            oFile.Close()
        Finally
            ' Must be called with the same locking flag that OpenFile used, otherwise the lock
            ' stays held or an unlock is made without a lock.
            If bUseFileLocking And sFilePath IsNot Nothing Then
                UnlockFile(sFilePath)
            End If
        End Try
    End Sub

End Class
