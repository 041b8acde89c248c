Imports CallaRo

''' <summary>
'''  Utility Class that allows to implement
'''  in memory RAM cache of datapoint data
'''  for previous days allowing to not have to fetch a datapoint
'''  Ever single time if the data already existis in ram.
'''  Since the Datapoint doe not return data reiliably from X days
'''  ago since Trading might being accopunted for when a new instrument
'''  is added we implement out own RAM cache strategy. THe logic is like
'''  this:
'''   - Cache any historical data for X days.
'''   - Cache an intraday array of data for the current day. If Mkt is
'''     closed the data cannot change. If the mkt is open we return the same
'''     array for 5 sec and then re-fetch.
'''
'''   This is especially usefull in Simulation or backtest patterns.
'''
'''   This class can be shared with other applications such as strategies.
'''   This class is .Net 4.5 specific.
'''
''' </summary>
Public Class CCustomDataCache

  ''' <summary>
  ''' For this long after a field's array was stored, it is served without asking the source series
  ''' whether it changed.
  ''' </summary>
  Private DATA_CACHE_TIMEOUT As TimeSpan = TimeSpan.FromSeconds(5) ' 5 sec
  ' IF the CacheDisabled property we will not update the class cache. This is just
  ' in case the Cache becomes contaminated/corrupted.
  Private mbCacheDisabled As Boolean
  'key=mainSymbol-maincountry-mainEx, key=symbol-country-exch-symboltype-per-comp, key=daterange
  Private mcolDataArrays As New SortedList(Of String, SortedList(Of String, DataArraysPC))

  ''' <summary>
  ''' Lock wait in milliseconds. AcquireWriterLock throws ApplicationException when it expires.
  ''' </summary>
  Private Const TIMEOUT As Integer = 10000  '10 s
  'That said, do most of the reading, or write most of the time? If most of your interaction is only reading from the 
  'shared data, ReaderWriterLock will usually be most efficient. If most of the accesses update the common data store,
  'then a simple Monitor will be more efficient about 75% of the time.
  Private moDataLock As New System.Threading.ReaderWriterLock()


  ' This class can have its cache temporally disabled.
  ' This is to avoid contamination with real time data
  ' that cannot be cached.
  Public Property CacheDisabled() As Boolean
    Get
      Return mbCacheDisabled
    End Get
    Set(ByVal bValue As Boolean)
      mbCacheDisabled = bValue
    End Set
  End Property

  ''' <summary>
  ''' Bit flags. enuFieldAll has every bit set. Only Open, High, Low, Last/Close and Volume are
  ''' fetched and cached; other fields get an array of zeros.
  ''' </summary>
  Public Enum enuField As Integer
    enuFieldOpen = 1
    enuFieldHigh = 2
    enuFieldLow = 4
    enuFieldLast = 8
    enuFieldPrevClose = 16
    enuFieldBid = 32
    enuFieldAsk = 64
    enuFieldVolume = 128
    enuFieldOpenInt = 256
    enuFieldTradeSize = 512
    enuFieldBidSize = 1024
    enuFieldAskSize = 2048
    enuFieldBidExchange = 4096
    enuFieldAskExchange = 8192
    enuFieldTradeTime = 16384
    enuField52WeekHigh = 32768
    enuField52WeekLow = 65536
    enuFieldNet = 131072
    enuFieldNetPct = 262144
    enuFieldBidIndicator = 524288
    enuFieldSymbolType = 1048576
    enuFieldExLast = 2097152 'To use in RTData  NSLivecontrol
    enuFieldClose = 4194304
    enuFieldBidTime = 8388608 'To use in RTData  NSLivecontrol
    enuFieldAskTime = 16777216 'To use in RTData  NSLivecontrol
    enuFieldAll = 2147483647
    Close = enuFieldClose
    futClosePrice = enuFieldClose
  End Enum

  ''' <summary>
  '''  What fields does a datapoint update instantly ?
  '''   Open,High,Low, Close, and Volume
  ''' </summary>
  Private Class DataArraysPC
    ' One Dictionary for each DataArraysPC, keyed by the date range
    ' of the data ("StartTicks-EndTicks"), case insensitive.
    Public Data As Generic.Dictionary(Of String, DataArrays) = New Generic.Dictionary(Of String, DataArrays)(StringComparer.CurrentCultureIgnoreCase)
  End Class

  ''' <summary>
  ''' One cached array per field. It stores the local time it was stored and the series LastUpdated
  ''' value at fetch time. Last and Close share one slot.
  ''' </summary>
  Private Class DataArrays
    Friend afClose() As Single
    Friend dCloseUpdated As DateTime
    Friend dCloseDPUpdated As DateTime
    Friend afHigh() As Single
    Friend dHighUpdated As DateTime
    Friend dHighDPUpdated As DateTime
    Friend afLow() As Single
    Friend dLowUpdated As DateTime
    Friend dLowDPUpdated As DateTime
    Friend afOpen() As Single
    Friend dOpenUpdated As DateTime
    Friend dOpenDPUpdated As DateTime
    Friend afVolume() As Single
    Friend dVolumeUpdated As DateTime
    Friend dVolumeDPUpdated As DateTime


    Public Function GetDataArray(ByVal nField As enuField) As Single()
      Select Case nField

        Case enuField.enuFieldOpen
          Return afOpen

        Case enuField.enuFieldHigh
          Return afHigh

        Case enuField.enuFieldLow
          Return afLow

        Case enuField.enuFieldLast, enuField.enuFieldClose
          Return afClose

        Case enuField.enuFieldVolume
          Return afVolume
      End Select

      Return Nothing

    End Function

    ''' <summary>
    ''' Unsupported fields give Date.MinValue, so their age always exceeds the cache timeout.
    ''' </summary>
    Public Function GetDataArrayLastUpdated(ByVal nField As enuField) As DateTime
      Select Case nField
        Case enuField.enuFieldOpen
          Return dOpenUpdated

        Case enuField.enuFieldHigh
          Return dHighUpdated

        Case enuField.enuFieldLow
          Return dLowUpdated

        Case enuField.enuFieldLast, enuField.enuFieldClose
          Return dCloseUpdated

        Case enuField.enuFieldVolume
          Return dVolumeUpdated
      End Select

      Return Date.MinValue
    End Function

    Public Function GetDataArrayDPLastUpdated(ByVal nField As enuField) As DateTime
      Select Case nField
        Case enuField.enuFieldOpen
          Return dOpenDPUpdated

        Case enuField.enuFieldHigh
          Return dHighDPUpdated

        Case enuField.enuFieldLow
          Return dLowDPUpdated

        Case enuField.enuFieldLast, enuField.enuFieldClose
          Return dCloseDPUpdated

        Case enuField.enuFieldVolume
          Return dVolumeDPUpdated
      End Select

      Return Date.MinValue
    End Function

    ''' <summary>
    ''' The local stamp is always the current time. Only the series stamp comes from the caller.
    ''' </summary>
    Public Sub SetDataArray(ByVal nField As enuField, ByRef afData() As Single, ByVal dDPUpdated As Date)
      Select Case nField
        Case enuField.enuFieldOpen
          afOpen = afData
          dOpenUpdated = Date.Now
          dOpenDPUpdated = dDPUpdated

        Case enuField.enuFieldHigh
          afHigh = afData
          dHighUpdated = Date.Now
          dHighDPUpdated = dDPUpdated

        Case enuField.enuFieldLow
          afLow = afData
          dLowUpdated = Date.Now
          dLowDPUpdated = dDPUpdated

        Case enuField.enuFieldLast, enuField.enuFieldClose
          afClose = afData
          dCloseUpdated = Date.Now
          dCloseDPUpdated = dDPUpdated

        Case enuField.enuFieldVolume
          afVolume = afData
          dVolumeUpdated = Date.Now
          dVolumeDPUpdated = dDPUpdated

      End Select

    End Sub

  End Class

  Public Sub New()
    mbCacheDisabled = False

  End Sub

  ' nField is not used right now. The whole DP data is cached.
  ' This will affect future cache design and implementation.
  Public Function GetData(ByVal oDP As CallaRo.CNSDPBase, ByVal sSymbol As String, ByVal sCountry As String, _
        ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal nField As enuField) As Single()

    ' Returns the requested field of another instrument, aligned record by record to the main
    ' series oDP. The result length always equals oDP.NumRec.
    Dim oCachedDPArray As SortedList(Of String, DataArraysPC) = Nothing
    Dim oDPFetch As COTDPBase
    Dim odataArray As DataArrays = Nothing
    Dim odataArrays As DataArraysPC = Nothing
    Dim afData() As Single
    Dim afResult() As Single
    Dim sKeyMainDP As String
    Dim sKeyParam As String
    Dim sKeyData As String
    Dim oDP2 As CNSDPBase
    Dim bRefetch As Boolean = False
    Dim bCacheDisabled As Boolean = mbCacheDisabled

    oDP2 = oDP ' Cast to base class to be able to use NumRec()

    ' Zero Record case
    If oDP2.NumRec = 0 Then
      ' An empty main series returns at once, without taking the lock or touching the cache.
      afResult = New Single(-1) {}
      Return afResult
    End If

    ' Lock the data before anything.
    ' This will prevent two threads to fetch the data of
    ' the same DP or add a new DP dictionary of DPs with
    ' the same key.
    moDataLock.AcquireWriterLock(TIMEOUT)

    ' The lock is taken before the Try so that a timeout does not reach ReleaseWriterLock for a
    ' lock that is not held.
    Try

      ' If no cache in use, do not look at the internal cache
      ' structures and just fetch from the DP.
      If Not bCacheDisabled Then

        ' Look for the DP data based on the main DP parameters [symbol,country, exchange, SymbolType],
        ' then within that DP dic for the secundary parameters [symbol2,contry2, exchange2, SymbolType, periodicity and compression)
        ' and at last look in the dic which contains symbol data keyed by date range
        sKeyMainDP = oDP2.Symbol & "-" & oDP2.Country & "-" & oDP2.Exchange & "-" & CStr(CInt(oDP2.SymbolType))
        ' The key uses the requested instrument plus the main series' periodicity and compression,
        ' because the result is aligned to the main series.
        sKeyParam = sSymbol & "-" & sCountry & "-" & sExchange & "-" & CInt(nSymbolType) & "-" & CInt(oDP2.Periodicity) & "-" & CInt(oDP2.Compression)
        ' Date range key from the first and last main ticks. Any new bar in the main series
        ' changes the key, so it starts a new entry.
        sKeyData = CType(oDP2.Date(0).Ticks, String) & "-" & CType(oDP2.Date(oDP2.NumRec - 1).Ticks, String)
        If mcolDataArrays.TryGetValue(sKeyMainDP, oCachedDPArray) Then ' Ex: find symbol containing the data requested
          If oCachedDPArray.TryGetValue(sKeyParam, odataArrays) Then
            ' Find out if this range is just one day. If it is, then it is intraday
            ' and we need to look at another function
            If odataArrays.Data.Count > 2 Then
              ' Intraday case
              odataArrays.Data.Clear()
              ' Once more than two ranges have built up for one instrument, they are all dropped.
              ' Only the requested range is kept, empty, which forces a fetch.
              odataArray = New DataArrays
              odataArrays.Data.Add(sKeyData, odataArray)
            Else
              If odataArrays.Data.TryGetValue(sKeyData, odataArray) Then

                ' A field never stored here reads Date.MinValue, so it always takes the refetch
                ' path.
                If Date.Now.Subtract(odataArray.GetDataArrayLastUpdated(nField)) > DATA_CACHE_TIMEOUT Then
                  ' Re-Fetch the data only after a few sec.
                  bRefetch = True
                Else

                  afData = odataArray.GetDataArray(nField)

                  ' If data has already been requested for this DP and this particular field
                  ' then check the data again, and if the size looks good, use that data.
                  ' If the DP has received some new data, then we might have been updated and we
                  ' need to re fetch
                  If Not afData Is Nothing AndAlso afData.Length = oDP2.NumRec Then
                    ' The cached array is returned by reference. Writing into it changes what
                    ' later callers get.
                    Return afData
                  End If
                End If
              Else
                odataArray = New DataArrays
                ' Set the field array. Will be fetched later.
                odataArrays.Data.Add(sKeyData, odataArray)

              End If
            End If
          Else
            odataArrays = New DataArraysPC
            odataArray = New DataArrays
            ' Set the field array. Will be fetched later.
            odataArrays.Data.Add(sKeyData, odataArray)
            oCachedDPArray.Add(sKeyParam, odataArrays)
          End If
        Else
          oCachedDPArray = New SortedList(Of String, DataArraysPC)
          odataArrays = New DataArraysPC
          odataArray = New DataArrays
          ' Set the field array. Will be fetched later.
          odataArrays.Data.Add(sKeyData, odataArray)
          oCachedDPArray.Add(sKeyParam, odataArrays)
          mcolDataArrays.Add(sKeyMainDP, oCachedDPArray)
        End If

      End If

      ' Fetch the safe version of the DP
      oDPFetch = CType(oDP2.GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, oDP2.Periodicity, oDP2.Compression, True), COTDPBase)

      ' A missing or empty fetched series yields zeros of the main length, and these are cached
      ' too.
      If Not oDPFetch Is Nothing AndAlso CType(oDPFetch, CNSDPBase).NumRec <> 0 Then

        If bRefetch Then
          ' Timeout was the only reason to re-fetch. Check to see if the DP has been updated
          ' If it has, then it is the only reason to really re-fetch the data.
          ' LastUpdated is kept per data array since multiple DPs
          ' have arrays stored here based on different parameters.
          If oDPFetch.LastUpdated = odataArray.GetDataArrayDPLastUpdated(nField) Then
            ' Data has not changed. Just time elapsed.
            ' Check that the data exists beofre actually returning it.
            afData = odataArray.GetDataArray(nField)
            ' A length check guards against a main series that grew while the range key stayed the
            ' same.
            If Not afData Is Nothing AndAlso afData.Length = oDP2.NumRec Then
              Return afData
            End If
          End If
        End If

        ' Fetch and store the arrays
        Select Case nField
          Case enuField.enuFieldOpen
            afData = CType(oDPFetch, CNSDPBase).ArrOpen()

          Case enuField.enuFieldHigh
            afData = CType(oDPFetch, CNSDPBase).ArrHigh()

          Case enuField.enuFieldLow
            afData = CType(oDPFetch, CNSDPBase).ArrLow()

          Case enuField.enuFieldLast, enuField.enuFieldClose
            afData = CType(oDPFetch, CNSDPBase).ArrClose()

          Case enuField.enuFieldVolume
            afData = CType(oDPFetch, CNSDPBase).ArrVolume()

          Case Else
            ' Only farward the data for the main datapoint fields
            ' for non main columns, set the result as empty array.
            afData = New Single(oDP2.NumRec - 1) {}
        End Select

        ' Realing if necessary
        afResult = AlignFloatData(oDP2, oDPFetch, afData)
      Else
        afResult = New Single(oDP2.NumRec - 1) {}

      End If

      If Not bCacheDisabled Then
        ' With the cache disabled, odataArray was never created, hence the guard. The stored
        ' series stamp is compared on the next timed-out request. If it is equal, the array is
        ' reused without realigning.
        odataArray.SetDataArray(nField, afResult, If(oDPFetch Is Nothing, New Date(599266080000000000), oDPFetch.LastUpdated))
      End If

    Finally
      ' Release the data
      moDataLock.ReleaseWriterLock()

    End Try

    Return afResult

  End Function


  ''' <summary>
  ''' Builds one value per main record from the other series' record at or before the same date.
  ''' Gaps repeat the previous value. Main records before the other series' first date stay 0.
  ''' </summary>
  Private Function AlignFloatData(ByVal oDPMainSymbol As CallaRo.CNSDPBase, ByVal oDPSymbol As CNSDPBase, ByVal afData() As Single) As Single()
    Dim nOther As Integer
    Dim afResult() As Single
    Dim oDPMain As CallaRo.COTDPBase = CType(oDPMainSymbol, CallaRo.COTDPBase)
    Dim oDP As CallaRo.COTDPBase = CType(oDPSymbol, CallaRo.COTDPBase)
    Dim adDates() As Date = Nothing
    Dim bDeepCopy As Boolean

    ' With equal base periodicity and compression, dates are looked up directly by binary search.
    ' Otherwise ConvertRecord maps the record.
    bDeepCopy = (oDPMainSymbol.Period.BasePeriodicity = oDPSymbol.Period.BasePeriodicity) AndAlso _
                 (oDPMainSymbol.Period.BaseCompression = oDPSymbol.Period.BaseCompression)

    ' Align the data and scale it.
    ReDim afResult(oDPMainSymbol.NumRec - 1)

    If CType(oDP, CNSDPBase).NumRec = 0 Then
      ' No Record. 
      Return afResult
    End If

    If bDeepCopy Then
      adDates = CType(oDP, CNSDPBase).ArrDate()

      ' should not happen anymore
      If adDates.Length <> CType(oDP, CNSDPBase).NumRec Then
        ' Trims the dates to NumRec so the search never sees trailing entries. BinarySearch
        ' requires them in ascending order.
        ReDim Preserve adDates(CType(oDP, CNSDPBase).NumRec - 1)

      End If

    End If

    ' This algorithm goes thru the main DP and the secondary DP as close
    ' as possible to find the exact same date, so that data can be
    ' matched successfully. If the date is not found (meaning the main DP
    ' has data for a day the secondary DP lacks that day), we look
    ' backwards from where the secondary DP was currently at, until
    ' it finds a date earlier or eq. to the main DP. When found,
    ' the days have been unrolled.
    ' Generally speaking, the line should not be stepped ahead on the main DP unless
    ' the secondary DP line is also stepped at the same rate (same date has been
    ' encountered).
    For nMain As Integer = 0 To oDPMainSymbol.NumRec - 1
      ' Intraday optimization: Most often day mains stick to one
      ' sub day. Going backwards from one record to another
      ' is faster in those sitautions.
      If nMain < CType(oDP, CNSDPBase).NumRec AndAlso CType(oDPMain, CNSDPBase).Date(nMain) = CType(oDP, CNSDPBase).Date(nMain) Then
        ' Fast path for when both series have the same date at the same index, which avoids a
        ' search.
        nOther = nMain

      Else
        If bDeepCopy Then
          nOther = Array.BinarySearch(adDates, 0, adDates.Length, CType(oDPMain, CNSDPBase).Date(nMain))
          If nOther < 0 Then
            ' When not found, BinarySearch returns the complement of the next larger index. Minus
            ' one gives the last earlier date. Example: dates [d1, d3] searching d2 gives -2, Not
            ' -2 is 1, and 1 - 1 = 0 selects d1. A date before all others gives -1.
            nOther = (Not nOther) - 1
          End If
        Else
          nOther = CStrategyBlockUtils.ConvertRecord(oDPMain, oDP, nMain, True, False)
        End If
      End If

      ' An index of -1 or beyond the data carries the previous result forward. At nMain 0 it stays
      ' 0.
      If (nOther >= 0) AndAlso (nOther < afData.Length) Then
        afResult(nMain) = afData(nOther)
      Else
        If nMain > 0 Then
          afResult(nMain) = afResult(nMain - 1)
        End If
      End If

    Next

    Return afResult
  End Function

End Class
