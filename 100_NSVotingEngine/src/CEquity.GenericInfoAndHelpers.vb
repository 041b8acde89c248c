' Holds plain data classes for signals, orders, positions and their legs, plus helpers for the
' CEquity simulation. The helpers load an optimisation summary CSV into a DataTable, build
' composite string keys, look up dates in sorted arrays, enumerate subsets and fetch data
' providers through a keyed cache. GetDP fills mcolDPs and asks RunningLowOnMemory before each
' insert; that method sets the shared mbLowMemory flag, which turns caching off and on as memory
' changes. FindDate and RunningLowOnMemory keep Static locals, so their results depend on earlier
' calls on the same instance.
Imports CallaRo
Imports PelviLix

Partial Public Class CEquity
  Implements IDisposable
  Implements IDPCache

  Public Class CGenericSignalInfo
    Public Symbol As String
    Public Country As String
    Public Exchange As String
    Public SymbolType As enuSymbolType

    ''' <summary>
    ''' BaseSymbol only becomes part of the GetKey value when BaseSymbolType is eSpread or eFuture.
    ''' </summary>
    Public BaseSymbol As String
    Public BaseSymbolType As enuSymbolType

    Public SignalDate As Date
    Public Signal As enuSignals
    Public Strategies As SortedSet(Of String)
  End Class

  Public Class CGenericOrderInfo
    Public Symbol As String
    Public Country As String
    Public Exchange As String
    Public SymbolType As enuSymbolType
    Public Shares As Integer
    Public OrderType As IOrder.enuOrderType
    Public OrderEvent As IOrder.enuOrderEvent

    Public Investment As Double
    Public ForceClosePositon As Boolean
    Public UsedForHedging As Boolean
    Public Strategy As String
    Public MarketState As String

    Public Info As String

    ''' <summary>
    ''' The constructor creates this list empty, so callers can add legs without a null check.
    ''' </summary>
    Public Legs As List(Of CGenericOrderLeg)

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
      Symbol = sSymbol
      Country = sCountry
      Exchange = sExchange
      SymbolType = nSymbolType
      Legs = New List(Of CGenericOrderLeg)
    End Sub
  End Class

  ''' <summary>
  ''' The constructor sets only the instrument identity; action, type, price and amounts keep their
  ''' defaults (0 or the first enum value) until the caller fills them.
  ''' </summary>
  Public Class CGenericOrderLeg
    Public Symbol As String
    Public Country As String
    Public Exchange As String
    Public SymbolType As enuSymbolType
    Public Action As IOrder.enuOrderAction
    Public OrderType As IOrder.enuOrderType
    Public OrderEvent As IOrder.enuOrderEvent

    Public Shares As Integer
    Public Price As Double
    Public Investment As Double
    Public Percentage As Single

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
      Symbol = sSymbol
      Country = sCountry
      Exchange = sExchange
      SymbolType = nSymbolType
    End Sub
  End Class

  Public Class CGenericPositionInfo
    Public Symbol As String
    Public Country As String
    Public Exchange As String
    Public SymbolType As enuSymbolType

    Public BaseSymbol As String
    Public BaseSymbolType As enuSymbolType

    Public UsedForHedging As Boolean
    Public IsLong As Boolean

    Public EntryDate As Date
    Public Shares As Integer
    Public Investment As Double
    Public PercOfBP As Double
    Public Strategy As String
    Public MarketState As String
    Public HasOptions As Boolean

    Public Legs As List(Of CGenericPositionLeg)

    ''' <summary>
    ''' Besides identity, the constructor fixes the base instrument and the hedging flag and starts
    ''' with no legs; the remaining fields are filled by the caller.
    ''' </summary>
    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sBaseSymbol As String, ByVal nBaseSymbolType As enuSymbolType, ByVal bUsedForHedging As Boolean)
      Symbol = sSymbol
      Country = sCountry
      Exchange = sExchange
      SymbolType = nSymbolType

      BaseSymbol = sBaseSymbol
      BaseSymbolType = nBaseSymbolType

      UsedForHedging = bUsedForHedging
      Legs = New List(Of CGenericPositionLeg)
    End Sub
  End Class

  Public Class CGenericPositionLeg
    Public Symbol As String
    Public Country As String
    Public Exchange As String
    Public SymbolType As enuSymbolType

    Public EntryDate As Date
    Public EntryPrice As Double

    Public LastPrice As Double
    Public LastStockPrice As Double
    Public Shares As Integer
    Public OrderType As IOrder.enuOrderType
    Public OrderEvent As IOrder.enuOrderEvent
    Public Investment As Double
    Public Commissions As Double
    Public TradeId As Integer

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
      Symbol = sSymbol
      Country = sCountry
      Exchange = sExchange
      SymbolType = nSymbolType
    End Sub
  End Class

  ''' <summary>
  ''' Expected layout: a summary header line, one matching value line, one skipped line, the column
  ''' header line, then data rows. When the file is missing, Nothing is returned and sReportInfo
  ''' keeps the caller's value, because it is cleared only after the existence check.
  ''' </summary>
  Friend Shared Function AutomaticATS_LoadSummaryReportData(ByVal sMethodName As String, ByVal nScoringMethod As CITSMethod.enuScalarMethod, ByVal nReportType As CITSMethod.enuAutoOptimizeFor, ByRef sReportInfo As String) As DataTable
    Dim sFileName As String
    Dim asHeader() As String
    Dim asValues() As String
    Dim sLineIn As String
    Dim dtReportData As DataTable
    Dim i As Integer
    Dim aoRowArr() As Object

    sFileName = AutomaticATS_GetSummaryReportFileName(sMethodName, nScoringMethod, nReportType)
    If Not IO.File.Exists(sFileName) Then Return Nothing


    dtReportData = New DataTable

    sReportInfo = String.Empty

    Using oFileReader As New IO.StreamReader(sFileName)
      asHeader = oFileReader.ReadLine.Split(","c)
      asValues = oFileReader.ReadLine.Split(","c)
      For i = 0 To asHeader.Length - 1
        ' Pairs are written as "Name:Value" and joined by ", ", with a line break after every
        ' fifth pair; with 7 headers this gives "A:1, B:2, C:3, D:4, E:5, " then a new line and
        ' "F:6, G:7". The value line needs at least as many fields as the header.
        sReportInfo &= asHeader(i) & ":" & asValues(i)
        If i < asHeader.Length - 1 Then
          sReportInfo &= ", "
          If (i + 1) Mod 5 = 0 Then sReportInfo &= vbCrLf
        End If
      Next
      'Skip one empty line
      oFileReader.ReadLine()

      asHeader = oFileReader.ReadLine.Split(","c)
      For Each sColumn As String In asHeader
        ' The match is case-sensitive: any header containing "Score" or "Used" becomes a Single
        ' column (CSng(Nothing).GetType is System.Single), and every other header becomes a String
        ' column.
        If sColumn.Contains("Score") OrElse sColumn.Contains("Used") Then
          dtReportData.Columns.Add(sColumn, CSng(Nothing).GetType)
        Else
          dtReportData.Columns.Add(sColumn, String.Empty.GetType)
        End If
      Next

      ' One buffer sized to the header count is reused for every row; Rows.Add takes its values
      ' into a new DataRow.
      ReDim aoRowArr(asHeader.Length - 1)

      While Not oFileReader.EndOfStream
        sLineIn = oFileReader.ReadLine
        ' Blank lines anywhere in the data section are ignored rather than turned into empty rows.
        If sLineIn = String.Empty Then
          Continue While
        End If

        asValues = sLineIn.Split(","c)

        For i = 0 To asValues.Length - 1
          ' Numeric text is parsed with US formatting; when the row is added, the DataTable
          ' converts each value to its column's type.
          If IsNumeric(asValues(i)) Then
            aoRowArr(i) = StringToNumericUS(asValues(i))
          Else
            aoRowArr(i) = asValues(i)
          End If
        Next

        dtReportData.Rows.Add(aoRowArr)
      End While
    End Using

    Return dtReportData
  End Function

  ''' <summary>
  ''' Tolerance in days that FindDateBinarySearch applies to the difference of two ToOADate values,
  ''' so nearly equal timestamps count as the same date.
  ''' </summary>
  Private Const DATE_EPSILON As Double = 5.787037037037037E-06

  ''' <summary>
  ''' Set by RunningLowOnMemory; while it is True, GetDP still returns providers but stops adding
  ''' them to mcolDPs.
  ''' </summary>
  Private mbLowMemory As Boolean

  Private ReadOnly moRandomGenerator As New System.Random()

  ''' <summary>
  ''' Both bounds are inclusive, because Random.Next excludes its upper bound; (1, 6) yields 1 to 6.
  ''' One generator serves every call, so consecutive calls continue the same sequence.
  ''' </summary>
  Private Function RandomNumber(ByVal min As Integer, ByVal max As Integer) As Integer
    Return moRandomGenerator.Next(min, max + 1)
  End Function

  ''' <summary>
  ''' Builds one group per distinct Symbol, using the default case-sensitive string comparer, and
  ''' appends each state to its group in input order. An empty input gives an empty list.
  ''' </summary>
  Private Function GetMarketStatesGrouped(ByVal listMarketStates As List(Of CITSMarketState)) As List(Of CMarketStatesGroup)
    Dim dictGroups As Dictionary(Of String, CMarketStatesGroup)
    Dim group As CMarketStatesGroup

    dictGroups = New Dictionary(Of String, CMarketStatesGroup)

    For Each oGenericMarketState As CITSMarketState In listMarketStates
      If dictGroups.TryGetValue(oGenericMarketState.Symbol, group) = False Then
        group = New CMarketStatesGroup
        group.GroupName = oGenericMarketState.Symbol
        dictGroups.Add(oGenericMarketState.Symbol, group)
      End If

      group.MarketStates.Add(oGenericMarketState)
    Next

    Return dictGroups.Values.ToList
  End Function

  ''' <summary>
  ''' Collects the distinct Symbol values in the order of the view's rows; ArrayList.Contains
  ''' compares case-sensitively, so "abc" and "ABC" both appear. An empty view gives a zero-length
  ''' array, because ReDim to -1 creates no elements.
  ''' </summary>
  Private Function GetSymbols(ByVal dvView As DataView) As String()
    Dim oList As New ArrayList
    Dim i As Integer
    Dim sSymbols() As String

    For i = 0 To dvView.Count - 1
      If oList.Contains(CStr(dvView(i).Row("Symbol"))) = False Then
        oList.Add(CStr(dvView(i).Row("Symbol")))
      End If
    Next
    ReDim sSymbols(oList.Count - 1)
    For i = 0 To oList.Count - 1
      sSymbols(i) = CStr(oList(i))
    Next
    Return sSymbols
  End Function

  ''' <summary>
  ''' Tuned for callers that step forward through dates. The Static index is kept per CEquity
  ''' instance across all arrays passed in. A hit at the last index, or at the one after it, returns
  ''' without searching; otherwise a binary search runs, and its result, -1 included, becomes the
  ''' new starting point.
  ''' </summary>
  Private Function FindDate(ByVal dDate As Date, ByVal adDate() As Date) As Integer
    Static nLastIndex As Integer

    ' The fast path requires nLastIndex > 0, so a match at index 0 always goes through the binary
    ' search. Both comparisons use exact equality, unlike the epsilon test in the search.
    If nLastIndex > 0 And nLastIndex <= adDate.Length - 1 Then
      If adDate(nLastIndex) = dDate Then Return nLastIndex
    End If
    If nLastIndex > 0 And nLastIndex + 1 <= adDate.Length - 1 Then
      If adDate(nLastIndex + 1) = dDate Then
        nLastIndex = nLastIndex + 1
        Return nLastIndex
      End If
    End If

    nLastIndex = FindDateBinarySearch(dDate, 0, adDate.Length - 1, adDate)
    Return nLastIndex
  End Function

  ''' <summary>
  ''' Requires adDate sorted ascending. When no entry lies within DATE_EPSILON, the recursion ends
  ''' with nEnd &lt; nStart, and nStart - 1 is the index of the last date before dDate, or -1 when
  ''' dDate precedes all. Example: in [1,3,5], searching 4 checks mid 1, then 2, and returns 1.
  ''' </summary>
  Private Function FindDateBinarySearch(ByVal dDate As Date, ByVal nStart As Integer, ByVal nEnd As Integer, ByVal adDate() As Date) As Integer
    If nEnd < nStart Then
      FindDateBinarySearch = nStart - 1
    Else
      ' CInt rounds halves to even, so (2+3)/2 gives 2 and (3+4)/2 gives 4; either way nMid stays
      ' between nStart and nEnd.
      Dim nMid As Integer = CInt((nEnd + nStart) / 2)
      If Math.Abs(dDate.ToOADate - adDate(nMid).ToOADate) < DATE_EPSILON Then
        FindDateBinarySearch = nMid
      ElseIf dDate < adDate(nMid) Then
        FindDateBinarySearch = FindDateBinarySearch(dDate, nStart, nMid - 1, adDate)
      ElseIf dDate > adDate(nMid) Then
        FindDateBinarySearch = FindDateBinarySearch(dDate, nMid + 1, nEnd, adDate)
      End If
    End If
  End Function

  ''' <summary>
  ''' Reverse lookup from value to key, ignoring case. All keys must be Integer or the loop's cast
  ''' fails. If several entries share the symbol, which key comes back depends on Hashtable
  ''' enumeration order; -1 means no match.
  ''' </summary>
  Private Function GetKeyForSymbol(ByVal oHashTable As Hashtable, ByVal sSymbol As String) As Integer
    Dim nKey As Integer

    For Each nKey In oHashTable.Keys
      If StrComp(CStr(oHashTable(nKey)), sSymbol, CompareMethod.Text) = 0 Then Return nKey
    Next
    Return -1
  End Function

  ''' <summary>
  ''' All four GetKey overloads and GetDP start with the same prefix
  ''' "Symbol-Country-Exchange-SymbolType-BaseSymbolType", with the base symbol appended only for
  ''' spread and future bases. As a result, keys for the same instrument match across orders,
  ''' entries, positions, signals and the DP cache.
  ''' </summary>
  Friend Shared Function GetKey(ByVal oEquityOrder As CEquityOrder, ByVal bUniqueForResults As Boolean, ByVal bIncludeStrategy As Boolean) As String
    Dim sKey As String

    sKey = oEquityOrder.sSymbol & "-" & oEquityOrder.sCountry & "-" & oEquityOrder.sExchange & "-" & CInt(oEquityOrder.nSymbolType) & "-" & CInt(oEquityOrder.nBaseSymbolType)
    If oEquityOrder.nBaseSymbolType = enuSymbolType.eSpread OrElse oEquityOrder.nBaseSymbolType = enuSymbolType.eFuture Then sKey = sKey & "-" & oEquityOrder.sBaseSymbol
    If bUniqueForResults Then
      ' The trade-on-X identity is appended with no separator in front, for example "ABC-US-X-1-0"
      ' followed directly by "XYZ-US-X-3". The strategy suffix is only added when both flags are
      ' set.
      If oEquityOrder.oTradeOnSymbolX IsNot Nothing Then sKey = sKey & oEquityOrder.oTradeOnSymbolX.sSymbol & "-" & oEquityOrder.oTradeOnSymbolX.sCountry & "-" & oEquityOrder.oTradeOnSymbolX.sExchange & "-" & CInt(oEquityOrder.oTradeOnSymbolX.nSymbolType)
      If bIncludeStrategy Then sKey = sKey & "-" & oEquityOrder.sStrategy
    End If
    Return sKey
  End Function

  Private Function GetKey(ByVal oEntry As CEntryDetails, ByVal bUniqueForResults As Boolean, ByVal bIncludeStrategy As Boolean) As String
    Dim sKey As String

    sKey = oEntry.Symbol & "-" & oEntry.Country & "-" & oEntry.Exchange & "-" & CInt(oEntry.SymbolType) & "-" & CInt(oEntry.BaseSymbolType)
    If oEntry.BaseSymbolType = enuSymbolType.eSpread OrElse oEntry.BaseSymbolType = enuSymbolType.eFuture Then sKey = sKey & "-" & oEntry.BaseSymbol
    If bUniqueForResults Then
      If oEntry.oTradeOnSymbolX IsNot Nothing Then sKey = sKey & oEntry.oTradeOnSymbolX.sSymbol & "-" & oEntry.oTradeOnSymbolX.sCountry & "-" & oEntry.oTradeOnSymbolX.sExchange & "-" & CInt(oEntry.oTradeOnSymbolX.nSymbolType)
      If bIncludeStrategy Then sKey = sKey & "-" & oEntry.sStrategy
    End If
    Return sKey
  End Function

  ''' <summary>
  ''' The X identity is appended only when it differs from the position's own symbol
  ''' (case-sensitive). The format equals the CEquityOrder overload with bUniqueForResults True and
  ''' bIncludeStrategy False.
  ''' </summary>
  Private Function GetKey(ByVal oPosInfo As CGenericPositionInfo, ByVal sSymbolX As String, ByVal sCountryX As String, ByVal sExchangeX As String, ByVal nSymbolTypeX As enuSymbolType) As String
    Dim sKey As String

    sKey = oPosInfo.Symbol & "-" & oPosInfo.Country & "-" & oPosInfo.Exchange & "-" & CInt(oPosInfo.SymbolType) & "-" & CInt(oPosInfo.BaseSymbolType)
    If oPosInfo.BaseSymbolType = enuSymbolType.eSpread OrElse oPosInfo.BaseSymbolType = enuSymbolType.eFuture Then sKey = sKey & "-" & oPosInfo.BaseSymbol
    If oPosInfo.Symbol <> sSymbolX Then sKey = sKey & sSymbolX & "-" & sCountryX & "-" & sExchangeX & "-" & CInt(nSymbolTypeX)
    Return sKey
  End Function

  ''' <summary>
  ''' Signals are keyed by instrument only, so every strategy signalling on one instrument shares
  ''' one key.
  ''' </summary>
  Private Function GetKey(ByVal oSignalInfo As CGenericSignalInfo) As String
    Dim sKey As String

    sKey = oSignalInfo.Symbol & "-" & oSignalInfo.Country & "-" & oSignalInfo.Exchange & "-" & CInt(oSignalInfo.SymbolType) & "-" & CInt(oSignalInfo.BaseSymbolType)
    If oSignalInfo.BaseSymbolType = enuSymbolType.eSpread OrElse oSignalInfo.BaseSymbolType = enuSymbolType.eFuture Then sKey = sKey & "-" & oSignalInfo.BaseSymbol
    Return sKey
  End Function

  ''' <summary>
  ''' Builds the cache key from the base prefix alone, so orders that differ only by trade-on
  ''' contract or strategy share one cached provider. The work is then delegated with this
  ''' instance's manager, signal watch and cache.
  ''' </summary>
  Private Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sBaseSymbol As String, ByVal nBaseSymbolType As enuSymbolType, ByVal oTradeOnSymbolX As CSymbolX, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase Implements IDPCache.GetDP
    Dim sDPKey As String

    sDPKey = sSymbol & "-" & sCountry & "-" & sExchange & "-" & CInt(nSymbolType) & "-" & CInt(nBaseSymbolType)
    If nBaseSymbolType = enuSymbolType.eSpread OrElse nBaseSymbolType = enuSymbolType.eFuture Then sDPKey = sDPKey & "-" & sBaseSymbol
    Return GetDP(sSymbol, sCountry, sExchange, nSymbolType, oTradeOnSymbolX, nPeriodicity, nCompression, sDPKey, moDPManager, moSignalWatch, mcolDPs)
  End Function

  ''' <summary>
  ''' On a cache miss, the progress text is changed briefly; the Finally block restores it and its
  ''' lock flag even when Nothing is returned early. Option data is attached lazily to a cached or
  ''' new provider when the instrument actually traded is an option.
  ''' </summary>
  Private Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTradeOnSymbolX As CSymbolX, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sDPKey As String, ByVal oDPManager As IOTDPMgr, ByVal oSignalWatch As IOTSignalWatch, ByVal colDPs As SortedList(Of String, CNSDPBase)) As CNSDPBase
    Dim bLowMemory As Boolean
    Dim sProcessMajor As String
    Dim bLockProcessMajor As Boolean
    Dim oDP As CNSDPBase = Nothing
    Dim oRTData As IOTRTData = Nothing

    If Not colDPs.ContainsKey(sDPKey) Then
      sProcessMajor = goProcess.ProcessMajor
      bLockProcessMajor = goProcess.LockProcessMajor
      goProcess.LockProcessMajor = False
      Try
        goProcess.ProcessMajor = TL("%1: Loading data for symbol '%2'.", sProcessMajor, sSymbol)
        oDP = CType(oDPManager.GetDataReference(sSymbol, sCountry, sExchange, nSymbolType, Nothing, nPeriodicity, nCompression, False, oRTData), CNSDPBase)
        ' Nothing is cached on failure, so a later call for the same key asks the manager again.
        If oDP Is Nothing Then Return Nothing
        ' The cache keeps the result of Copy over all NumRec records, not the reference handed out
        ' by the manager; the real-time reference is freed right after, and calculations are
        ' removed from the kept object.
        oDP = CType(CType(oDP, COTDPBase).Copy(oDP.NumRec), COTDPBase)
        If oRTData IsNot Nothing Then oDPManager.FreeDataReference(oRTData)
        CType(oDP, COTDPBase).RemoveCalculations(True)

        ' Under low memory the provider is still returned but not stored, so every later request
        ' for this key reloads it until memory recovers.
        bLowMemory = RunningLowOnMemory("ProcessOrder", sSymbol)
        If Not bLowMemory Then colDPs.Add(sDPKey, oDP)
      Finally
        goProcess.ProcessMajor = sProcessMajor
        goProcess.LockProcessMajor = bLockProcessMajor
      End Try
    Else
      oRTData = Nothing
      oDP = colDPs(sDPKey)
    End If

    ' Option data is loaded once per provider: for a trade-on contract its type decides, otherwise
    ' the requested symbol's type does.
    If oDP.OptionData Is Nothing Then
      If (oTradeOnSymbolX IsNot Nothing AndAlso oTradeOnSymbolX.nSymbolType = enuSymbolType.eOption) OrElse (oTradeOnSymbolX Is Nothing AndAlso nSymbolType = enuSymbolType.eOption) Then
        oDP.OptionData = goOptionsDataManager.LoadOptionable(sSymbol, sCountry, sExchange, nSymbolType)
      End If
    End If

    Return oDP
  End Function

  ''' <summary>
  ''' Every 100th call (counts 0, 100, 200, ...) forces a full collection and a check. Between
  ''' those, a check runs only while memory is not already flagged low, so a low state lasts until
  ''' the next forced check. The Static flag logs each change of state once.
  ''' </summary>
  Private Function RunningLowOnMemory(ByVal sSource As String, ByVal sSymbol As String) As Boolean
    Static nCallCount As Integer
    Static bLowMemoryLogged As Boolean
    Dim nAvailableMB As Integer
    Dim nConsumedMB As Integer
    Dim bForceCheck As Boolean

    If nCallCount Mod 100 = 0 Then
      GC.Collect()
      GC.WaitForPendingFinalizers()
      bForceCheck = True
    End If
    nCallCount = nCallCount + 1

    If Not mbLowMemory Or bForceCheck Then
      If goGlobals.Utility.RunningLowOnMemory(False, nAvailableMB, nConsumedMB) Then
        GC.Collect()
        GC.WaitForPendingFinalizers()
        If Not bLowMemoryLogged Then
          modOTError.Log("{0}: Running low on memory (Available={1} Mb, Consumed={2} Mb){3}Caching DPs in memory disabled from this point forward (Symbol={4}, NumCached={5}", sSource, nAvailableMB, nConsumedMB, vbCrLf, sSymbol, mcolDPs.Count)
          bLowMemoryLogged = True
        End If
        mbLowMemory = True
      Else
        mbLowMemory = False
        If bLowMemoryLogged Then
          modOTError.Log("{0}: Low memory condition improved (Available={1} Mb, Consumed={2} Mb){3}Caching DPs in memory re-enabled from this point forward (Symbol={4}, NumCached={5}", sSource, nAvailableMB, nConsumedMB, vbCrLf, sSymbol, mcolDPs.Count)
          bLowMemoryLogged = False
        End If
      End If
    End If

    Return mbLowMemory
  End Function

  ''' <summary>
  ''' Enumerates every non-empty subset by counting masks 1 to 2^n - 1, with bit i selecting
  ''' listStrings(i). For {"A","B","C"}, mask 5 (binary 101) gives ["A","C"], and 7 lists come back
  ''' in total. Each subset keeps input order, and an empty input returns an empty list.
  ''' </summary>
  Private Function GetAllStringCombinations(ByVal listStrings As List(Of String)) As List(Of List(Of String))
    Dim nCount As Integer = listStrings.Count
    Dim nMaxMask As Integer = (1 << nCount) - 1
    Dim listCombinations As New List(Of List(Of String))

    For nMask As Integer = 1 To nMaxMask
      Dim listCombination As New List(Of String)
      For nIndex As Integer = 0 To nCount - 1
        Dim nBit As Integer = 1 << nIndex
        If (nMask And nBit) = nBit Then listCombination.Add(listStrings(nIndex))
      Next
      listCombinations.Add(listCombination)
    Next

    Return listCombinations
  End Function

  ''' <summary>
  ''' Shows the contract actually traded: a short description for an option trade-on contract, the
  ''' plain trade-on symbol for other types, and the order's own symbol when there is no trade-on
  ''' contract.
  ''' </summary>
  Private Function GetDisplaySymbol(ByVal oEquityOrder As CEquityOrder) As String
    If oEquityOrder.oTradeOnSymbolX IsNot Nothing Then
      If oEquityOrder.oTradeOnSymbolX.nSymbolType = enuSymbolType.eOption Then
        Return OptionContractDescriptionShort(oEquityOrder.oTradeOnSymbolX.sSymbol, True, False)
      Else
        Return oEquityOrder.oTradeOnSymbolX.sSymbol
      End If
    Else
      Return oEquityOrder.sSymbol
    End If
  End Function


  ''' <summary>
  ''' Quote snapshot for one symbol and date. The two-argument constructor leaves all prices and the
  ''' volume at 0, which ValidQuotes treats as invalid.
  ''' </summary>
  Private Class CSymbolPrice
    Public Symbol As String
    Public PriceDate As Date
    Public Last As Single
    Public Volume As Single
    Public Bid As Single
    Public Ask As Single

    Public Sub New(ByVal sSymbol As String, ByVal dPriceDate As Date)
      Symbol = sSymbol
      PriceDate = dPriceDate
    End Sub

    Public Sub New(ByVal sSymbol As String, ByVal dPriceDate As Date, ByVal fLast As Single, ByVal fVolume As Single, ByVal fBid As Single, ByVal fAsk As Single)
      Symbol = sSymbol
      PriceDate = dPriceDate
      Last = fLast
      Volume = fVolume
      Ask = fAsk
      Bid = fBid
    End Sub


    ''' <summary>
    ''' Bid/ask modes need volume above 0 and both sides non-zero; all other modes need volume above
    ''' 0 and a non-zero last price.
    ''' </summary>
    Public ReadOnly Property ValidQuotes(ByVal nPriceSetting As enuOptionsSimData) As Boolean
      Get
        Select Case nPriceSetting
          Case enuOptionsSimData.eBidAskMid, enuOptionsSimData.eBidAskMag
            Return Volume > 0 AndAlso Ask <> 0 AndAlso Bid <> 0
          Case Else
            Return Volume > 0 AndAlso Last <> 0
        End Select
      End Get
    End Property

    ''' <summary>
    ''' Mid mode example: bid 1.00 and ask 1.20 give 1.10. In the other bid/ask mode, long entries
    ''' and short exits fill at the ask, while long exits and short entries fill at the bid.
    ''' </summary>
    Public Function GetPrice(ByVal nPriceSetting As enuOptionsSimData, ByVal bLong As Boolean, ByVal bExit As Boolean) As Single
      If nPriceSetting = enuOptionsSimData.eBidAskMid Then
        'Mid-quotes
        Return (Bid + Ask) / 2
      ElseIf nPriceSetting = enuOptionsSimData.eBidAskMag Then
        'Mag +1/1 (At the money)
        If bLong Then
          If bExit Then
            Return Bid
          Else
            Return Ask
          End If
        Else
          If bExit Then
            Return Ask
          Else
            Return Bid
          End If
        End If
      Else
        'Default to last
        Return Last
      End If
    End Function

    ''' <summary>
    ''' Clears all four values first (Nothing is 0 for Single), so a failed date lookup leaves a
    ''' quote that ValidQuotes rejects. On success, the model close is used for last, bid and ask,
    ''' with volume 1, which passes ValidQuotes in every mode whenever the close is non-zero.
    ''' </summary>
    Public Sub FillModelDataPrice(ByVal dMarketDate As Date, ByVal oDP As CNSDPBase, ByVal oLogFile As System.IO.StreamWriter)
      Dim oModelDataContract As IOptionContract
      Dim lDateIndex As Integer

      Last = Nothing
      Bid = Nothing
      Ask = Nothing
      Volume = Nothing

      lDateIndex = oDP.FindRecordByDate(dMarketDate)
      ' Any index outside 0 to NumRec - 1, including a negative "not found" result, counts as no
      ' record; a log line is written only when a writer is supplied.
      If lDateIndex < 0 OrElse lDateIndex > oDP.NumRec - 1 Then
        If Not oLogFile Is Nothing Then oLogFile.WriteLine(String.Format("{0} - Failed to get a DP record for market date {1} in order to fill the model data price for option contract {2}.", Now(), dMarketDate, Symbol))
        Exit Sub
      End If

      oModelDataContract = oDP.OptionData.GetHistOptionContract(Symbol)
      If oModelDataContract Is Nothing Then
        'If no contract was found we will attempt to build a model based on the contract's symbol
        oModelDataContract = oDP.OptionData.BuildHistContractFromOptionSymbol(Symbol)
      End If

      Last = oModelDataContract.HistClose(oDP, lDateIndex)
      Bid = Last
      Ask = Last
      Volume = 1
    End Sub
  End Class

  ''' <summary>
  ''' ValidQuotes starts False and Orders starts empty; both are filled by the caller.
  ''' </summary>
  Private Class CSymbolOrders
    Public Symbol As String
    Public ValidQuotes As Boolean
    Public Orders As List(Of CEquityOrder)

    Public Sub New(ByVal sSymbol As String)
      Symbol = sSymbol
      Orders = New List(Of CEquityOrder)
    End Sub
  End Class

  ''' <summary>
  ''' The first constructor prepares the market-state set but no orders, and the second sets orders,
  ''' trades and OptimalF but no set. AddMarketState needs both the set and EquityOrders, and
  ''' TryGetOrder needs ProcessOrders to have run.
  ''' </summary>
  Private Class CStrategyOrders
    Public Strategy As String
    Public EquityOrders() As CEquityOrder
    Public NumOrders As Integer
    Public TradesByTradeID As SortedList(Of Integer, CEquityOrder())
    Public OptimalF As Double

    Private moListMarketStates As HashSet(Of String)
    Private mcolOrders As Dictionary(Of String, CEquityOrder)

    Public Sub New(ByVal sStrategy As String)
      Strategy = sStrategy
      TradesByTradeID = New SortedList(Of Integer, CEquityOrder())
      moListMarketStates = New HashSet(Of String)
    End Sub

    Public Sub New(ByVal aoEquityOrders() As CEquityOrder, ByVal colTradesByTradeID As SortedList(Of Integer, CEquityOrder()), ByVal dOptimalF As Double)
      EquityOrders = aoEquityOrders
      NumOrders = aoEquityOrders.Length
      TradesByTradeID = colTradesByTradeID
      OptimalF = dOptimalF
    End Sub

    ''' <summary>
    ''' Repeated calls with the same state return at once. Otherwise the state is added to every
    ''' order's colMarketStates unless that order already has it.
    ''' </summary>
    Public Sub AddMarketState(ByVal sMarketState As String)
      If moListMarketStates.Contains(sMarketState) Then
        Exit Sub
      End If

      For Each oEquityOrder As CEquityOrder In EquityOrders
        If Not oEquityOrder.colMarketStates.Contains(sMarketState) Then oEquityOrder.colMarketStates.Add(sMarketState)
      Next

      moListMarketStates.Add(sMarketState)
    End Sub

    ''' <summary>
    ''' Rebuilds the lookup on each call, keyed "US-formatted date;symbol;1 for exit or 0 for entry"
    ''' and compared ignoring case. Two orders with the same date, symbol and exit flag make
    ''' Dictionary.Add throw.
    ''' </summary>
    Public Sub ProcessOrders()
      Dim sKey As String

      mcolOrders = New Dictionary(Of String, CEquityOrder)(System.StringComparer.CurrentCultureIgnoreCase)
      For Each oOrder As CEquityOrder In EquityOrders
        sKey = DateFormatToUS(oOrder.dDate) & ";" & oOrder.sSymbol & ";" & If(oOrder.bExit, "1", "0")
        mcolOrders.Add(sKey, oOrder)
      Next
    End Sub

    ''' <summary>
    ''' Builds the key exactly as ProcessOrders does, so the date and exit flag must match exactly,
    ''' while the symbol match ignores case.
    ''' </summary>
    Public Function TryGetOrder(ByVal dDate As Date, ByVal sSymbol As String, ByVal bExit As Boolean, ByRef oOrder As CEquityOrder) As Boolean
      Dim sKey As String

      sKey = DateFormatToUS(dDate) & ";" & sSymbol & ";" & If(bExit, "1", "0")

      Return mcolOrders.TryGetValue(sKey, oOrder)
    End Function
  End Class

  Private Class CSymbolStrategyOrders
    Public Symbol As String
    Public Strategy As String
    Public EquityOrders As SortedSet(Of CEquityOrder)
    Public TradesByTradeID As SortedList(Of Integer, CEquityOrder())

    Public Sub New(ByVal sSymbol As String, ByVal sStrategy As String)
      Symbol = sSymbol
      Strategy = sStrategy
      TradesByTradeID = New SortedList(Of Integer, CEquityOrder())
      ' The set is ordered by CEquityComparerEx(True); an order that this comparer rates equal to
      ' one already present is not added.
      EquityOrders = New SortedSet(Of CEquityOrder)(New CEquityComparerEx(True))
    End Sub
  End Class

  Private Class CParameterInfo
    Public Name As String
    Public Optimize As Boolean
    Public Min As Single
    Public Max As Single
    Public Inc As Single
    Public Fixed As Single

    Public Sub New(ByVal sName As String, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fInc As Single, ByVal fFixed As Single)
      Name = sName
      Optimize = bOptimize
      Min = fMin
      Max = fMax
      Inc = fInc
      Fixed = fFixed
    End Sub
  End Class

  ''' <summary>
  ''' The arrays run in parallel by index, and NumRec is kept separately from their lengths.
  ''' </summary>
  Private Class CHistory
    Public Symbol As String
    Public ArrDate() As Date
    Public ArrOpen() As Single
    Public ArrHigh() As Single
    Public ArrLow() As Single
    Public ArrClose() As Single
    Public ArrVolume() As Single
    Public NumRec As Integer

    Public Sub New(ByVal sSymbol As String)
      Symbol = sSymbol
    End Sub
  End Class

  Private Class CTradeInfo
    Friend nTradeID As Integer
    Friend colTradesByID As SortedList(Of Integer, CEquityOrder())
    Friend dblTotalInvest As Double
    Friend dblEquity As Double
    Friend dblTotalShares As Double
    Friend dblNetProfit As Double
    Friend dMargin As Double
    Friend sSymbol As String
    Friend sCountry As String
    Friend sExchange As String
    Friend nSymbolType As enuSymbolType
    Friend sBaseSymbol As String
    Friend nBaseSymbolType As enuSymbolType
    Friend sStrategy As String
    Friend dDisplayEntryDate As Date
    Friend dEntryDate As Date
    Friend dblEntryPrice As Double
    Friend dblEntryShares As Double
    Friend nOrderType As IOrder.enuOrderType
    Friend dblPercOfBP As Double
    Friend dExitDate As Date
    Friend dDisplayExitDate As Date
    Friend nIndex As Integer
    Friend nLegID As Integer
    Friend aoLegs() As CTradeInfo
    Friend bLegTrade As Boolean

    ''' <summary>
    ''' Turns the target into a leg with no sub-legs and copies prices, amounts, dates, index, trade
    ''' id and identity. sExchange, the base symbol fields, sStrategy, the display dates,
    ''' dblPercOfBP and nLegID are left untouched, and colTradesByID is shared as the same list
    ''' object.
    ''' </summary>
    Public Sub CopyTradeIntoLeg(ByRef oLegTrade As CTradeInfo)
      With oLegTrade
        .bLegTrade = True
        .aoLegs = Nothing
        .dblEntryPrice = dblEntryPrice
        .dblEntryShares = dblEntryShares
        .dblEquity = dblEquity
        .dblNetProfit = dblNetProfit
        .dblTotalInvest = dblTotalInvest
        .dblTotalShares = dblTotalShares
        .dEntryDate = dEntryDate
        .nOrderType = nOrderType
        .dExitDate = dExitDate
        .dMargin = dMargin
        .nIndex = nIndex
        .nTradeID = nTradeID
        .sSymbol = sSymbol
        .sCountry = sCountry
        .nSymbolType = nSymbolType
        .colTradesByID = colTradesByID
      End With
    End Sub
  End Class

  Private Class CStatsInfo
    Friend nType As Short
    Friend nSign As Short
    Friend sName As String

    Public Sub New(ByVal sName As String, ByVal nType As Int16, ByVal nSign As Int16)
      Me.sName = sName
      Me.nType = nType
      Me.nSign = nSign
    End Sub
  End Class

  ''' <summary>
  ''' PercFullyInvested and Investment start as NaN to mark "not yet computed"; test them with
  ''' Double.IsNaN, because NaN never compares equal to NaN.
  ''' </summary>
  Private Class CMarketStateEquityOrder
    Public MarketState As String
    Public Order As CEquityOrder
    Public AllocationMethods As List(Of CSimulationMethodBase)
    Public PercFullyInvested As Double
    Public Investment As Double

    Public Sub New(ByVal sMarketState As String, ByVal oOrder As CEquityOrder)
      MarketState = sMarketState
      Order = oOrder
      AllocationMethods = New List(Of CSimulationMethodBase)
      PercFullyInvested = Double.NaN
      Investment = Double.NaN
    End Sub
  End Class

  ''' <summary>
  ''' Links one entry order back to the market-state collection it belongs to.
  ''' </summary>
  Private Class CMarketStateOrder
    Public MarketStateOrders As CMarketStateOrders
    Public Order As CMarketStateEquityOrder

    Public Sub New(ByVal oMarketStateOrders As CMarketStateOrders, ByVal oOrder As CMarketStateEquityOrder)
      MarketStateOrders = oMarketStateOrders
      Order = oOrder
    End Sub
  End Class

  Partial Private Class CMarketStateOrders
    Public MarketState As CITSMarketState
    Public EntryOrders As List(Of CMarketStateEquityOrder)
    Public ExitOrders As List(Of CEquityOrder)
    Public TradesByTradeId As SortedList(Of Integer, CEquityOrder())
  End Class
End Class
