' Evaluates an indicator formula in another timeframe and maps its values back onto the chart's
' bars, and turns a trading system's buy and sell signals into a per-bar array of +1 and -1. The
' four public multi-timeframe functions differ only in whether the timeframe is a fixed string or
' a relative integer, and in whether bar numbers are requested. All four delegate to MTIUtil. When
' it returns Nothing or throws, they return an array of FLT_FLOOR sized to SymbolData. MTIUtil
' guards itself with the module-level mbReenter flag, so a nested call while one is running yields
' that floor array. Each call compiles or reuses the formula through goCIDE, creates the indicator
' and sets its timeframe and method, and only then adjusts the data and reads values.
Imports CallaRo
Imports GartaRa
Imports PelviLix
Imports Editor

Partial Public Module _modIndicators

    ''' <summary>
    ''' Builds a system from its ProgID, runs it over every chart record and returns one value per
    ''' record. The value is 1 on a buy bar, -1 on a sell bar and 0 elsewhere.
    ''' </summary>
    Private Function SystemData(ByVal sProgID As String, ByVal afParam() As Single) As Single()
        '-----------------------------------------------------------------
        Dim iSig As Integer
        Dim pWork As CSystemBase
        Dim oSigsPrime As New CSignals
        Dim afsigData() As Single
        '-----------------------------------------------------------------

        pWork = CType(gdelCreatePlottable.Invoke(sProgID), CSystemBase)
        ' Parameters are applied only when the count matches exactly. A missing or mismatched
        ' array leaves the system with whatever values it was created with.
        If afParam IsNot Nothing AndAlso pWork.NumParameters = afParam.Length Then
            For iParam As Integer = 0 To pWork.NumParameters - 1
                pWork.ParameterValue(iParam) = afParam(iParam)
            Next
        End If

        'Put the signals into the arsignal
        ReDim afsigData(SymbolData.NumRec - 1)

        ' Signals are generated across the whole range, 0 to NumRec - 1, of the current chart
        ' data.
        pWork.CreateSignals(0, SymbolData.NumRec - 1, SymbolData, oSigsPrime, New CIndicatorLib)

        ' Example: Buy at record 5 and Sell at record 9 give afsigData(5) = 1 and afsigData(9) =
        ' -1, with the rest 0. A later signal on the same record overwrites an earlier one, and
        ' other signal kinds are ignored.
        For iSig = 0 To oSigsPrime.NumberOfSignals - 1
            Select Case oSigsPrime.ArrSignals(iSig)
                Case enuSignals.Buy
                    afsigData(oSigsPrime.ArrRecordNumbers(iSig)) = 1
                Case enuSignals.Sell
                    afsigData(oSigsPrime.ArrRecordNumbers(iSig)) = -1
            End Select
        Next

        Return afsigData

    End Function

    '''<summary>Custom GA Filter</summary>
    <COTLanguageFunctions()> _
    <CProperty("UserGAFilter", "", "MetaStock", "", "Custom GA Filter Passed In to the GA Blocks", "", CProperty.enuLongsShorts.Indicator)> _
    Public Function UserGAFilter() As Boolean()
        '----------------------------------------------------------------------------------
        Dim aafSignals(SymbolData.NumRec - 1) As Boolean
        '----------------------------------------------------------------------------------

        'This function needs to remain in this language,
        'Add your filter selection criteria here

        Return aafSignals


    End Function

    '''<summary>Multi Timeframe Indicator</summary>
    <COTLanguageFunctions()> _
    <CProperty("MT", "GartaRa.CMTIndicatorFixed", _
               "Indicator", "", "Multi Timeframe Indicator", "", CProperty.enuLongsShorts.Indicator)> _
    Public Function MultiTimeframeFixed(ByVal sIndicatorFormula As String, ByVal sTimeframe As String, ByVal nTimeframeMethod As enuTimeframeMethod) As Single()
        '-----------------------------------------------------------------
        Dim asBars() As Single
        Dim asBarsWork() As Single
        '-----------------------------------------------------------------

        Try
            ' An empty relative timeframe of 0 is passed because the fixed timeframe string takes
            ' priority in MTIUtil; False asks for indicator values rather than bar numbers.
            asBarsWork = MTIUtil(sIndicatorFormula, sTimeframe, 0, nTimeframeMethod, False)
            If asBarsWork Is Nothing Then
                Call _SetVBAFailure(True)
                ' The failure result has the chart's length, so callers can index every bar;
                ' FLT_FLOOR marks each bar as having no value.
                ReDim asBars(SymbolData.NumRec - 1)  'Protect against possible nulls - 4.0A
                For i As Integer = 0 To asBars.Length - 1
                    asBars(i) = FLT_FLOOR
                Next
                Return asBars
            End If

            Return asBarsWork
        Catch ex As Exception
            ' Exceptions, including a failed cast inside MTIUtil, are logged and then treated the
            ' same as a Nothing result.
            LogException(ex, False)
            Call _SetVBAFailure(True)
            ReDim asBars(SymbolData.NumRec - 1) 'Protect against possible nulls - 4.0A
            For i As Integer = 0 To asBars.Length - 1
                asBars(i) = FLT_FLOOR
            Next
            Return asBars
        End Try

    End Function

    '''<summary>Multi Timeframe Indicator - Returns bar # in the alternate timeframe</summary>
    <COTLanguageFunctions()> _
    <CProperty("MTBAR", "GartaRa.CMTIndicatorFixed", _
               "Indicator", "", "Multi Timeframe Indicator - Returns bar # in the alternate timeframe", "", CProperty.enuLongsShorts.Indicator)> _
    Public Function MultiTimeframeFixedBar(ByVal sIndicatorFormula As String, ByVal sTimeframe As String, ByVal nTimeframeMethod As enuTimeframeMethod) As Single()
        '-----------------------------------------------------------------
        Dim asBars() As Single
        Dim asBarsWork() As Single
        '-----------------------------------------------------------------

        Try
            ' True makes MTIUtil set GetBarNum on the indicator wrapper, so the returned series
            ' holds bar numbers in the other timeframe.
            asBarsWork = MTIUtil(sIndicatorFormula, sTimeframe, 0, nTimeframeMethod, True)
            If asBarsWork Is Nothing Then
                Call _SetVBAFailure(True)
                ReDim asBars(SymbolData.NumRec - 1)  'Protect against possible nulls - 4.0A
                For i As Integer = 0 To asBars.Length - 1
                    asBars(i) = FLT_FLOOR
                Next
                Return asBars
            End If

            Return asBarsWork
        Catch ex As Exception
            LogException(ex, False)
            Call _SetVBAFailure(True)
            ReDim asBars(SymbolData.NumRec - 1) 'Protect against possible nulls - 4.0A
            For i As Integer = 0 To asBars.Length - 1
                asBars(i) = FLT_FLOOR
            Next
            Return asBars
        End Try

    End Function

    '''<summary>Multi Timeframe Indicator</summary>
    <COTLanguageFunctions()> _
    <CProperty("MTR", "GartaRa.CMTIndicatorRelative", _
               "Indicator", "", "Multi Timeframe Indicator", "", CProperty.enuLongsShorts.Indicator)> _
    Public Function MultiTimeframeRelative(ByVal sIndicatorFormula As String, ByVal nRelativeTimeframe As Integer, ByVal nTimeframeMethod As enuTimeframeMethod) As Single()
        '-----------------------------------------------------------------
        Dim asBars() As Single
        Dim asBarsWork() As Single
        '-----------------------------------------------------------------

        Try
            ' Passing String.Empty makes MTIUtil use the relative timeframe integer instead of a
            ' fixed timeframe.
            asBarsWork = MTIUtil(sIndicatorFormula, String.Empty, nRelativeTimeframe, nTimeframeMethod, False)
            If asBarsWork Is Nothing Then
                Call _SetVBAFailure(True)
                ReDim asBars(SymbolData.NumRec - 1)  'Protect against possible nulls - 4.0A
                For i As Integer = 0 To asBars.Length - 1
                    asBars(i) = FLT_FLOOR
                Next
                Return asBars
            End If

            Return asBarsWork
        Catch ex As Exception
            LogException(ex, False)
            Call _SetVBAFailure(True)
            ReDim asBars(SymbolData.NumRec - 1) 'Protect against possible nulls - 4.0A
            For i As Integer = 0 To asBars.Length - 1
                asBars(i) = FLT_FLOOR
            Next
            Return asBars
        End Try

    End Function

    '''<summary>Multi Timeframe Indicator - Returns bar # in the alternate timeframe</summary>
    <COTLanguageFunctions()> _
    <CProperty("MTRBAR", "GartaRa.CMTIndicatorRelative", _
               "Indicator", "", "Multi Timeframe Indicator - Returns bar # in the alternate timeframe", "", CProperty.enuLongsShorts.Indicator)> _
    Public Function MultiTimeframeRelativeBar(ByVal sIndicatorFormula As String, ByVal nRelativeTimeframe As Integer, ByVal nTimeframeMethod As enuTimeframeMethod) As Single()
        '-----------------------------------------------------------------
        Dim asBars() As Single
        Dim asBarsWork() As Single
        '-----------------------------------------------------------------

        Try
            ' Same as MultiTimeframeRelative, except that True requests bar numbers instead of
            ' indicator values.
            asBarsWork = MTIUtil(sIndicatorFormula, String.Empty, nRelativeTimeframe, nTimeframeMethod, True)
            If asBarsWork Is Nothing Then
                Call _SetVBAFailure(True)
                ReDim asBars(SymbolData.NumRec - 1)  'Protect against possible nulls - 4.0A
                For i As Integer = 0 To asBars.Length - 1
                    asBars(i) = FLT_FLOOR
                Next
                Return asBars
            End If

            Return asBarsWork
        Catch ex As Exception
            LogException(ex, False)
            Call _SetVBAFailure(True)
            ReDim asBars(SymbolData.NumRec - 1) 'Protect against possible nulls - 4.0A
            For i As Integer = 0 To asBars.Length - 1
                asBars(i) = FLT_FLOOR
            Next
            Return asBars
        End Try

    End Function

    ''' <summary>
    ''' The constructor sets only the name and type; sValue stays Nothing and nValue stays 0 until
    ''' assigned.
    ''' </summary>
    Structure ParameterInfo
        Public nType As enuParamType
        Public sName As String
        Public sValue As String
        Public nValue As Single

        Public Sub New(ByVal sName As String, ByVal nType As enuParamType)
            Me.sName = sName
            Me.nType = nType
        End Sub
    End Structure

    ''' <summary>
    ''' True while an MTIUtil call is in progress. It is cleared only in that call's Finally block.
    ''' </summary>
    Private mbReenter As Boolean
    ''' <summary>
    ''' Returns one value per chart bar, or Nothing when the formula is numeric, fails to compile or
    ''' create, lacks timeframe support, or cannot adjust or read its data. The public wrappers turn
    ''' Nothing into the FLT_FLOOR array.
    ''' </summary>
    Private Function MTIUtil(ByVal sIndicatorFormula As String, ByVal sTimeframe As String, ByVal nTimeFrame As Integer, ByVal nTimeframeMethod As enuTimeframeMethod, ByVal bGetBarNum As Boolean) As Single()
        '-----------------------------------------------------------------
        Dim afSignalsCurrent() As Single
        Dim afSignalsRelative() As Single
        Dim afData() As Single
        Dim sError As String = String.Empty
        Dim nSignalTypePairCurrent As Integer

        Dim nRet As Integer
        Dim oDPSource As COTDPBase
        Dim oDPDest As SolnoRex

        Dim hWnd As Integer
        Dim iRecSrc As Integer, iRecDst As Integer

        Dim pWork As CIndicatorBase
        Dim pPlot As CPlottableBase

        Dim sCID As String
        Dim sDiagnostics As String
        '-----------------------------------------------------------------
        'Since the SymbolData data point get's messed up by reentering the language engine
        'I don't jump into the MTI for any symbol other than the Base Symbol.
        'Note - Reentering the language engine probably doesn't work because the Language engine
        '       doesn't have reentrancy and therefore the data gets messed up.
        If mbReenter Then
            Return Nothing
        End If

        ' The flag is set before the Try block, so the early return above never clears the flag
        ' owned by the outer call. Every path below, including each Return Nothing, clears it in
        ' Finally.
        mbReenter = True
        Try
            ' A plain number is not treated as a formula, so the caller receives the FLT_FLOOR
            ' failure series.
            If IsNumeric(sIndicatorFormula) Then
                Return Nothing
            End If

            ' A formula that is already known is not rebuilt; TouchInternalIndicator is called on
            ' it instead. Otherwise it is compiled under sCID, and a failed compile logs its
            ' diagnostics.
            If Not goCIDE.GetInternalIndicatorName(sIndicatorFormula, "____MTIND____", sCID) Then
                If Not goCIDE.BuildInternalIndicator(sCID, sIndicatorFormula, True, sDiagnostics) Then
                    Log("MT with " & sIndicatorFormula & " compiled failed: " & sDiagnostics)
                    Return Nothing
                End If
            Else
                goCIDE.TouchInternalIndicator(sCID)
            End If

            ' The compiled indicator is instantiated by its internal name, prefixed with
            ' "VBAInternalIndicator.".
            pPlot = goIVotingEngineLib.CreateVBAPlottableObject(sCID, "VBAInternalIndicator." & sCID, False)
            If pPlot Is Nothing Then
                Log("MT with " & sIndicatorFormula & " create indicator failed for " & sCID)
                Return Nothing
            End If

            pWork = CType(pPlot, CIndicatorBase)
            If Not pWork.SupportsTimeframe Then
                Return Nothing
            End If
            ' A non-empty fixed timeframe string wins; otherwise the relative integer is used.
            If sTimeframe <> String.Empty Then
                pWork.SetFixedTimeframe(sTimeframe)
            Else
                pWork.SetTimeframe(nTimeFrame)
            End If

            ' MTM_Carry selects CarryForward; every other method value selects DelayedUpdate.
            pWork.SetTimeframeMethod(If(nTimeframeMethod = enuTimeframeMethod.MTM_Carry, _
                                        enuHigherTimeframesMethod.CarryForward, _
                                        enuHigherTimeframesMethod.DelayedUpdate))

            ' oDPDest starts as the chart data. The periodicity and compression check below
            ' detects whether AdjustDP left it describing a different timeframe.
            oDPDest = SymbolData
            If Not pWork.AdjustDP(oDPDest) Then
                Return Nothing
            End If

            ' This cast assumes the created object is a CIndicatorWrapper. If it is not, the
            ' InvalidCastException reaches the wrapper's Catch block.
            CType(pWork, CIndicatorWrapper).GetBarNum = bGetBarNum
            If Not pWork.GetEntryFilterData(oDPDest, New CIndicatorLib,
                                            afSignalsCurrent, afSignalsRelative, False) Then
                Return Nothing
            End If

            If Not nSignalTypePairCurrent < 0 Then
                CIndicatorLib.CleanData(afSignalsCurrent)
                afData = afSignalsCurrent
            ElseIf nSignalTypePairCurrent < 0 Then
                CIndicatorLib.CleanData(afSignalsRelative)
                afData = afSignalsRelative
            End If

            ' The chart data is the target. The result must have one entry per chart record,
            ' whatever timeframe the indicator ran in.
            oDPSource = SymbolData

            'Check if the timeframe has changed
            If oDPSource.Periodicity <> oDPDest.Periodicity OrElse
                    oDPSource.Compression <> oDPDest.Compression Then
                ' Fresh chart-sized array; entries the loop never reaches stay 0.
                ReDim afSignalsCurrent(oDPSource.NumRec - 1)
                For iRecDst = 0 To oDPDest.NumRec - 1
                    nRet = CStrategyBlockUtils.ConvertRecord(oDPDest, oDPSource, iRecDst,
                                                             False, iRecSrc)
                    ' No matching chart bar: nothing is written, as the fill below already carries
                    ' the last matched value on; chart bars before the first match keep 0.
                    If nRet >= 0 Then
                        ' ConvertRecord gives the first chart bar nRet for this timeframe bar, and
                        ' the value is written from there to the end. Later timeframe bars
                        ' overwrite from their own start. Example: 6 chart bars, two timeframe
                        ' bars starting at chart bars 0 and 3 with values 10 and 20 give
                        ' [10,10,10,20,20,20].
                        For i As Integer = nRet To oDPSource.NumRec - 1
                            ' When ConvertRecord returns no source index (negative iRecSrc), the
                            ' timeframe bar index itself is used to read afData.
                            afSignalsCurrent(i) = afData(If(iRecSrc >= 0, iRecSrc, iRecDst))
                        Next
                        hWnd = nRet
                    End If
                Next
            Else
                ' Same periodicity and compression means the indicator data already lines up bar
                ' for bar with the chart.
                afSignalsCurrent = afData
            End If

            ' The final result is cleaned again because the conversion loop filled it with new
            ' values.
            CIndicatorLib.CleanData(afSignalsCurrent)

            Return afSignalsCurrent
        Finally
            ' Runs on every exit path, returns and exceptions alike, so a failed call does not
            ' block later calls.
            mbReenter = False
        End Try
    End Function

End Module
