Imports CallaRo
Imports PelviLix

' Written for this project: the members of CTradeScope that its training, indicator and block
' code call and that are in no file. A scope's samples (Data: the outlook's high and low from the
' anchor in the price unit, and the variables) are binned by the grid (Grid: one row a variable and
' one for the outlook's range, a symbol's rows under its name); the lookup gives, for each
' combination of the variables' bins, the samples and the percentage of them whose range reached
' each bin of the outlook. A bar's scope is the lookup row of its variables' bins, the outlook's
' bins turned into prices around the bar's anchor.
Partial Public Class CTradeScope

    ''' <summary>
    ''' Builds the lookup of a symbol's samples (sSymbol empty: all samples) binned by afGrid; the
    ''' global one is written to the Lookup table.
    ''' </summary>
    Private Sub CreateLookup(ByVal oConn As CADOConnection, ByVal sSymbol As String, ByVal afGrid(,) As Single, ByRef colLookup As SortedList)
        Dim sTable As String = IIf(mbStrategy, msName & "_", "") & DATA_TABLE
        Dim sStatement As String = "SELECT * FROM [" & sTable & "]"
        Dim nNumBins As Integer = manBins(mnNumVariables)
        Dim tLookup As TypeScopeLookup

        colLookup = New SortedList
        If (sSymbol.Length > 0) Then sStatement = sStatement & " WHERE Symbol = '" & SQLFixup(sSymbol) & "'"
        Using dt As DataTable = oConn.GetDataTable(sStatement, sTable)
            For Each oRow As DataRow In dt.Rows
                Dim anData(mnNumVariables - 1) As Integer
                For nVariable As Integer = 0 To mnNumVariables - 1
                    anData(nVariable) = DiscretizeSample(CSng(oRow(VARIABLE & CStr(nVariable + 1))), nVariable, afGrid)
                Next nVariable
                Dim sKey As String = String.Join(";", anData)
                If (colLookup.ContainsKey(sKey)) Then
                    tLookup = colLookup(sKey)
                Else
                    tLookup = New TypeScopeLookup(anData, nNumBins)
                    tLookup.sKey = sKey
                End If
                tLookup.nNumSamples = tLookup.nNumSamples + 1
                ' Every bin of the outlook between the sample's low and high was reached
                For nBin As Integer = DiscretizeSample(CSng(oRow("Low")), mnNumVariables, afGrid) To DiscretizeSample(CSng(oRow("High")), mnNumVariables, afGrid)
                    tLookup.afProbability(nBin) = tLookup.afProbability(nBin) + 1
                Next nBin
                colLookup(sKey) = tLookup
            Next oRow
        End Using
        For Each tLookup In colLookup.Values
            For nBin As Integer = 0 To nNumBins - 1
                tLookup.afProbability(nBin) = tLookup.afProbability(nBin) * 100 / tLookup.nNumSamples
            Next nBin
        Next tLookup
        If (sSymbol.Length = 0) Then SaveLookupToTable()
    End Sub

    ''' <summary>
    ''' Reads a symbol's grid (sSymbol empty: the global one) from the Grid table; False when it has
    ''' none.
    ''' </summary>
    Private Function LoadGrid(ByVal sSymbol As String) As Boolean
        Dim sTable As String = IIf(mbStrategy, msName & "_", "") & GRID_TABLE
        Dim afGrid(,) As Single
        Dim nNumBounds As Integer

        ' A scope without a grid has no bins yet (its lookup then reads none)
        If (manBins Is Nothing) Then ReDim manBins(mnNumVariables)
        If (Not System.IO.File.Exists(msPath)) Then Return False
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & msPath)
            oConn.Open()
            If (Not oConn.TableExists(sTable)) Then Return False
            Using dt As DataTable = oConn.GetDataTable("SELECT * FROM [" & sTable & "] WHERE Symbol = '" & SQLFixup(sSymbol) & "' ORDER BY ID ASC", sTable)
                If (dt Is Nothing OrElse dt.Rows.Count = 0) Then Return False
                nNumBounds = (From oCol As DataColumn In dt.Columns Where oCol.ColumnName.StartsWith("Bound")).Count()
                mnNumVariables = dt.Rows.Count - 1
                mnNumBoundaries = nNumBounds
                ReDim manBins(mnNumVariables)
                ReDim afGrid(mnNumVariables, Math.Max(nNumBounds - 1, 0))
                For Each oRow As DataRow In dt.Rows
                    manBins(CInt(oRow("ID"))) = CInt(oRow("Bins"))
                    For nBound As Integer = 0 To nNumBounds - 1
                        afGrid(CInt(oRow("ID")), nBound) = CSng(oRow("Bound" & CStr(nBound)))
                    Next nBound
                Next oRow
            End Using
        End Using
        If (sSymbol.Length = 0) Then
            mafGrid = afGrid
        Else
            mcolSymbolGrid(sSymbol) = afGrid
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes a symbol's grid (sSymbol empty: the global one) to the Grid table, made if missing.
    ''' </summary>
    Private Sub SaveGrid(ByVal sSymbol As String, ByVal oConn As CADOConnection)
        Dim sTable As String = IIf(mbStrategy, msName & "_", "") & GRID_TABLE
        Dim afGrid(,) As Single = If(sSymbol.Length = 0, mafGrid, mcolSymbolGrid(sSymbol))
        Dim sValues As String

        CreateGridTable(oConn)
        oConn.ExecuteNonQuery("DELETE FROM [" & sTable & "] WHERE Symbol = '" & SQLFixup(sSymbol) & "'")
        For nVariable As Integer = 0 To mnNumVariables
            sValues = "INSERT INTO [" & sTable & "] (ID, Symbol, Bins"
            For nBound As Integer = 0 To mnNumBoundaries - 1
                sValues = sValues & ", Bound" & CStr(nBound)
            Next nBound
            sValues = sValues & ") VALUES (" & CStr(nVariable) & ", '" & SQLFixup(sSymbol) & "', " & CStr(manBins(nVariable))
            For nBound As Integer = 0 To mnNumBoundaries - 1
                sValues = sValues & ", " & NumericToUS(afGrid(nVariable, nBound))
            Next nBound
            oConn.ExecuteNonQuery(sValues & ")")
        Next nVariable
    End Sub

    ''' <summary>
    ''' The scope of a bar of oDP (with bCurrent, nRec below 0: the last bar): its daily bar's
    ''' variables (afData, by daily record) binned by the symbol's grid and lookup (made from the
    ''' symbol's samples the first time) with bSymbol, else the global ones, and its lookup row's
    ''' outlook bins as prices around the anchor. Returns the row's samples, 0 without a row.
    ''' </summary>
    Private Function CalculateScope(ByVal oDP As COTDPBase, ByVal oDPD As CNSDPBase, ByVal bSymbol As Boolean, ByVal afData(,) As Single, ByVal nRec As Integer,
                                    ByVal bCurrent As Boolean, ByRef oResult As CTradeScopeResult) As Integer
        Dim nRecD As Integer
        Dim afGrid(,) As Single = mafGrid
        Dim colLookup As SortedList = mcolGlobalLookup
        Dim bSymbolRun As Boolean
        Dim anData(mnNumVariables - 1) As Integer
        Dim tLookup As TypeScopeLookup
        Dim fPrice As Single
        Dim fUnit As Single
        Dim nPriceRec As Integer
        Dim typData As modAITypes.TypeInput

        oResult = Nothing
        If (bCurrent AndAlso nRec < 0) Then
            nRecD = oDPD.NumRec - 1
        ElseIf (oDP Is oDPD) Then
            nRecD = nRec
        Else
            nRecD = oDPD.FindRecordByDate(oDP.Date(nRec))
        End If
        If (nRecD < 1) Then Return 0

        If (bSymbol) Then
            Dim sSymbol As String = GetSymbol(oDP)
            If (Not mcolSymbolLookup.ContainsKey(sSymbol)) Then
                Dim colSymbol As SortedList = Nothing
                Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & msPath)
                    oConn.Open()
                    If (Not mcolSymbolGrid.ContainsKey(sSymbol) AndAlso Not LoadGrid(sSymbol)) Then CreateGrid(sSymbol, oConn)
                    CreateLookup(oConn, sSymbol, mcolSymbolGrid(sSymbol), colSymbol)
                End Using
                mcolSymbolLookup.Add(sSymbol, colSymbol)
            End If
            If (mcolSymbolLookup(sSymbol).Count > 0) Then
                afGrid = mcolSymbolGrid(sSymbol)
                colLookup = mcolSymbolLookup(sSymbol)
                bSymbolRun = True
            End If
        End If
        If (afGrid Is Nothing OrElse colLookup Is Nothing) Then Return 0

        ' The variables as the samples took them (a signal state the bar before an open anchor)
        For nVariable As Integer = 1 To mnNumVariables
            typData = mcolVariables.Item(nVariable)
            If (typData.nType = modAITypes.enuAIMeasurementType.SignalState AndAlso mnAnchor = enuScopeAnchor.enuOpen) Then
                anData(nVariable - 1) = DiscretizeSample(afData(nVariable, nRecD - 1), nVariable - 1, afGrid)
            Else
                anData(nVariable - 1) = DiscretizeSample(afData(nVariable, nRecD), nVariable - 1, afGrid)
            End If
        Next nVariable
        If (Not colLookup.ContainsKey(String.Join(";", anData))) Then Return 0
        tLookup = colLookup(String.Join(";", anData))

        If (mnAnchor = enuScopeAnchor.enuOpen) Then
            fPrice = oDPD.Open(nRecD)
            nPriceRec = nRecD - 1
        Else
            fPrice = oDPD.Close(nRecD)
            nPriceRec = nRecD
        End If
        Select Case mnPriceUnit
            Case enuPriceUnit.enuATR
                fUnit = oDPD.ATREx(nPriceRec, mnATRPeriod)
            Case enuPriceUnit.enuPercent
                fUnit = fPrice / 100
            Case Else
                fUnit = 1
        End Select
        If (fUnit <= 0) Then Return 0

        Dim afBoundaries(manBins(mnNumVariables) - 2) As Single
        For nBound As Integer = 0 To afBoundaries.Length - 1
            afBoundaries(nBound) = fPrice + afGrid(mnNumVariables, nBound) * fUnit
        Next nBound
        oResult = New CTradeScopeResult(afBoundaries, tLookup.afProbability, mnOutlook, tLookup.nNumSamples, msName, bSymbol, bSymbolRun, fPrice, oDPD.Date(nRecD), mdDateBuilt)
        Return tLookup.nNumSamples
    End Function

    ''' <summary>
    ''' The TradeScope block's vote line over lStartRec .. lEndRec: a long where the scope has at
    ''' least the long minimum of samples, the probability of the long "segments up" bin above the
    ''' anchor's bin is at least its cutoff and that of the "segments down" bin below at most its
    ''' cutoff (percentages; a bin past the ends is 0); a short the other way round.
    ''' </summary>
    Private Function CalculateScopeHistorical(ByVal oDP As COTDPBase, ByVal oDPD As CNSDPBase, ByVal bSymbol As Boolean,
                                              ByVal nLongSegmentTop As Integer, ByVal fLongCutoffTop As Single,
                                              ByVal nLongSegmentBottom As Integer, ByVal fLongCutoffBottom As Single, ByVal nLongMinSamples As Integer,
                                              ByVal nShortSegmentBottom As Integer, ByVal fShortCutoffBottom As Single,
                                              ByVal nShortSegmentTop As Integer, ByVal fShortCutoffTop As Single, ByVal nShortMinSamples As Integer,
                                              ByVal afData(,) As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer,
                                              ByRef oSignals As CVotingSignalsBase) As Boolean
        Dim oResult As CTradeScopeResult = Nothing
        Dim anSig() As Integer = Nothing
        Dim anRec() As Integer = Nothing
        Dim nNumSignals As Integer
        Dim nAnchorBin As Integer
        Dim nSignal As Integer
        Dim Segment = Function(nBin As Integer) If(nBin >= 0 AndAlso nBin < oResult.Probabilities.Length, oResult.Probabilities(nBin), 0.0F)

        For nRec As Integer = Math.Max(lStartRec, 0) To Math.Min(lEndRec, oDP.NumRec - 1)
            If (CalculateScope(oDP, oDPD, bSymbol, afData, nRec, False, oResult) <= 0) Then Continue For
            nAnchorBin = (From fBound In oResult.PriceBoundaries Where fBound <= oResult.Anchor).Count()
            nSignal = 0
            If (oResult.NumSamples >= nLongMinSamples AndAlso Segment(nAnchorBin + nLongSegmentTop) >= fLongCutoffTop AndAlso
                Segment(nAnchorBin - nLongSegmentBottom) <= fLongCutoffBottom) Then nSignal = nSignal Or enuSignals.enuSignalsLong
            If (oResult.NumSamples >= nShortMinSamples AndAlso Segment(nAnchorBin - nShortSegmentBottom) >= fShortCutoffBottom AndAlso
                Segment(nAnchorBin + nShortSegmentTop) <= fShortCutoffTop) Then nSignal = nSignal Or enuSignals.enuSignalsShort
            If (nSignal = 0) Then Continue For
            ReDim Preserve anSig(nNumSignals)
            ReDim Preserve anRec(nNumSignals)
            anSig(nNumSignals) = nSignal
            anRec(nNumSignals) = nRec
            nNumSignals = nNumSignals + 1
        Next nRec

        oSignals.SetVoteLine(oDP.Periodicity, oDP.Compression, oDP.NumRec, nNumSignals, anSig, anRec, Nothing, Nothing, Nothing)
        Return True
    End Function

End Class
