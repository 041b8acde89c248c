' Collects trading signals in seven parallel arrays indexed by slot, with mnNumSignals counting
' the used slots and mnNumAlloc holding their shared capacity. Every AddSignal and AddSignalToPlot
' overload funnels into AddSignal_Private, which applies the AcceptableSignals filter, grows the
' arrays and fills one slot. The Arr properties trim capacity through FixArraySize before exposing
' the arrays. GetNextTrade walks the slots to pair an entry signal with a later exit, and it
' carries its place between calls through the ByRef nNextEntryRec and nLastExitRec arguments.
Imports CallaRo

<ComClass("473C7040-7288-469B-8B84-B278D8F48DDB", "A2389FC9-83F9-486A-BC33-26E8D494690E")>
Public Class CSignals
    Inherits CSignalsExBase

    ' Implement dynamic arrays for signals, records, execution values, positions
    ' Had to resort to dynamic arrays because VB6 collections do not support value types

    ' Record the number of data points in the arrays
    Private mnNumSignals As Integer
    ''' <summary>
    ''' Capacity shared by all seven arrays. Slots from mnNumSignals to mnNumAlloc - 1 are allocated
    ''' but unused.
    ''' </summary>
    Private mnNumAlloc As Integer
    Private manSignals() As enuSignals
    Private manRecordNumbers() As Integer
    Private matPatternInfo() As TypePatternSystemInfo
    Private manZone() As CallaRo.enuPCDChartZone
    Private mafPlotAtValues() As Single
    Private mafExecutionValues() As Single
    ''' <summary>
    ''' Each slot holds the positions array passed with that signal, or Nothing.
    ''' </summary>
    Private maoPositions()() As CallaRo.CPositionInfo

    ' What do we want to allow for acceptable signal values? 
    Private mnAcceptableSignals As enumAcceptableSignals = enumAcceptableSignals.Both

    ''' <summary>
    ''' Only this overload drops None; the others pass it on to AddSignal_Private. Overloads without
    ''' fValue store 0 as the execution value, and overloads without a zone store CenterZone.
    ''' </summary>
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRecordNumber As Integer)
        If nSignal = enuSignals.None Then Exit Sub
        AddSignal_Private(nSignal, nRecordNumber, Nothing, 0.0, 0.0, CallaRo.enuPCDChartZone.CenterZone, Nothing)
    End Sub
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRecordNumber As Integer, ByVal aoPositions() As CallaRo.CPositionInfo)
        AddSignal_Private(nSignal, nRecordNumber, Nothing, 0.0, 0.0, CallaRo.enuPCDChartZone.CenterZone, aoPositions)
    End Sub
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRecordNumber As Integer)
        AddSignal_Private(nSignal, nRecordNumber, Nothing, 0.0, fValue, CallaRo.enuPCDChartZone.CenterZone, Nothing)
    End Sub
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRecordNumber As Integer, ByVal aoPositions() As CallaRo.CPositionInfo)
        AddSignal_Private(nSignal, nRecordNumber, Nothing, 0.0, fValue, enuPCDChartZone.CenterZone, aoPositions)
    End Sub
    ''' <summary>
    ''' The plot overloads skip None and GetOutAtMarket and store 0 as the execution value, so an
    ''' entry added here reports a zero fEntryValue from GetNextTrade.
    ''' </summary>
    Public Overrides Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As CallaRo.enuPCDChartZone)
        If nSignal = enuSignals.None Or nSignal = enuSignals.GetOutAtMarket Then Exit Sub
        AddSignal_Private(nSignal, nRec, Nothing, fPlotAtValue, 0.0, nZone, Nothing)
    End Sub
    Public Overrides Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As CallaRo.enuPCDChartZone)
        If nSignal = enuSignals.None Or nSignal = enuSignals.GetOutAtMarket Then Exit Sub
        AddSignal_Private(nSignal, nRec, tPatternInfo, fPlotAtValue, 0.0, nZone, Nothing)
    End Sub
    ''' <summary>
    ''' Returns the raw stored value, which may include bits outside SignalsOnly. AddSignal_Private
    ''' masks it before comparing.
    ''' </summary>
    Public Overrides ReadOnly Property LastSignal() As enuSignals
        Get
            If mnNumSignals = 0 Then
                LastSignal = enuSignals.None
            Else
                LastSignal = manSignals(mnNumSignals - 1)
            End If
        End Get
    End Property

    Public Overrides Sub Reset()
        mnNumSignals = 0
        ' Reset keeps one allocated slot, so the first add grows capacity to 12 (1 * 2 + 10).
        mnNumAlloc = 1
        ReDim manSignals(mnNumAlloc - 1)
        ReDim manRecordNumbers(mnNumAlloc - 1)
        ReDim matPatternInfo(mnNumAlloc - 1)
        ReDim manZone(mnNumAlloc - 1)
        ReDim mafPlotAtValues(mnNumAlloc - 1)
        ReDim mafExecutionValues(mnNumAlloc - 1)
        ReDim maoPositions(mnNumAlloc - 1)
    End Sub
    Public Overrides ReadOnly Property NumberOfSignals() As Integer
        Get
            NumberOfSignals = mnNumSignals
        End Get
    End Property

    ''' <summary>
    ''' Passes a Nothing positions array in the ByRef slot, so the positions found for the entry are
    ''' not returned to the caller.
    ''' </summary>
    Public Overrides Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
        ' Version for 2015 and previous
        Return GetNextTradeInternal(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong, CType(Nothing, CallaRo.CPositionInfo()))
    End Function
    Public Overrides Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CallaRo.CPositionInfo) As Boolean
        ' Version for 2016 and later
        Return GetNextTradeInternal(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong, aoPositions)
    End Function
    Public Overrides Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
        Return GetNextTrade(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function


    ''' <summary>
    ''' Each array property trims capacity to the signal count and then returns the field array
    ''' itself. The caller therefore sees exactly NumberOfSignals elements, and writes through that
    ''' array change the stored data until the next resize replaces it.
    ''' </summary>
    Public Overrides ReadOnly Property ArrRecordNumbers() As Integer()
        Get
            FixArraySize()
            ArrRecordNumbers = manRecordNumbers
        End Get
    End Property
    Public Overrides ReadOnly Property ArrPatternInfo() As TypePatternSystemInfo()
        Get
            FixArraySize()
            ArrPatternInfo = matPatternInfo
        End Get
    End Property

    Public Overrides ReadOnly Property ArrSignals() As enuSignals()
        Get
            FixArraySize()
            ArrSignals = manSignals
        End Get
    End Property
    Public Overrides ReadOnly Property ArrZone() As CallaRo.enuPCDChartZone()
        Get
            FixArraySize()
            ArrZone = manZone
        End Get
    End Property
    Public Overrides ReadOnly Property ArrPlotAtValues() As Single()
        Get
            FixArraySize()
            ArrPlotAtValues = mafPlotAtValues
        End Get
    End Property


    Public Overrides Property AcceptableSignals As enumAcceptableSignals
        Get
            AcceptableSignals = mnAcceptableSignals
        End Get
        Set(ByVal nAcceptableSignals As enumAcceptableSignals)
            mnAcceptableSignals = nAcceptableSignals
        End Set
    End Property

    ''' <summary>
    ''' Replaces the zones with a copy sized to anZones, but never below the allocated slots. A
    ''' Nothing argument throws on Length.
    ''' </summary>
    Public Sub SetPCDChartZone(ByVal anZones() As CallaRo.enuPCDChartZone)
        ' manZone can end up longer than the other arrays because mnNumAlloc is not raised here;
        ' the next growth or FixArraySize brings it back in line. Slots past anZones.Length keep
        ' their old zones only when no ReDim took place.
        Dim nLen As Integer = Math.Max(anZones.Length, mnNumAlloc)
        If manZone Is Nothing Then
            ReDim manZone(nLen - 1)
        Else
            If Not manZone.Length = nLen Then ReDim manZone(nLen - 1)
        End If
        Array.Copy(anZones, manZone, anZones.Length)
    End Sub

    Private Sub AddSignal_Private(ByVal nSignal As enuSignals, ByVal nRecordNumber As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal fExecutionValue As Single, ByVal nZone As enuPCDChartZone, ByVal aoPositions() As CallaRo.CPositionInfo)
        Dim nCurrSignal As enuSignals
        Dim nLastSignal As enuSignals

        ' Do we want to add this signal type to the list?
        If mnAcceptableSignals = enumAcceptableSignals.LongOnly AndAlso nSignal = enuSignals.Short Then Exit Sub
        If mnAcceptableSignals = enumAcceptableSignals.ShortOnly AndAlso nSignal = enuSignals.Long Then Exit Sub

        ' Capacity grows to twice plus ten (0 to 10, 10 to 30, 30 to 70), and all seven arrays are
        ' resized together so they keep the same length.
        If mnNumSignals + 1 > mnNumAlloc Then
            mnNumAlloc = (mnNumAlloc * 2) + 10
            ReDim Preserve manSignals(mnNumAlloc - 1)
            ReDim Preserve manRecordNumbers(mnNumAlloc - 1)
            ReDim Preserve matPatternInfo(mnNumAlloc - 1)
            ReDim Preserve manZone(mnNumAlloc - 1)
            ReDim Preserve mafPlotAtValues(mnNumAlloc - 1)
            ReDim Preserve mafExecutionValues(mnNumAlloc - 1)
            ReDim Preserve maoPositions(mnNumAlloc - 1)
        End If

        ' Make sure we don't add two of the same signals in a row
        nCurrSignal = nSignal And enuSignals.SignalsOnly
        nLastSignal = LastSignal And enuSignals.SignalsOnly

        If (nLastSignal = enuSignals.Short And nCurrSignal = enuSignals.Long) _
          Or (nLastSignal = enuSignals.Long And nCurrSignal = enuSignals.Short) _
          Or nSignal = enuSignals.GetOutAtMarket Then
            manSignals(mnNumSignals) = nSignal
        Else
            manSignals(mnNumSignals) = nCurrSignal
        End If

        ' All seven arrays are written at the same index before the count rises, which keeps them
        ' aligned.
        manRecordNumbers(mnNumSignals) = nRecordNumber
        matPatternInfo(mnNumSignals) = tPatternInfo
        mafPlotAtValues(mnNumSignals) = fPlotAtValue
        mafExecutionValues(mnNumSignals) = fExecutionValue
        manZone(mnNumSignals) = nZone
        maoPositions(mnNumSignals) = aoPositions
        mnNumSignals += 1
    End Sub
    Private Sub FixArraySize()
        ' Trimming also sets capacity to the count. For example, after reading the arrays with 5
        ' signals, the next add grows capacity to 20. After a Reset with no adds, the arrays are
        ' cut to length zero.
        If Not mnNumSignals = mnNumAlloc Then
            mnNumAlloc = mnNumSignals
            ReDim Preserve manSignals(mnNumAlloc - 1)
            ReDim Preserve manRecordNumbers(mnNumAlloc - 1)
            ReDim Preserve matPatternInfo(mnNumAlloc - 1)
            ReDim Preserve manZone(mnNumAlloc - 1)
            ReDim Preserve mafPlotAtValues(mnNumAlloc - 1)
            ReDim Preserve mafExecutionValues(mnNumAlloc - 1)
            ReDim Preserve maoPositions(mnNumAlloc - 1)
        End If
    End Sub
    Private Function GetNextTradeInternal(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CallaRo.CPositionInfo) As Boolean
        Dim i As Integer

        With Me
            ' The entry search takes the first slot whose record is at or after nNextEntryRec and
            ' whose value equals Long or Short exactly. If no slot matches, the loop ends, False
            ' is returned and every ByRef argument is left as passed.
            For i = 0 To mnNumSignals - 1
                If manRecordNumbers(i) >= nNextEntryRec Then
                    If manSignals(i) = enuSignals.Long Or manSignals(i) = enuSignals.Short Then
                        bLong = (manSignals(i) = enuSignals.Long)
                        nEntryRec = manRecordNumbers(i)
                        nNextEntryRec = nEntryRec + 1
                        fEntryValue = mafExecutionValues(i)
                        aoPositions = maoPositions(i)

                        ' found an entry, check for exit
                        i += 1
                        ' The exit scan looks only at later slots, skips any opposite entries, and
                        ' accepts the first GetOutAtMarket whose record is above nLastExitRec.
                        ' Example: with Long at 5, Short at 8 and an exit at 12, starting from 0
                        ' and 0 gives entry 5, exit 12 and True, and leaves nNextEntryRec at 6 and
                        ' nLastExitRec at 12.
                        Do While i < mnNumSignals
                            If manRecordNumbers(i) > nLastExitRec And manSignals(i) = enuSignals.GetOutAtMarket Then
                                nExitRec = manRecordNumbers(i)
                                nLastExitRec = nExitRec
                                GetNextTradeInternal = True
                                Exit Function
                            End If
                            i += 1
                        Loop

                        ' no explicit exit, so evaluate at end of signal array
                        If nEntryRec = manRecordNumbers(mnNumSignals - 1) Then
                            nExitRec = nEntryRec
                        Else
                            nExitRec = nEntryRec + 1
                        End If
                        GetNextTradeInternal = False
                        Exit Function
                    End If
                End If
            Next i
        End With
    End Function
End Class
