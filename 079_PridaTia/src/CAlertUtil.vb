' Shared helpers for the alert code. They turn an alert type into a display label or into the
' real-time quote field it watches, and build hyphen-joined keys that identify a symbol or a
' symbol's signal stream. They also supply fixed defaults for country, exchange and symbol type,
' pick the newest strong-enough pattern out of a pattern array, and find the hit time of an
' enabled pattern alert in two kinds of alert collection. The methods keep no state and share
' none. Each reads only its arguments, except GetPattern, which also asks goOTProcessCallback for
' the current strength threshold.
Imports CallaRo.modLocalize

Friend Class CAlertUtil
    ''' <summary>
    ''' Maps every listed alert type, including the signal, indicator and pattern kinds, to an
    ''' English label, and any type not listed becomes "?". The label goes through TL before it is
    ''' returned, so the "?" fallback passes through TL as well.
    ''' </summary>
    Friend Shared Function AlertTypeName(ByVal nAlertType As CallaRo.IAlertManager.enuAlertType) As String
        Dim sTypeName As String

        Select Case nAlertType
            Case CallaRo.IAlertManager.enuAlertType.NewSignal
                sTypeName = "New Signal"

            Case CallaRo.IAlertManager.enuAlertType.NewSignalAnySymbol
                sTypeName = "Any New Signal"

            Case CallaRo.IAlertManager.enuAlertType.IndicatorID
                sTypeName = "Indicator"

            Case CallaRo.IAlertManager.enuAlertType.IndicatorAnySymbol
                sTypeName = "Indicator Any Symbol"

            Case CallaRo.IAlertManager.enuAlertType.allNewPattern
                sTypeName = "New Pattern"

            Case CallaRo.IAlertManager.enuAlertType.allNewPatternAnySymbol
                sTypeName = "Any New Pattern"

            Case CallaRo.IAlertManager.enuAlertType.High52Week
                sTypeName = "52 Week High"

            Case CallaRo.IAlertManager.enuAlertType.Low52Week
                sTypeName = "52 Week Low"

            Case CallaRo.IAlertManager.enuAlertType.Ask
                sTypeName = "Ask"

            Case CallaRo.IAlertManager.enuAlertType.AskSize
                sTypeName = "Ask Size"

            Case CallaRo.IAlertManager.enuAlertType.Bid
                sTypeName = "Bid"

            Case CallaRo.IAlertManager.enuAlertType.BidSize
                sTypeName = "Bid Size"

            Case CallaRo.IAlertManager.enuAlertType.High
                sTypeName = "High"

            Case CallaRo.IAlertManager.enuAlertType.Last
                sTypeName = "Last"

            Case CallaRo.IAlertManager.enuAlertType.Low
                sTypeName = "Low"

            Case CallaRo.IAlertManager.enuAlertType.NetChange
                sTypeName = "Net Change"

            Case CallaRo.IAlertManager.enuAlertType.PercentChange
                sTypeName = "Net Percent Change"

            Case CallaRo.IAlertManager.enuAlertType.OpenPrice
                sTypeName = "Open"

            Case CallaRo.IAlertManager.enuAlertType.OpenInterest
                sTypeName = "Open Interest"

            Case CallaRo.IAlertManager.enuAlertType.PreviousClose
                sTypeName = "Previous Close"

            Case CallaRo.IAlertManager.enuAlertType.TradeSize
                sTypeName = "Trade Size"

            Case CallaRo.IAlertManager.enuAlertType.Volume
                sTypeName = "Volume"

            Case Else
                sTypeName = "?"

        End Select

        Return TL(sTypeName)
    End Function

    ''' <summary>
    ''' Covers only the 16 quote-based alert types, each mapped to the enuField of the same meaning
    ''' (for example OpenPrice to Open and PercentChange to PctChange). Signal, indicator, pattern
    ''' and any other type match no Case, so the function ends without a Return and yields the
    ''' default, zero, value of enuField. Callers should therefore check the alert type before using
    ''' the result as a field.
    ''' </summary>
    Friend Shared Function TranslateAlertToRTField(ByVal nAlert As CallaRo.IAlertManager.enuAlertType) As CallaRo.enuField
        Select Case nAlert
            Case CallaRo.IAlertManager.enuAlertType.High52Week
                Return CallaRo.enuField.High52Week

            Case CallaRo.IAlertManager.enuAlertType.Low52Week
                Return CallaRo.enuField.Low52Week

            Case CallaRo.IAlertManager.enuAlertType.Ask
                Return CallaRo.enuField.Ask

            Case CallaRo.IAlertManager.enuAlertType.AskSize
                Return CallaRo.enuField.AskSize

            Case CallaRo.IAlertManager.enuAlertType.Bid
                Return CallaRo.enuField.Bid

            Case CallaRo.IAlertManager.enuAlertType.BidSize
                Return CallaRo.enuField.BidSize

            Case CallaRo.IAlertManager.enuAlertType.High
                Return CallaRo.enuField.High

            Case CallaRo.IAlertManager.enuAlertType.Last
                Return CallaRo.enuField.Last

            Case CallaRo.IAlertManager.enuAlertType.Low
                Return CallaRo.enuField.Low

            Case CallaRo.IAlertManager.enuAlertType.NetChange
                Return CallaRo.enuField.NetChange

            Case CallaRo.IAlertManager.enuAlertType.PercentChange
                Return CallaRo.enuField.PctChange

            Case CallaRo.IAlertManager.enuAlertType.OpenPrice
                Return CallaRo.enuField.Open

            Case CallaRo.IAlertManager.enuAlertType.OpenInterest
                Return CallaRo.enuField.OpenInterest

            Case CallaRo.IAlertManager.enuAlertType.PreviousClose
                Return CallaRo.enuField.PreviousClose

            Case CallaRo.IAlertManager.enuAlertType.TradeSize
                Return CallaRo.enuField.TradeSize

            Case CallaRo.IAlertManager.enuAlertType.Volume
                Return CallaRo.enuField.Volume

        End Select
    End Function

    ''' <summary>
    ''' Joins the four parts with "-" in a fixed order, with the symbol type appended as CStr
    ''' renders it. For symbol "ABC", country "US", exchange "NYSE" and a symbol type that CStr
    ''' renders as "1", the key is "ABC-US-NYSE-1". No part is trimmed or case-folded, so the same
    ''' symbol typed with different casing gives a different key.
    ''' </summary>
    Friend Shared Function CollectionKey(ByVal sSymbol As String, _
                                         ByVal sCountry As String, _
                                         ByVal sExchange As String, _
                                         ByVal nSymbolType As CallaRo.enuSymbolType) As String
        Return sSymbol & "-" & sCountry & "-" & sExchange & "-" & CStr(nSymbolType)
    End Function

    ''' <summary>
    ''' Uses the same layout as CollectionKey with periodicity and compression appended, so a signal
    ''' key always begins with the collection key of its symbol followed by "-". With the example
    ''' above, a periodicity rendered as "2" and a compression of 5, the key is "ABC-US-NYSE-1-2-5".
    ''' </summary>
    Friend Shared Function SignalKey(ByVal sSymbol As String, _
                                     ByVal sCountry As String, _
                                     ByVal sExchange As String, _
                                     ByVal nSymbolType As CallaRo.enuSymbolType, _
                                     ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                     ByVal nCompression As Short) As String
        Return sSymbol & "-" & sCountry & "-" & sExchange & "-" & CStr(nSymbolType) & _
               "-" & CStr(nPeriodicity) & "-" & CStr(nCompression)
    End Function

   ''' <summary>
   ''' A string to represents all symbols
   ''' </summary>
   Friend Shared ReadOnly Property AllSymbols() As String
      Get
         Return "ALL Symbols"
      End Get
   End Property

   'Define the default country
   Friend Shared ReadOnly Property DefaultCountry() As String
      Get
         Return "US"
      End Get
   End Property

   'Define the default exchange
   Friend Shared ReadOnly Property DefaultExchange() As String
      Get
         Return "NYSE"
      End Get
   End Property

   'Define the default symbol type
   Friend Shared ReadOnly Property DefaultSymbolType() As CallaRo.enuSymbolType
      Get
         Return CallaRo.enuSymbolType.Stock
      End Get
   End Property

   ''' <summary>
   ''' Picks, among entries 1 to 5, the pattern with the latest date whose strength meets the
   ''' threshold from GetPatternPower. Entry 0 is never returned: its date only sets the starting
   ''' mark, so a candidate must be strictly newer than entry 0. The array is expected to hold at
   ''' least six entries. bNotFound stays True unless an entry is chosen, and Nothing is returned
   ''' both for a Nothing array and when no entry qualifies.
   ''' </summary>
   Public Shared Function GetPattern(ByVal atPatternInfo() As CallaRo.TypePatternInfo, ByRef bNotFound As Boolean) As CallaRo.TypePatternInfo
      Dim nPatternPower As CallaRo.enuPatternPower
      Dim i As Integer
      Dim nLastIndex As Integer
      Dim dtDate As Date

      bNotFound = True

      If atPatternInfo Is Nothing Then
         Return Nothing
      Else
         dtDate = atPatternInfo(0).dDate
         nLastIndex = -1

         nPatternPower = PelviLix.modUtilityMain.goOTProcessCallback.GetPatternPower()
         ' Scanning from 5 down with a strict > comparison means that, of two qualifying entries
         ' with the same date, the higher index wins. Example: entry 0 is at day 1, and entries 5,
         ' 3 and 2 qualify at days 3, 7 and 7. Entry 5 raises the mark to day 3 and entry 3 raises
         ' it to day 7, while entry 2 is not newer, so entry 3 is returned.
         For i = 5 To 1 Step -1
            If atPatternInfo(i).nStrength >= nPatternPower Then
               If atPatternInfo(i).dDate > dtDate Then
                  dtDate = atPatternInfo(i).dDate
                  nLastIndex = i
               End If
            End If
         Next i

         If nLastIndex <> -1 Then
            bNotFound = False
            Return atPatternInfo(nLastIndex)
         End If
      End If

      Return Nothing

   End Function

    ''' <summary>
    ''' Walks the SortedList from its last value to its first, that is from the highest key down. It
    ''' returns DateHit of the first alert that is enabled, watches the PatternDate field, and has
    ''' the given symbol (compared without regard to case), periodicity and compression. When
    ''' several alerts match, the one with the highest key wins. Date.MinValue means no match, and
    ''' an empty list returns it at once.
    ''' </summary>
    Public Shared Function GetTimeStampPatternChecked(ByVal sSymbol As String, _
                                                      ByVal colAlerts As SortedList, _
                                                      ByVal nPeriod As CallaRo.enuPeriodicity, _
                                                      ByVal nCompression As Short) As Date
        Dim i As Integer
        Dim oAlert As CallaRo.IAlert

        For i = colAlerts.Count - 1 To 0 Step -1
            ' Every value in the list is expected to implement IAlert, because CType throws for
            ' any other object.
            oAlert = CType(colAlerts.Values(i), CallaRo.IAlert)
            If StrComp(oAlert.Symbol, sSymbol, CompareMethod.Text) = 0 Then
               If oAlert.Status = CallaRo.IAlertManager.enuAlertStatus.asEnabled Then
                  If oAlert.RTField = CallaRo.enuField.PatternDate Then
                     If oAlert.Periodicity = nPeriod Then
                        If oAlert.Compression = nCompression Then
                           Return oAlert.DateHit
                        End If
                     End If
                  End If
               End If
            End If
        Next i

        Return Date.MinValue
    End Function


    ''' <summary>
    ''' Runs the same search as GetTimeStampPatternChecked over a CNSCollection read by position.
    ''' The match returned is therefore the one nearest the collection's last index, not the one
    ''' with the highest sorted key.
    ''' </summary>
    Public Shared Function GetTimeStampPatternCheckedVT(ByVal sSymbol As String, _
                                                        ByVal colAlerts As CallaRo.CNSCollection, _
                                                        ByVal nPeriod As CallaRo.enuPeriodicity, _
                                                        ByVal nCompression As Short) As Date
        Dim i As Integer
        Dim oAlert As CallaRo.IAlert

        For i = colAlerts.Count - 1 To 0 Step -1
            oAlert = CType(colAlerts.Item(i), CallaRo.IAlert)
            If StrComp(oAlert.Symbol, sSymbol, CompareMethod.Text) = 0 Then
               If oAlert.Status = CallaRo.IAlertManager.enuAlertStatus.asEnabled Then
                  If oAlert.RTField = CallaRo.enuField.PatternDate Then
                     If oAlert.Periodicity = nPeriod Then
                        If oAlert.Compression = nCompression Then
                           Return oAlert.DateHit
                        End If
                     End If
                  End If
               End If
            End If
        Next i

        Return Date.MinValue
    End Function
End Class
