Option Strict On
Imports CallaRo


''' <summary>Constains enumerations, constants, structures shared by the classes used for storage</summary>
Public Module modPrilaVikStorage

    'delegates
    Public Delegate Sub DelegateEnableCancel(ByVal bEnable As Boolean)
    Public Delegate Sub DelegateProgress(ByVal nProgress As Integer)
    Public Delegate Sub DelegateStatus(ByVal sStatus As String)
    Public Delegate Function DelegateIsCancelled() As Boolean


    ''' <summary>version number for quotes file</summary>
    Public Const QUOTES_FILE_VERSION As Short = 2
    ''' <summary>version number for corrections file</summary>
    Public Const CORR_FILE_VERSION As Short = 3
    ''' <summary>version number for splits file</summary>
    Public Const SPLITS_FILE_VERSION As Short = 2
    Public Const CA_FILE_VERSION As String = "2005.1"
    Public Const FUN_FILE_VERSION As String = "2005.1"
    Public Const GENERIC_FILE_VERSION As String = "2010.1"
    Public Const HIST_FILE_VERSION As Short = 2
    ''' <summary>Invalid date used for default values</summary>
    Public Const INVALID_DATE As Date = #1/1/1900# '<= Return a null date that can be correctly compared to other dates
    ''' <summary>
    ''' This has the same value as INVALID_DATE, so the two cannot be told apart by comparing dates.
    ''' </summary>
    Public Const MIN_DATE As Date = #1/1/1900#
    ''' <summary>
    ''' The "/" in a custom format string is replaced by the current culture's date separator unless
    ''' an invariant culture is passed with it. The month comes first.
    ''' </summary>
    Public Const DATE_FORMAT As String = "MM/dd/yyyy"


    ''' used to describe the corruption state of our Continuous Data
    Public Enum enuCorruptedData
        enuNotCorrupted = 0
        enuDownloadedData
        enuHistoricalCDData
        enuEntireData
    End Enum

    Public Enum enuOmniScanStatus
        enuNotInstalled = 0
        enuJustInstalled
        enuInstallationCorrupted
        enuNotEntitled
        enuOK
    End Enum

    'Whenever you change this enumeration, make sure you make change in frmReports.vb
    Public Enum enuPriceMask
        ''' <summary>
        ''' These are bit flags meant to be combined with Or. enuAllPrices is 15 (open, high, low
        ''' and close). enuAll is 63, which adds volume and open interest.
        ''' </summary>
        enuNone = 0
        enuOpen = 1
        enuHigh = 2
        enuLow = 4
        enuClose = 8
        enuVolume = 16
        enuOpenInterest = 32
        enuAllPrices = &HF
        enuAll = &H3F 'Includes all prices-shift over to halt too
    End Enum

    ''' <summary>
    ''' Values 1 to 4 are plain codes, not bits: enuNegative (3) equals enuHighLow Or enuSpike. Only
    ''' the values from 8 up occupy separate bits.
    ''' </summary>
    Public Enum enuPriceError
        enuNone = 0
        enuHighLow = 1
        enuSpike = 2
        enuNegative = 3
        enuZero = 4

        enuSplit = 8
        enuDupBar = 16
        enuTimeGap = 32
        enuPrcChange = 64
    End Enum

    Public Enum enuFileType
        enuQuote = 1
        enuSplits = 2
        enuCorrections = 3
        enuHistory = 4
        enuSymbolInfo = 5
        enuFundamental = 6
        enuFunCriteria = 7
        enuFunIndustryGroup = 8
        enuFunLists = 9
        enuFunFolders = 10
        enuDatabaseUpdate = 11
        enuSymbolInfoV2 = 12
        enuSQLCommands = 13
        enuFileCommands = 14
        enuFileTypeQuote = enuQuote
        enuCHist = enuHistory
        enuCacheCorrections = 15
        enuGroupTrader = 16
        enuSubscriptions = 17
        enuDividends = 18
        enuGenericUpdate = 19
        enuFundamentalsHistory = 20

    End Enum

    ''' <summary>
    ''' Members after enuOHLC take the next value in order, so enuOptionableStatsV2 is 4. Inserting
    ''' a member ahead of it renumbers everything that follows.
    ''' </summary>
    Public Enum enuPriceType As Short
        enuOHLC = 0 ' Common Open/High/Low/Close bar
        enuClose ' Common OHLC bar with only the close value
        enuOptionableStats ' Special format for optionable stats
        enuOptionQuote ' Special format for a quote for a single contract of an option
        enuOptionableStatsV2
    End Enum

    Public Enum enuSubscriptionType As Short
        enuNone = 0
        enuPatternScans = 1
        enuSqueezeTrigger = 2
    End Enum
    Public Enum enuSubscriptionTerm As Short
        enuNone = 0
        enuAll = 1
        enuLongTerm = 2
        enuShortTerm = 3
    End Enum


    ''' <summary>
    ''' Index and every group kind fold into "Stocks" here. Use SymbolTypeToListEx to keep them
    ''' apart.
    ''' </summary>
    Public Function SymbolTypeToList(ByVal nType As CallaRo.enuSymbolType) As String
        Select Case nType
            Case enuSymbolType.enuIndexType, enuSymbolType.enuStockType, enuSymbolType.enuConstGroup, enuSymbolType.enuQuoteGroup, enuSymbolType.enuCustomGroup
                Return "Stocks"
            Case enuSymbolType.enuFundType
                Return "Funds"
            Case enuSymbolType.enuFutureType, enuSymbolType.enuContinuousFutureType
                Return "Futures"
            Case enuSymbolType.enuForexType
                Return "FOREX"
            Case enuSymbolType.enuOptionType
                Return "Options"
            Case enuSymbolType.enuOptionableType
                Return "Optionables"
            Case enuSymbolType.enuOptionableTypeV2
                Return "OptionablesV2"
            Case Else
                Throw New Exception("Invalid symbol type.")
        End Select
    End Function

    ''' <summary>
    ''' Unlike SymbolTypeToList, this has no case for enuQuoteGroup or enuContinuousFutureType, so
    ''' those throw. enuContinuousGroup, which SymbolListToTypeEx can return, also throws here.
    ''' </summary>
    Public Function SymbolTypeToListEx(ByVal nType As CallaRo.enuSymbolType) As String
        Select Case nType
            Case enuSymbolType.enuStockType
                Return "Stocks"
            Case enuSymbolType.enuIndexType
                Return "Indexes"
            Case enuSymbolType.enuFundType
                Return "Funds"
            Case enuSymbolType.enuFutureType
                Return "Futures"
            Case enuSymbolType.enuConstGroup
                Return "Groups"
            Case enuSymbolType.enuCustomGroup
                Return "CustomGroups"
            Case enuSymbolType.enuForexType
                Return "FOREX"
            Case enuSymbolType.enuOptionType
                Return "Options"
            Case enuSymbolType.enuOptionableType
                Return "Optionables"
            Case enuSymbolType.enuOptionableTypeV2
                Return "OptionablesV2"
            Case Else
                Throw New Exception("Invalid symbol type.")
        End Select
    End Function

    ''' <summary>
    ''' Matching ignores case. "INDEXES" and "GROUPS" both come back as enuStockType, so a list name
    ''' does not survive a round trip through SymbolTypeToListEx. A null sList throws
    ''' NullReferenceException.
    ''' </summary>
    Public Function SymbolListToType(ByVal sList As String) As CallaRo.enuSymbolType
        Select Case sList.ToUpper
            Case "STOCKS", "INDEXES", "GROUPS"
                Return enuSymbolType.enuStockType
            Case "FUNDS"
                Return enuSymbolType.enuFundType
            Case "FUTURES"
                Return enuSymbolType.enuFutureType
            Case "OPTIONS"
                Return enuSymbolType.enuOptionType
            Case "OPTIONABLES"
                Return enuSymbolType.enuOptionableType
            Case "OPTIONABLESV2"
                Return enuSymbolType.enuOptionableTypeV2
            Case "FOREX"
                Return enuSymbolType.enuForexType
            Case Else
                Throw New Exception("Invalid symbol type.")
        End Select
    End Function


    ''' <summary>
    ''' The explicit cases are tried before the "GROUP" fallback, so "CUSTOMGROUPS" still maps to
    ''' enuCustomGroup.
    ''' </summary>
    Public Function SymbolListToTypeEx(ByVal sList As String) As CallaRo.enuSymbolType
        Select Case sList.ToUpper
            Case "STOCKS", "ETFS"
                Return enuSymbolType.enuStockType
            Case "INDEXES"
                Return enuSymbolType.enuIndexType
            Case "FUNDS"
                Return enuSymbolType.enuFundType
            Case "FUTURES", "CONTRACTS", "CONTINUOUS CONTRACTS"
                Return enuSymbolType.enuFutureType
            Case "OPTIONS", "OPTIONS\CONTRACTS"
                Return enuSymbolType.enuOptionType
            Case "OPTIONABLES", "OPTIONS\OPTIONABLES"
                Return enuSymbolType.enuOptionableType
            Case "OPTIONABLESV2", "OPTIONS\OPTIONABLESV2"
                Return enuSymbolType.enuOptionableTypeV2
            Case "COMMODITIES"
                Return enuSymbolType.enuContinuousGroup
            Case "GROUPS", "SECTORS"
                Return enuSymbolType.enuConstGroup
            Case "CUSTOMGROUPS"
                Return enuSymbolType.enuCustomGroup
            Case "FOREX"
                Return enuSymbolType.enuForexType
            Case Else
                ' Any other name containing "group" in any case, such as "Industry Groups",
                ' becomes enuConstGroup.
                If InStr(sList, "GROUP", CompareMethod.Text) > 0 Then
                    Return enuSymbolType.enuConstGroup
                End If

                Throw New Exception("Invalid symbol type.")
        End Select
    End Function

    'Returns the folder in which the symbol type will be placed
    Public Function SymbolTypeToRootPath(ByVal nType As CallaRo.enuSymbolType) As String
        ' All three option kinds share the "Options" root. SymbolTypeToPath adds the subfolder
        ' that separates them.
        Select Case nType
            Case enuSymbolType.enuIndexType, enuSymbolType.enuStockType, enuSymbolType.enuConstGroup, enuSymbolType.enuQuoteGroup, enuSymbolType.enuCustomGroup
                Return "Stocks"
            Case enuSymbolType.enuFundType
                Return "Funds"
            Case enuSymbolType.enuFutureType, enuSymbolType.enuContinuousFutureType
                Return "Futures"
            Case enuSymbolType.enuForexType
                Return "FOREX"
            Case enuSymbolType.enuOptionType, enuSymbolType.enuOptionableType, enuSymbolType.enuOptionableTypeV2
                Return "Options"
            Case Else
                Throw New Exception("Invalid symbol type.")
        End Select
    End Function

    Public Function SymbolTypeToPath(ByVal nType As CallaRo.enuSymbolType) As String
        Dim sPath As String

        ' For example, enuOptionableTypeV2 gives "Options\OptionablesV2", and enuStockType stays
        ' "Stocks". Unknown types throw in SymbolTypeToRootPath.
        sPath = SymbolTypeToRootPath(nType)
        If nType = enuSymbolType.enuOptionableType Then
            sPath = sPath & "\Optionables"
        ElseIf nType = enuSymbolType.enuOptionableTypeV2 Then
            sPath = sPath & "\OptionablesV2"
        ElseIf nType = enuSymbolType.enuOptionType Then
            sPath = sPath & "\Contracts"
        End If

        Return sPath
    End Function

    Public Function SymbolTypeDisplayName(ByVal nType As CallaRo.enuSymbolType) As String
        Select Case nType
            Case enuSymbolType.enuIndexType, enuSymbolType.enuStockType, enuSymbolType.enuConstGroup, enuSymbolType.enuQuoteGroup, enuSymbolType.enuCustomGroup
                Return "Stocks"
            Case enuSymbolType.enuFundType
                Return "Funds"
            Case enuSymbolType.enuFutureType, enuSymbolType.enuContinuousFutureType
                Return "Futures"
            Case enuSymbolType.enuForexType
                Return "FOREX"
            Case enuSymbolType.enuOptionType
                Return "Options"
            Case enuSymbolType.enuOptionableType
                Return "Options Modeling Data"
            Case enuSymbolType.enuOptionableTypeV2
                Return "Options 2 Modeling Data "
            Case Else
                Throw New Exception("Invalid symbol type.")
        End Select
    End Function

    ' Translates the quote file type of the symbol to equivalent quote file type
    Public Function SymbolTypeToFileType(ByVal nType As CallaRo.enuSymbolType) As CallaRo.enuSymbolType
        ' Only constant groups and indexes are redirected to stock files. Every other type,
        ' including quote and custom groups, is returned unchanged.
        Select Case nType
            Case CallaRo.enuSymbolType.enuConstGroup, CallaRo.enuSymbolType.enuIndexType
                Return enuSymbolType.enuStockType
            Case Else
                Return nType
        End Select
    End Function

    ''' <summary>
    ''' enuDatabaseUpdate, enuSubscriptions and enuGenericUpdate have no text, so they fall to the
    ''' ApplicationException.
    ''' </summary>
    Public Function FileTypeToString(ByVal nFileType As enuFileType) As String
        Select Case nFileType
            Case enuFileType.enuQuote
                Return "Quotes"
            Case enuFileType.enuCorrections
                Return "Corrections"
            Case enuFileType.enuCacheCorrections
                Return "Cache Corrections"
            Case enuFileType.enuGroupTrader
                Return "Group Trader"
            Case enuFileType.enuSplits
                Return "Splits"
            Case enuFileType.enuDividends
                Return "Dividends"
            Case enuFileType.enuSymbolInfo
                Return "Symbol Updates"
            Case enuFileType.enuSymbolInfoV2
                Return "Symbol Updates (V2)"
            Case enuFileType.enuFundamental
                Return "Fundamentals"
            Case enuFileType.enuFunCriteria
                Return "Fundamental Criteria"
            Case enuFileType.enuFunIndustryGroup
                Return "Fundamental IndustryGroup"
            Case enuFileType.enuFunFolders
                Return "Fundamental Folders"
            Case enuFileType.enuFunLists
                Return "Fundamental Lists"
            Case enuFileType.enuHistory
                Return "History"
            Case enuFileType.enuFundamentalsHistory
                Return "Fundamentals History"
            Case enuFileType.enuSQLCommands
                Return "SQL Commands"
            Case enuFileType.enuFileCommands
                Return "File Commands"
            Case Else
                Throw New ApplicationException("Invalid file type: " & nFileType)
        End Select
    End Function

    ''' <summary>
    ''' Matching ignores case. An unknown name throws, and a null sFileType throws
    ''' NullReferenceException.
    ''' </summary>
    Public Function StringToFileType(ByVal sFileType As String) As enuFileType
        Select Case sFileType.ToUpper()
            Case "QUOTES"
                Return enuFileType.enuQuote
            Case "CORRECTIONS"
                Return enuFileType.enuCorrections
            Case "CACHE CORRECTIONS"
                Return enuFileType.enuCacheCorrections
            Case "GROUP TRADER"
                Return enuFileType.enuGroupTrader
            Case "SPLITS"
                Return enuFileType.enuSplits
            Case "DIVIDENDS"
                Return enuFileType.enuDividends
            Case "FUNDAMENTALS"
                Return enuFileType.enuFundamental
            Case "FUNDAMENTAL CRITERIA"
                Return enuFileType.enuFunCriteria
            Case "FUNDAMENTAL INDUSTRYGROUP"
                Return enuFileType.enuFunIndustryGroup
            Case "FUNDAMENTAL FOLDERS"
                Return enuFileType.enuFunFolders
            Case "FUNDAMENTAL LISTS"
                Return enuFileType.enuFunLists
            Case "SYMBOL UPDATES"
                Return enuFileType.enuSymbolInfo
            Case "SYMBOL UPDATES V2"
                Return enuFileType.enuSymbolInfoV2
            Case "HISTORY"
                Return enuFileType.enuHistory
            Case "FUNDAMENTALS HISTORY"
                Return enuFileType.enuFundamentalsHistory
            Case "SQL COMMANDS"
                Return enuFileType.enuSQLCommands
            Case "FILE COMMANDS"
                Return enuFileType.enuFileCommands
            Case Else
                Throw New ApplicationException("Invalid file type: " & sFileType)
        End Select
    End Function

    ''' <summary>
    ''' The prefix byte holds the character count, not the byte count. CByte throws
    ''' OverflowException for strings longer than 255 characters. The writer's encoding decides how
    ''' many bytes the characters take.
    ''' </summary>
    Public Sub StringToBinary(ByVal sString As String, ByVal oBin As IO.BinaryWriter)
        oBin.Write(CByte(sString.Length))
        oBin.Write(sString.ToCharArray)
    End Sub
    Public Function StringFromBinary(ByVal oBin As IO.BinaryReader) As String
        Dim nSize As Byte, aacString As Char()

        nSize = oBin.ReadByte()
        ' ReadChars decodes the same count of characters that StringToBinary wrote. The reader
        ' must use the writer's encoding or the stream falls out of step.
        aacString = oBin.ReadChars(nSize)
        Return New String(aacString)
    End Function

    Public Function SymbolTypeToPriceType(ByVal nType As CallaRo.enuSymbolType) As enuPriceType
        Select Case nType
            Case enuSymbolType.enuFundType
                Return enuPriceType.enuClose
            Case enuSymbolType.enuStockType
                Return enuPriceType.enuOHLC
            Case enuSymbolType.enuOptionType
                Return enuPriceType.enuOptionQuote
            Case enuSymbolType.enuOptionableType
                Return enuPriceType.enuOptionableStats
            Case enuSymbolType.enuOptionableTypeV2
                Return enuPriceType.enuOptionableStatsV2
            Case Else
                'Just default to OHLC
                Return enuPriceType.enuOHLC
        End Select
    End Function

    ' Given an array of TypeBar. Copy its attribute into an array for dates, and open, high, low,
    ' and close. This is to better interface with the chart algorithm library.
    Public Sub ConvertBarsToArrays(ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single)
        Dim nIdx As Integer

        ' Caller arrays of exactly nNumBars elements are reused; any other length, or Nothing, is
        ' replaced through ByRef. When nNumBars is 0, every array becomes empty. atBars must hold
        ' at least nNumBars elements.
        If adDate Is Nothing OrElse adDate.Length <> nNumBars Then ReDim adDate(nNumBars - 1)
        If afOpen Is Nothing OrElse afOpen.Length <> nNumBars Then ReDim afOpen(nNumBars - 1)
        If afHigh Is Nothing OrElse afHigh.Length <> nNumBars Then ReDim afHigh(nNumBars - 1)
        If afLow Is Nothing OrElse afLow.Length <> nNumBars Then ReDim afLow(nNumBars - 1)
        If afClose Is Nothing OrElse afClose.Length <> nNumBars Then ReDim afClose(nNumBars - 1)
        If afVolume Is Nothing OrElse afVolume.Length <> nNumBars Then ReDim afVolume(nNumBars - 1)
        If afOpenInt Is Nothing OrElse afOpenInt.Length <> nNumBars Then ReDim afOpenInt(nNumBars - 1)

        For nIdx = 0 To nNumBars - 1
            adDate(nIdx) = atBars(nIdx).dDate
            afOpen(nIdx) = atBars(nIdx).tQuote.fOpen
            afHigh(nIdx) = atBars(nIdx).tQuote.fHigh
            afLow(nIdx) = atBars(nIdx).tQuote.fLow
            afClose(nIdx) = atBars(nIdx).tQuote.fClose
            afVolume(nIdx) = atBars(nIdx).tQuote.fVolume
            afOpenInt(nIdx) = 0
        Next

    End Sub

    ' Given an array of dates, open, high, low, and close, convert it into an array of TypeBar
    ' This is to better interface with the chart algorithm library.
    Public Sub ConvertArraysToBars(ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nNumBars As Integer, ByRef atBars() As TypeBar)
        Dim nIdx As Integer

        ' A reused atBars keeps any fields of its bars that are not written in the loop below.
        ' Each input array must hold at least nNumBars elements.
        If atBars Is Nothing OrElse atBars.Length <> nNumBars Then ReDim atBars(nNumBars - 1)

        For nIdx = 0 To nNumBars - 1
            atBars(nIdx).dDate = adDate(nIdx)
            atBars(nIdx).tQuote.fOpen = afOpen(nIdx)
            atBars(nIdx).tQuote.fHigh = afHigh(nIdx)
            atBars(nIdx).tQuote.fLow = afLow(nIdx)
            atBars(nIdx).tQuote.fClose = afClose(nIdx)
            atBars(nIdx).tQuote.fVolume = afVolume(nIdx)
        Next

    End Sub

    ''' <summary>
    ''' sSource is joined into the format string itself, ahead of sFormat, and passed on with the
    ''' arguments unchanged.
    ''' </summary>
    Public Sub LogMsg(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        CallaRo.modOTError.Log(sSource & ": " & sFormat, aoArg)
    End Sub

    Public Sub NSLogException(ByVal e As Exception)
        CallaRo.modOTError.LogException(e, True)
    End Sub

    Public Sub NSTraceInfo(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        CallaRo.modOTError.TraceInfo(sSource & ": " & sFormat, aoArg)
    End Sub

    Public Sub NSTraceWarning(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        CallaRo.modOTError.TraceWarning(sSource & ": " & sFormat, aoArg)
    End Sub

    Public Sub NSTraceVerbose(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        CallaRo.modOTError.TraceVerbose(sSource & ": " & sFormat, aoArg)
    End Sub

    ''' <summary>Finds the requested date in the given array. This function is only applicable
    ''' to a sorted array. This array is sorted in ascending date.</summary>
    ''' <param name="atBars">The sorted array to search from</param>
    ''' <param name="nNumBars">The number of elements in the array to look for</param>
    ''' <param name="dDate">The date to search for</param>
    ''' <param name="bExactMatch">Indicates if we are looking for an exact match or not</param>
    ''' <returns>If bExactMatch=true, then the index of the exact element where dDate is found, a negative number otherwise.
    ''' If bExactMatch = false, returns the index of the element where dDate would fit. If the largest
    ''' date in the array is smaller than dDate, returns nNumBars - 1.</returns>
    ''' <remarks>This function works much like Array.BinarySearch, with the exception that if no match is found,
    ''' Array.BinarySearch will return the bitwise complement of index of the next element that is larger than
    ''' dDate. This function will instead return the index itself.</remarks>
    Public Function FindBar(ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByVal dDate As Date, ByVal bExactMatch As Boolean) As Integer
        ' The search covers the whole atBars array, not just the first nNumBars elements. It
        ' depends on TypeBar comparing itself against a Date. Example with dates 1, 3, 5:
        ' searching 4 gives Not(-3) = 2, and searching 6 gives 3, which is clamped to 2.
        Dim nIndex As Integer

        'Use the built-in Binary Search function
        nIndex = Array.BinarySearch(atBars, dDate)

        'If the nIndex < 0 then we can't find an exact match. In this case, we use a bitwise complement to find the  index of the first larger item
        If nIndex < 0 AndAlso bExactMatch = False Then
            'The index returned by BinarySearch is the bitwise complement, we take a bitwise complement of this to get the value.
            nIndex = Not nIndex

            'Check if all the items in the array is smaller than dDate
            If nIndex >= nNumBars Then
                ' When the array is empty this yields -1 even if bExactMatch is False, so callers
                ' must check for a negative result.
                nIndex = nNumBars - 1
            End If
        End If

        ' With bExactMatch True, a miss returns the negative bitwise complement straight from
        ' BinarySearch.
        Return nIndex
    End Function

    ''' <summary>
    ''' The rules are the same as the TypeBar overload. The Date array must be ascending across its
    ''' full length.
    ''' </summary>
    Public Function FindBar(ByVal adDate() As Date, ByVal nNumBars As Integer, ByVal dDate As Date, ByVal bExactMatch As Boolean) As Integer
        Dim nIndex As Integer

        'Use the built-in Binary Search function
        nIndex = Array.BinarySearch(Of Date)(adDate, dDate)

        'If the nIndex < 0 then we can't find an exact match. In this case, we use a bitwise complement to find the  index of the first larger item
        If nIndex < 0 AndAlso bExactMatch = False Then
            'The index returned by BinarySearch is the bitwise complement, we take a bitwise complement of this to get the value.
            nIndex = Not nIndex

            'Check if all the items in the array is smaller than dDate
            If nIndex >= nNumBars Then
                nIndex = nNumBars - 1
            End If
        End If

        Return nIndex
    End Function

    ''' <summary> Compares to dates down to the second.</summary>
    ''' <param name="dDate1">date1</param>
    ''' <param name="dDate2">date2</param>
    ''' <returns>-1, if date1 &lt; date 2; 0, if they are equal to each other; 1, if date1 &gt; date 2</returns>
    Public Function CompareDates(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
        ' Rebuilding each date drops fractions of a second and the Kind. For example, 10:00:00.900
        ' and 10:00:00.100 compare as 0.
        dDate1 = New Date(dDate1.Year, dDate1.Month, dDate1.Day, dDate1.Hour, dDate1.Minute, dDate1.Second)
        dDate2 = New Date(dDate2.Year, dDate2.Month, dDate2.Day, dDate2.Hour, dDate2.Minute, dDate2.Second)
        Return dDate1.CompareTo(dDate2)
    End Function

    ' This function tests to see if the colSubset is totally included in colAll
    Public Function InQuotesCollection(ByVal colSubset As SortedList, ByVal colAll As SortedList) As Boolean
        ' An empty colSubset returns True. Entries in colAll are found by symbol name, whatever
        ' key colSubset itself uses. The first missing or differing quote ends the scan.
        Dim tSymbolQuote As CSymbolQuote

        For Each tSymbolQuote In colSubset.Values
            ' First see if the symbol exists in the quote file
            If Not colAll.Contains(tSymbolQuote.tSymbol.sSymbol) Then
                InQuotesCollection = False
                Exit Function
            End If

            ' Now see if the quote matches
            If CType(colAll(tSymbolQuote.tSymbol.sSymbol), CSymbolQuote).tQuote.CompareTo(tSymbolQuote.tQuote) <> 0 Then
                InQuotesCollection = False
                Exit Function
            End If
        Next

        InQuotesCollection = True
    End Function

    ''' <summary>
    ''' This function adds every element in the colToAdd list into the colAddTo list. If the 
    ''' element already exist in the colAddTo list, the existing quote is overwritten.
    ''' </summary>
    Public Sub AddToQuotesCollection(ByVal colToAdd As SortedList, ByVal colAddTo As SortedList)
        Dim tSymbolQuote As CSymbolQuote

        For Each tSymbolQuote In colToAdd.Values
            ' First see if the symbol exists in the 2nd collection
            If colAddTo.Contains(tSymbolQuote.tSymbol.sSymbol) Then
                ' SortedList.Add throws ArgumentException on an existing key, so the old entry has
                ' to be removed first. If two values in colToAdd share a symbol, the one later in
                ' key order wins.
                colAddTo.Remove(tSymbolQuote.tSymbol.sSymbol)
            End If

            ' Now just add the new element
            colAddTo.Add(tSymbolQuote.tSymbol.sSymbol, tSymbolQuote)
        Next

    End Sub

    ''' <summary> Make sure the colSubset has all of the corrections in the colAll </summary>
    Public Function InCorrectionsCollection(ByVal colSubset As SortedList, ByVal colAll As SortedList) As Boolean
        ' An empty colSubset returns True. Each symbol's correction count must match exactly, and
        ' the bars are compared pair by pair in the same order.
        Dim tSym As TypeSymbol
        Dim tCorrSub As CSymbolCorrection, tCorrAll As CSymbolCorrection
        Dim nIdx As Integer

        For Each tCorrSub In colSubset.Values
            tSym = tCorrSub.tSymbol

            ' First see if the symbol exists in the quote file
            If Not colAll.Contains(tSym.sSymbol) Then
                Return False
            End If

            ' Recall that when subsetting, we set the ValidMask in the correction to zero
            ' if every date/quote corresponding to this correction is in the all collection
            tCorrAll = CType(colAll.Item(tSym.sSymbol), CSymbolCorrection)
            ' Checking the count first keeps the loop below from indexing past the end of
            ' tCorrSub.atCorrections.
            If tCorrAll.nNumCorrections <> tCorrSub.nNumCorrections Then
                Return False
            End If

            For nIdx = 0 To tCorrAll.nNumCorrections - 1
                If tCorrAll.atCorrections(nIdx).tBar.CompareTo(tCorrSub.atCorrections(nIdx).tBar) <> 0 Then
                    Return False
                End If
            Next
        Next

        Return True
    End Function

    ''' <summary> Add the corrections in thw collection colToAdd to the collection colAddTo. 
    ''' If a symbol exist in both collection, the corrections in the latter is overwritten.</summary>
    Public Sub AddToCorrectionsCollection(ByVal colToAdd As SortedList, ByVal colAddTo As SortedList)
        Dim tCorrCol As CSymbolCorrection

        For Each tCorrCol In colToAdd.Values
            ' First see if the symbol exists in the dest. collection
            If colAddTo.Contains(tCorrCol.tSymbol.sSymbol) Then
                ' Removing first avoids the duplicate-key ArgumentException from SortedList.Add.
                ' The whole correction set for the symbol is replaced, not merged.
                colAddTo.Remove(tCorrCol.tSymbol.sSymbol)
            End If

            ' Now just add the new element
            colAddTo.Add(tCorrCol.tSymbol.sSymbol, tCorrCol)
        Next
    End Sub

    'Returns the average of a data array for the number of records given
    Public Function AverageArray(ByVal afData() As Single, ByVal nStartRec As Integer, ByVal nNumRecs As Integer) As Single
        Dim nIdx As Integer
        Dim fSum As Single

        ' Returns 0 for a null array, a zero count, or a range running past the end of the array.
        If afData Is Nothing OrElse nNumRecs = 0 OrElse nStartRec + nNumRecs > afData.Length Then
            Return 0
        End If

        For nIdx = nStartRec To nStartRec + nNumRecs - 1
            fSum += afData(nIdx)
        Next

        ' For example, data 1, 2, 3, 4 with start 1 and count 2 gives (2 + 3) / 2 = 2.5. The sum
        ' is kept as a Single, so long runs lose precision.
        Return fSum / nNumRecs

    End Function

    ' For a given date, ith Saturday and Sunday based, we will subtract it by the needed number
    ' of days to move it back to the most recent Friday. The most common usage of this function
    ' is for the Weekly database. All data in the Weekly database are filed using the date of
    ' the most recent Friday, regardless if that week has trade days on Saturday or not.
    Public Function MakeWeekDate(ByVal dDate As Date) As Date
        ' Saturday moves back one day and Sunday moves back two, both landing on Friday. Weekdays
        ' come back unchanged, and the time of day is kept.
        While dDate.DayOfWeek = DayOfWeek.Saturday OrElse dDate.DayOfWeek = DayOfWeek.Sunday
            dDate = dDate.AddDays(-1)
        End While

        Return dDate
    End Function

    Public Function IsMGSymbol(ByVal sSymbol As String) As Boolean
        If sSymbol.Length < 3 Then
            Return False
        End If

        Return sSymbol.Substring(0, 2).ToUpper = "FENTEDOR" AndAlso IsNumeric(sSymbol.Substring(2))
    End Function
    Public Function IsMGSectorSymbol(ByVal sSymbol As String) As Boolean
        If sSymbol.Length <> 3 Then
            Return False
        End If

        Return sSymbol.Substring(0, 2).ToUpper = "FENTEDOR" AndAlso IsNumeric(sSymbol.Substring(2))
    End Function
    Public Function IsMGGroupSymbol(ByVal sSymbol As String) As Boolean
        If sSymbol.Length <> 4 Then
            Return False
        End If

        Return sSymbol.Substring(0, 2).ToUpper = "FENTEDOR" AndAlso IsNumeric(sSymbol.Substring(2))
    End Function

    Public Function IsMGSubGroupSymbol(ByVal sSymbol As String) As Boolean
        If sSymbol.Length <> 5 Then
            Return False
        End If

        Return sSymbol.Substring(0, 2).ToUpper = "FENTEDOR" AndAlso IsNumeric(sSymbol.Substring(2))
    End Function

    ''' <summary>
    ''' Bars from oDBUpdates take priority. oDBCD is only asked for the bars still missing from the
    ''' budget, nMaxNumBars - nUpdatesNumBars. Returns False, leaving atBars and nNumBars untouched,
    ''' when neither source has data.
    ''' </summary>
    Public Function LoadDBHistory(ByVal oDBCD As CFileDatabase, ByVal oDBUpdates As CFileDatabase, _
                                  ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxNumBars As Integer, _
                                  ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim atCDBars() As TypeBar, nCDNumBars As Integer
        Dim atUpdatesBars() As TypeBar, nUpdatesNumBars As Integer
        Dim nIdx As Integer

        'Look for the history in the Updates first
        oDBUpdates.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars, atUpdatesBars, nUpdatesNumBars)

        'Sort our Updates bar array
        If nUpdatesNumBars > 0 Then Array.Sort(atUpdatesBars)

        'Now load whatever more we can from the database
        oDBCD.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars - nUpdatesNumBars, atCDBars, nCDNumBars)
        If nCDNumBars = 0 And nUpdatesNumBars = 0 Then
            Return False
        Else
            'We have data from Updates. We use that data as base and strip off
            'the CD data so that it doesn't overlap with the Updates data
            If nUpdatesNumBars > 0 And nCDNumBars > 0 Then
                ' The search on atCDBars needs them ascending, but only the Updates bars are
                ' sorted here. nCDNumBars is reused as the count of database bars kept, which are
                ' those dated before the first Updates bar. For example, with database days 1 to 5
                ' and Updates starting on day 4, the search returns 3, so days 1 to 3 are kept.
                nCDNumBars = Array.BinarySearch(atCDBars, atUpdatesBars(0))
                If nCDNumBars < 0 Then
                    nCDNumBars = Not nCDNumBars
                End If
            End If

            ' Database bars come first and Updates bars follow, so the result stays ascending as
            ' long as both parts were.
            nNumBars = nCDNumBars + nUpdatesNumBars
            ReDim atBars(nNumBars - 1)

            'Copy the data from the database first
            For nIdx = 0 To nCDNumBars - 1
                atBars(nIdx) = atCDBars(nIdx)
            Next

            For nIdx = 0 To nUpdatesNumBars - 1
                atBars(nCDNumBars + nIdx) = atUpdatesBars(nIdx)
            Next

            'No need for atCDBars anymore
            atCDBars = Nothing
            atCDBars = Nothing

            atUpdatesBars = Nothing
            atUpdatesBars = Nothing

            Return (nNumBars > 0)
        End If
    End Function

    'Returns true if the symbol passed in is a primate continuous contract
    Public Function IsPrimateContinuousContract(ByVal sSymbol As String) As Boolean
        ' The "/" prefix is checked as is; the ".CC" suffix is matched in any case.
        Return sSymbol.StartsWith("/") OrElse sSymbol.ToUpper.EndsWith(".CC")
    End Function

    'Returns true if the symbol passed in is a Dalriza continuous contract
    Public Function IsDalrizaContinuousContract(ByVal tSymbol As TypeSymbol) As Boolean
        ' Both conditions must hold: a ".." ending on any type other than futures does not count.
        Return tSymbol.nType = CallaRo.enuSymbolType.enuFutureType AndAlso tSymbol.sSymbol.ToUpper.EndsWith("..")
    End Function

    Public Function GetPrimateContinuousContractBase(ByVal sSymbol As String) As String
        ' The "/" form is checked first, so "/ES.CC" returns "ES.CC". For example, "/ES" and
        ' "es.cc" give "ES" and "es". Any other symbol throws CPriviNix.
        If sSymbol.StartsWith("/") Then
            Return sSymbol.Substring(1)
        ElseIf sSymbol.ToUpper.EndsWith(".CC") Then
            Return sSymbol.Substring(0, sSymbol.Length - 3)
        Else
            Throw New CPriviNix(enuGardaRix.enuInvalidArgument, "Invalid continuous contract")
        End If
    End Function

    'Parses out the symbol name, month, and year from the Future contract name
    Public Function ParseFutureContract(ByVal sSymbol As String, ByRef sCommodity As String, ByRef sMonth As String, ByRef sYear As String) As Boolean
        ' The outputs are cleared first, so a False result, or a continuous contract, leaves the
        ' unused outputs empty.
        sYear = ""
        sMonth = ""
        sCommodity = ""

        ' For continuous contracts only sCommodity is filled in; month and year stay empty.
        If IsPrimateContinuousContract(sSymbol) Then
            sCommodity = GetPrimateContinuousContractBase(sSymbol)
            Return True
        ElseIf sSymbol.Length >= 3 Then
            ' The last character is taken as the year and the one before it as the month, for
            ' example "ESH5" gives "ES", "H", "5". Any symbol of 3 or more characters passes,
            ' whether or not it has this shape.
            sYear = sSymbol.Substring(sSymbol.Length - 1)
            sMonth = sSymbol.Substring(sSymbol.Length - 2, 1)
            sCommodity = sSymbol.Substring(0, sSymbol.Length - 2)
            Return True
        Else
            Return False
        End If

    End Function
End Module
