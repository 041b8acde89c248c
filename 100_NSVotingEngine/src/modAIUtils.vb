Imports System.Data
Imports CallaRo
Imports PelviLix
Imports PelviLix.modAITypes
Imports PelviLix.modSignals

''' <summary>
''' What the AI blocks (NN Score, Consensus, GA Signals, TradeScope) share: their inputs are rows of
''' an inputs table (Number, Measurement, Symbol, Timeframe, Dynamic, Tolerance, Signal, Type and,
''' per block, more), read into a Collection of TypeInput and written back; each input's formula is
''' saved as a script of the strategy's (or TradeScope's) script project, "Return " and the formula,
''' named the block's base name and the input's number (a float script, or a boolean one for
''' filters and binary inputs; "Condition" after it for an input's condition), and uploaded as one
''' value per record of the input's symbol and timeframe (Timeframe counts from the data's own in
''' the list of timeframes), aligned to the data's records by close date. Targets are the result
''' of the one trade a signal gives through the block's stops or trade plan.
''' Also the vote line helpers (a voted record, a signal added), the training period, and the
''' conversions of older strategy tables. In no folder of this part: written for this project from
''' its callers.
''' </summary>
Friend Module modAIUtils

    Private Const SCRIPT_CONDITION As String = "Condition"
    Private Const SCRIPT_TARGET_LONG As String = "TargetLong"
    Private Const SCRIPT_TARGET_SHORT As String = "TargetShort"

#Region " Vote line "

    ''' <summary>True when nRec holds a voted entry of the side asked (anSig and anRec run in step)</summary>
    Friend Function IsVotedRec(ByVal nRec As Integer, ByVal anSig As Array, ByVal anRec As Array, ByVal bLong As Boolean) As Boolean
        If anSig Is Nothing OrElse anRec Is Nothing Then Return False
        Dim nIndex As Integer = Array.IndexOf(anRec, nRec)
        If nIndex < 0 OrElse nIndex >= anSig.Length Then Return False
        Return (CInt(anSig.GetValue(nIndex)) And CInt(IIf(bLong, SIG_LONG, SIG_SHORT))) <> 0
    End Function

    ''' <summary>Adds a long or short entry at nRec to the signal and record arrays</summary>
    Friend Sub AddSignal(ByVal nRec As Integer, ByVal bLong As Boolean, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef nNumSig As Integer)
        AddSignalValue(nRec, CInt(IIf(bLong, SIG_LONG, SIG_SHORT)), anSig, anRec, nNumSig)
    End Sub

    ''' <summary>
    ''' Adds the voted signal at nRec (an order's entry or exit) to the arrays, when the order was
    ''' executed there; a record already added last takes the signal's bits as well
    ''' </summary>
    Friend Sub AddSignalFromOrder(ByVal anVotedRec() As Integer, ByVal anVotedSig() As Integer, ByVal nRec As Integer, ByVal nExecution As Integer,
                                  ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef nNumSig As Integer)
        If nExecution = 0 OrElse anVotedRec Is Nothing OrElse anVotedSig Is Nothing Then Return
        Dim nIndex As Integer = Array.IndexOf(anVotedRec, nRec)
        If nIndex < 0 Then Return
        AddSignalValue(nRec, anVotedSig(nIndex), anSig, anRec, nNumSig)
    End Sub

    Private Sub AddSignalValue(ByVal nRec As Integer, ByVal nSig As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef nNumSig As Integer)
        If nNumSig > 0 AndAlso anRec(nNumSig - 1) = nRec Then
            anSig(nNumSig - 1) = anSig(nNumSig - 1) Or nSig
            Return
        End If
        ReDim Preserve anSig(nNumSig)
        ReDim Preserve anRec(nNumSig)
        anSig(nNumSig) = nSig
        anRec(nNumSig) = nRec
        nNumSig += 1
    End Sub

    ''' <summary>True when the order's side passes its cutoff (by prediction, or by score) at the signal</summary>
    Friend Function FilterByOrder(ByVal oOrder As COrderStrategy, ByVal afPredictionLong() As Single, ByVal anScoreLong() As Short,
                                  ByVal afPredictionShort() As Single, ByVal anScoreShort() As Short, ByVal bTargetCutoff As Boolean,
                                  ByVal fLongCutoff As Single, ByVal fShortCutoff As Single) As Boolean
        Dim nRec As Integer = oOrder.nSigEntryRec
        Dim afPrediction() As Single = If(oOrder.bLong, afPredictionLong, afPredictionShort)
        Dim anScore() As Short = If(oOrder.bLong, anScoreLong, anScoreShort)
        If nRec < 0 Then Return False
        If bTargetCutoff Then
            If afPrediction Is Nothing OrElse nRec >= afPrediction.Length Then Return False
            Return afPrediction(nRec) >= If(oOrder.bLong, fLongCutoff, fShortCutoff)
        End If
        If anScore Is Nothing OrElse nRec >= anScore.Length Then Return False
        Return anScore(nRec) >= If(oOrder.bLong, fLongCutoff, fShortCutoff)
    End Function

#End Region

#Region " Inputs "

    ''' <summary>The measurement types of the inputs one side uses, in order</summary>
    Friend Function GetInputTypes(ByVal colInputs As Collection, ByVal bLong As Boolean) As enuAIMeasurementType()
        Dim lstTypes As New List(Of enuAIMeasurementType)
        For Each tInput As TypeInput In colInputs
            If tInput.nSignal <> CType(IIf(bLong, enuAISignalType.enuShort, enuAISignalType.enuLong), enuAISignalType) Then lstTypes.Add(tInput.nType)
        Next
        Return lstTypes.ToArray
    End Function

    ''' <summary>Reads the inputs table (by Number) into a Collection of TypeInput</summary>
    Friend Sub InitInputs(ByVal dtInputs As DataTable, ByVal dtParams As DataTable, ByVal nAIType As enuAIType, ByVal bFilter As Boolean, ByRef colInputs As Collection)
        colInputs = New Collection
        If dtInputs Is Nothing Then Return
        For Each oRow As DataRow In dtInputs.Select("", "Number ASC")
            Dim tInput As New TypeInput
            tInput.tBinSettings.Initialize()
            With tInput
                .nNumber = CInt(Field(oRow, "Number", 0))
                .sFormula = CStr(Field(oRow, "Measurement", ""))
                .sCondition = CStr(Field(oRow, "Condition", ""))
                .sSymbol = CStr(Field(oRow, "Symbol", ""))
                .nTimeframe = CInt(Field(oRow, "Timeframe", 0))
                .bDynamic = CBool(Field(oRow, "Dynamic", False))
                .nTolerance = CInt(Field(oRow, "Tolerance", -1))
                .nSignal = CType(CInt(Field(oRow, "Signal", 0)), enuAISignalType)
                .nType = CType(CInt(Field(oRow, "Type", CInt(IIf(bFilter, enuAIMeasurementType.enuFilter, enuAIMeasurementType.enuContinuous)))), enuAIMeasurementType)
                .nIndexSystemMeas = -1
                .bRequired = CBool(Field(oRow, "Req", False))
                .bPreserveLong = CBool(Field(oRow, "PreserveGeneLong", False))
                .bPreserveShort = CBool(Field(oRow, "PreserveGeneShort", False))
                .bFrequencyDomain = CBool(Field(oRow, "FrequencyDomain", False))
                .sFrequencyDomain = CStr(Field(oRow, "FDFormula", ""))
                .nFrequencyDomain = CInt(Field(oRow, "FDParent", 0))
                .bDisabledLong = CBool(Field(oRow, "DisabledLong", False))
                .bDisabledShort = CBool(Field(oRow, "DisabledShort", False))
                .nIterationsLong = CInt(Field(oRow, "IterationsLong", 0))
                .nIterationsShort = CInt(Field(oRow, "IterationsShort", 0))
                .nUsedLong = CInt(Field(oRow, "UsedLong", 0))
                .nUsedShort = CInt(Field(oRow, "UsedShort", 0))
                .nRemovedLong = CInt(Field(oRow, "RemovedLong", 0))
                .nRemovedShort = CInt(Field(oRow, "RemovedShort", 0))
                .dDeltaFitnessLong = CDbl(Field(oRow, "DeltaFitnessLong", 0.0))
                .dDeltaFitnessShort = CDbl(Field(oRow, "DeltaFitnessShort", 0.0))
                .dDFStDevLong = CDbl(Field(oRow, "StDevLong", 0.0))
                .dDFStDevShort = CDbl(Field(oRow, "StDevShort", 0.0))
                .dDeltaPPTLong = CDbl(Field(oRow, "DeltaPPTLong", 0.0))
                .dDeltaPPTShort = CDbl(Field(oRow, "DeltaPPTShort", 0.0))
                .dStDevPPTLong = CDbl(Field(oRow, "StdevPPTLong", 0.0))
                .dStDevPPTShort = CDbl(Field(oRow, "StdevPPTShort", 0.0))
                .dDeltaHRLong = CDbl(Field(oRow, "DeltaHRLong", 0.0))
                .dDeltaHRShort = CDbl(Field(oRow, "DeltaHRShort", 0.0))
                .dStDevHRLong = CDbl(Field(oRow, "StdevHRLong", 0.0))
                .dStDevHRShort = CDbl(Field(oRow, "StdevHRShort", 0.0))
                .dDeltaECLong = CDbl(Field(oRow, "DeltaECLong", 0.0))
                .dDeltaECShort = CDbl(Field(oRow, "DeltaECShort", 0.0))
                .dStDevECLong = CDbl(Field(oRow, "StdevECLong", 0.0))
                .dStDevECShort = CDbl(Field(oRow, "StdevECShort", 0.0))
                .tBinSettings.nBinningMethod = CType(CInt(Field(oRow, "Method", CInt(.tBinSettings.nBinningMethod))), enuBinningMethod)
                .tBinSettings.nNumBinsSamples = CInt(Field(oRow, "BinsSamples", .tBinSettings.nNumBinsSamples))
                .tBinSettings.fMinBin = CSng(Field(oRow, "Min", .tBinSettings.fMinBin))
                .tBinSettings.fMaxBin = CSng(Field(oRow, "Max", .tBinSettings.fMaxBin))
                .tBinSettings.nNumBinsSize = CInt(Field(oRow, "BinsSize", .tBinSettings.nNumBinsSize))
                .tBinSettings.sCustomBoundaries = CStr(Field(oRow, "Custom", .tBinSettings.sCustomBoundaries))
            End With
            colInputs.Add(tInput)
        Next
    End Sub

    ''' <summary>
    ''' Writes the inputs back into their table, numbered 1 to Count in their order (a value only
    ''' where it changed, so GetChanges tells an edit); rows past the last input, and their
    ''' parameters, are deleted
    ''' </summary>
    Friend Sub UpdateAIDataTables(ByVal colInputs As Collection, ByVal nAIType As enuAIType, ByVal bFilter As Boolean, ByVal dtInputs As DataTable, ByVal dtParams As DataTable)
        If dtInputs Is Nothing Then Return
        Dim nCount As Integer = If(colInputs Is Nothing, 0, colInputs.Count)
        For Each oRow As DataRow In dtInputs.Select("Number > " & nCount)
            oRow.Delete()
        Next
        If dtParams IsNot Nothing Then
            For Each oRow As DataRow In dtParams.Select("Number > " & nCount)
                oRow.Delete()
            Next
        End If
        For nInput As Integer = 1 To nCount
            Dim tInput As TypeInput = CType(colInputs(nInput), TypeInput)
            Dim aoRows() As DataRow = dtInputs.Select("Number = " & nInput)
            Dim oRow As DataRow
            If aoRows.Length = 0 Then
                oRow = dtInputs.NewRow
                For Each oColumn As DataColumn In dtInputs.Columns
                    If oColumn.DataType Is GetType(String) Then oRow(oColumn) = "" Else oRow(oColumn) = Convert.ChangeType(0, oColumn.DataType)
                Next
                oRow("Number") = nInput
                dtInputs.Rows.Add(oRow)
            Else
                oRow = aoRows(0)
            End If
            With tInput
                SetField(oRow, "Measurement", .sFormula)
                SetField(oRow, "Condition", .sCondition)
                SetField(oRow, "Symbol", .sSymbol)
                SetField(oRow, "Timeframe", .nTimeframe)
                SetField(oRow, "Dynamic", .bDynamic)
                SetField(oRow, "Tolerance", .nTolerance)
                SetField(oRow, "Signal", CInt(.nSignal))
                SetField(oRow, "Type", CInt(.nType))
                SetField(oRow, "Req", .bRequired)
                SetField(oRow, "PreserveGeneLong", .bPreserveLong)
                SetField(oRow, "PreserveGeneShort", .bPreserveShort)
                SetField(oRow, "FrequencyDomain", .bFrequencyDomain)
                SetField(oRow, "FDFormula", .sFrequencyDomain)
                SetField(oRow, "FDParent", .nFrequencyDomain)
                SetField(oRow, "DisabledLong", .bDisabledLong)
                SetField(oRow, "DisabledShort", .bDisabledShort)
                SetField(oRow, "IterationsLong", .nIterationsLong)
                SetField(oRow, "IterationsShort", .nIterationsShort)
                SetField(oRow, "UsedLong", .nUsedLong)
                SetField(oRow, "UsedShort", .nUsedShort)
                SetField(oRow, "RemovedLong", .nRemovedLong)
                SetField(oRow, "RemovedShort", .nRemovedShort)
                SetField(oRow, "DeltaFitnessLong", .dDeltaFitnessLong)
                SetField(oRow, "DeltaFitnessShort", .dDeltaFitnessShort)
                SetField(oRow, "StDevLong", .dDFStDevLong)
                SetField(oRow, "StDevShort", .dDFStDevShort)
                SetField(oRow, "DeltaPPTLong", .dDeltaPPTLong)
                SetField(oRow, "DeltaPPTShort", .dDeltaPPTShort)
                SetField(oRow, "StdevPPTLong", .dStDevPPTLong)
                SetField(oRow, "StdevPPTShort", .dStDevPPTShort)
                SetField(oRow, "DeltaHRLong", .dDeltaHRLong)
                SetField(oRow, "DeltaHRShort", .dDeltaHRShort)
                SetField(oRow, "StdevHRLong", .dStDevHRLong)
                SetField(oRow, "StdevHRShort", .dStDevHRShort)
                SetField(oRow, "DeltaECLong", .dDeltaECLong)
                SetField(oRow, "DeltaECShort", .dDeltaECShort)
                SetField(oRow, "StdevECLong", .dStDevECLong)
                SetField(oRow, "StdevECShort", .dStDevECShort)
                SetField(oRow, "Method", CInt(.tBinSettings.nBinningMethod))
                SetField(oRow, "BinsSamples", .tBinSettings.nNumBinsSamples)
                SetField(oRow, "Min", .tBinSettings.fMinBin)
                SetField(oRow, "Max", .tBinSettings.fMaxBin)
                SetField(oRow, "BinsSize", .tBinSettings.nNumBinsSize)
                SetField(oRow, "Custom", If(.tBinSettings.sCustomBoundaries, ""))
            End With
        Next
    End Sub

    Private Function Field(ByVal oRow As DataRow, ByVal sColumn As String, ByVal oDefault As Object) As Object
        If Not oRow.Table.Columns.Contains(sColumn) OrElse IsDBNull(oRow(sColumn)) Then Return oDefault
        Return oRow(sColumn)
    End Function

    Private Sub SetField(ByVal oRow As DataRow, ByVal sColumn As String, ByVal oValue As Object)
        If Not oRow.Table.Columns.Contains(sColumn) Then Return
        If oValue Is Nothing Then oValue = ""
        Dim oNew As Object = Convert.ChangeType(oValue, oRow.Table.Columns(sColumn).DataType, Globalization.CultureInfo.InvariantCulture)
        If IsDBNull(oRow(sColumn)) OrElse Not oRow(sColumn).Equals(oNew) Then oRow(sColumn) = oNew
    End Sub

    ''' <summary>
    ''' Fills the values a newer column added to the inputs table left empty (the block's table, or
    ''' its filters' with bFilter) with the column's zero
    ''' </summary>
    Friend Sub UpdateMeasurements(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal nAIType As enuAIType, Optional ByVal bFilter As Boolean = False)
        Dim sTable As String = sUniqueID & InputsTable(nAIType, bFilter)
        If Not oConn.TableExists(sTable) Then Return
        Dim dtInputs As DataTable = oConn.GetDataTable("SELECT * FROM [" & sTable & "]", sTable)
        For Each oColumn As DataColumn In dtInputs.Columns
            Dim sZero As String = If(oColumn.DataType Is GetType(String), "''", "0")
            oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [" & oColumn.ColumnName & "] = " & sZero & " WHERE [" & oColumn.ColumnName & "] IS NULL")
        Next
        dtInputs.Dispose()
    End Sub

    Private Function InputsTable(ByVal nAIType As enuAIType, ByVal bFilter As Boolean) As String
        Select Case nAIType
            Case enuAIType.enuGeneticAlgorithm
                Return If(bFilter, "_DataFilters", "_GAGenes")
            Case enuAIType.enuAIConsensus
                Return "_Variables"
            Case enuAIType.enuTradeScope
                Return "Measurements"
            Case Else
                Return "_NNInputs"
        End Select
    End Function

#End Region

#Region " Scripts "

    Private Function IsBooleanInput(ByVal tInput As TypeInput, ByVal bFilter As Boolean) As Boolean
        Return bFilter OrElse tInput.nType = enuAIMeasurementType.enuBinary OrElse tInput.nType = enuAIMeasurementType.enuFilter
    End Function

    Private Function HasScript(ByVal tInput As TypeInput) As Boolean
        Return tInput.nType <> enuAIMeasurementType.enuSymbol AndAlso tInput.nType <> enuAIMeasurementType.enuGroup AndAlso tInput.sFormula IsNot Nothing AndAlso tInput.sFormula.Trim.Length > 0
    End Function

    Private Function SaveOneScript(ByVal bBoolean As Boolean, ByVal bStrategy As Boolean, ByVal sProject As String, ByVal sName As String, ByVal sFormula As String, ByVal hsScripts As HashSet(Of String)) As String
        Dim nType As enumVBAScriptType
        If bStrategy Then
            nType = If(bBoolean, enumVBAScriptType.enuFilters, enumVBAScriptType.enuTrades)
        Else
            nType = If(bBoolean, enumVBAScriptType.enuTradeScopesBoolen, enumVBAScriptType.enuTradeScopesFloat)
        End If
        Dim sPath As String = CALMEVIA.CIDE.SaveScript(nType, sProject, sName, "Return " & sFormula, True)
        If hsScripts IsNot Nothing Then hsScripts.Add(sPath)
        Return sPath
    End Function

    ''' <summary>
    ''' Saves each input's formula (and condition) as a script of the project, and the long and short
    ''' targets under the root name; the paths saved go into hsScripts (what must not be deleted)
    ''' </summary>
    Friend Function SaveInputScripts(ByVal dtInputs As DataTable, ByVal sTargetLong As String, ByVal sTargetShort As String, ByVal sRootName As String,
                                     ByVal sBaseName As String, ByVal sProject As String, ByVal nAIType As enuAIType, ByVal bStrategy As Boolean,
                                     ByVal bFilter As Boolean, ByVal hsScripts As HashSet(Of String)) As Boolean
        Dim colInputs As Collection = Nothing
        Try
            InitInputs(dtInputs, Nothing, nAIType, bFilter, colInputs)
            For Each tInput As TypeInput In colInputs
                If HasScript(tInput) Then SaveOneScript(IsBooleanInput(tInput, bFilter), bStrategy, sProject, sBaseName & tInput.nNumber, tInput.sFormula, hsScripts)
                If tInput.sCondition IsNot Nothing AndAlso tInput.sCondition.Trim.Length > 0 Then
                    SaveOneScript(True, bStrategy, sProject, sBaseName & tInput.nNumber & SCRIPT_CONDITION, tInput.sCondition, hsScripts)
                End If
            Next
            If sTargetLong IsNot Nothing AndAlso sTargetLong.Trim.Length > 0 Then SaveOneScript(False, bStrategy, sProject, sRootName & SCRIPT_TARGET_LONG, sTargetLong, hsScripts)
            If sTargetShort IsNot Nothing AndAlso sTargetShort.Trim.Length > 0 Then SaveOneScript(False, bStrategy, sProject, sRootName & SCRIPT_TARGET_SHORT, sTargetShort, hsScripts)
            Return True
        Catch ex As Exception
            modOTError.Log("SaveInputScripts: {0}: {1}", sProject, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Compiles the strategy's (or the TradeScope's) script project</summary>
    Friend Function CompileInputScripts(ByVal sProject As String, ByVal bStrategy As Boolean) As Boolean
        Dim sError As String = Nothing
        Dim nProject As enuVBACompileProject = If(bStrategy, enuVBACompileProject.enuStrategy, enuVBACompileProject.TradeScopeLibrary)
        Dim bOK As Boolean = CALMEVIA.CIDE.GetInstance.Compile(nProject, sProject, False, False, False, False, Nothing, sError)
        If sError IsNot Nothing AndAlso sError.Length > 0 Then modOTError.Log("CompileInputScripts: {0}: {1}", sProject, sError)
        Return bOK
    End Function

    Private Function RunFloatScript(ByVal sName As String, ByVal oDP As CNSDPBase) As Single()
        Dim oFunc As New CALMEVIA.CVBAFuncFloat(sName)
        Dim afData() As Single = Nothing
        Try
            If Not oFunc.GetFloatData(oDP, goIndiLib, afData) Then afData = Nothing
        Finally
            oFunc.Dispose()
        End Try
        Return afData
    End Function

    Private Function RunBooleanScript(ByVal sName As String, ByVal oDP As CNSDPBase) As Boolean()
        Dim oFunc As New CALMEVIA.CVBAFuncBool(sName)
        Dim abData() As Boolean = Nothing
        Try
            If Not oFunc.GetBooleanData(oDP, 0, oDP.NumRec - 1, goIndiLib, Nothing, Nothing, abData) Then abData = Nothing
        Finally
            oFunc.Dispose()
        End Try
        Return abData
    End Function

    ''' <summary>The data an input reads: its symbol (the data's own when empty) in its timeframe</summary>
    Private Function GetInputDP(ByVal oDP As CNSDPBase, ByVal tInput As TypeInput, ByVal colTimeframes As SortedList) As CNSDPBase
        Dim nPeriodicity As enuPeriodicity = oDP.Periodicity
        Dim nCompression As Short = oDP.Compression
        If tInput.nTimeframe <> 0 AndAlso colTimeframes IsNot Nothing Then
            Dim nIndex As Integer = colTimeframes.IndexOfKey(New CPeriod(oDP.Periodicity, oDP.Compression)) + tInput.nTimeframe
            If nIndex < 0 OrElse nIndex >= colTimeframes.Count Then Return Nothing
            Dim oPeriod As CPeriod = CType(colTimeframes.GetByIndex(nIndex), CPeriod)
            nPeriodicity = oPeriod.Periodicity
            nCompression = oPeriod.Compression
        End If
        Dim bOtherSymbol As Boolean = tInput.sSymbol IsNot Nothing AndAlso tInput.sSymbol.Trim.Length > 0 AndAlso String.Compare(tInput.sSymbol.Trim, oDP.Symbol, True) <> 0
        If Not bOtherSymbol AndAlso nPeriodicity = oDP.Periodicity AndAlso nCompression = oDP.Compression Then Return oDP
        Return oDP.GetDPEx(If(bOtherSymbol, tInput.sSymbol.Trim, oDP.Symbol), oDP.Country, oDP.Exchange, oDP.SymbolType, nPeriodicity, nCompression)
    End Function

    ''' <summary>
    ''' Uploads each input's value (afData(input, record), input 0 left for the target) and its
    ''' condition (abData, True where it holds or none is set) over the records nStartRec to
    ''' nStartRec + nNumRec - 1; a value the input has not got there is NaN
    ''' </summary>
    Friend Function UploadData(ByVal colInputs As Collection, ByVal sStrategyPath As String, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer,
                               ByVal nNumRec As Integer, ByVal sVBABaseName As String, ByRef afData(,) As Single, ByRef abData(,) As Boolean,
                               ByVal nAIType As enuAIType, ByVal bFilter As Boolean, ByVal colTimeframes As SortedList) As Boolean
        If colInputs Is Nothing OrElse oDP Is Nothing OrElse nNumRec <= 0 Then Return False
        Dim nEnd As Integer = Math.Min(nStartRec + nNumRec, oDP.NumRec) - 1
        ReDim afData(colInputs.Count, nStartRec + nNumRec - 1)
        ReDim abData(colInputs.Count, nStartRec + nNumRec - 1)
        Dim sStrategy As String = IO.Path.GetFileNameWithoutExtension(sStrategyPath)

        For nInput As Integer = 1 To colInputs.Count
            Dim tInput As TypeInput = CType(colInputs(nInput), TypeInput)
            Dim afValues() As Single = Nothing
            Dim abCondition() As Boolean = Nothing
            Dim oInputDP As CNSDPBase = GetInputDP(oDP, tInput, colTimeframes)
            If Not HasScript(tInput) Then
                afValues = New Single(oDP.NumRec - 1) {}
                oInputDP = oDP
            ElseIf oInputDP IsNot Nothing AndAlso oInputDP.NumRec > 0 Then
                If IsBooleanInput(tInput, bFilter) Then
                    Dim abValues() As Boolean = RunBooleanScript(sVBABaseName & tInput.nNumber, oInputDP)
                    If abValues IsNot Nothing Then afValues = Array.ConvertAll(abValues, Function(b) CSng(IIf(b, 1, 0)))
                Else
                    afValues = RunFloatScript(sVBABaseName & tInput.nNumber, oInputDP)
                End If
                If afValues IsNot Nothing AndAlso tInput.nType = enuAIMeasurementType.enuTrinary AndAlso tInput.nTolerance > 0 Then HoldSignals(afValues, tInput.nTolerance)
                If tInput.sCondition IsNot Nothing AndAlso tInput.sCondition.Trim.Length > 0 Then
                    abCondition = RunBooleanScript(sVBABaseName & tInput.nNumber & SCRIPT_CONDITION, oInputDP)
                End If
            End If
            If afValues Is Nothing Then LogBadInput(tInput.sFormula, tInput.sSymbol, oDP, sStrategy, "UploadData", "no values")

            For nRec As Integer = nStartRec To nStartRec + nNumRec - 1
                Dim nInputRec As Integer = -1
                If nRec <= nEnd AndAlso afValues IsNot Nothing Then
                    nInputRec = If(oInputDP Is oDP, nRec, oInputDP.FindRecordByCloseDate(oDP.CloseDate(nRec)))
                End If
                If nInputRec >= 0 AndAlso nInputRec < afValues.Length Then
                    afData(nInput, nRec) = afValues(nInputRec)
                    abData(nInput, nRec) = abCondition Is Nothing OrElse (nInputRec < abCondition.Length AndAlso abCondition(nInputRec))
                Else
                    afData(nInput, nRec) = Single.NaN
                End If
            Next
        Next
        Return True
    End Function

    ' A signal state holds for nTolerance bars after the signal, where no other signal is
    Private Sub HoldSignals(ByVal afValues() As Single, ByVal nTolerance As Integer)
        Dim fLast As Single = 0
        Dim nAge As Integer = nTolerance + 1
        For nRec As Integer = 0 To afValues.Length - 1
            If afValues(nRec) <> 0 AndAlso Not Single.IsNaN(afValues(nRec)) Then
                fLast = afValues(nRec)
                nAge = 0
            Else
                nAge += 1
                If nAge <= nTolerance Then afValues(nRec) = fLast
            End If
        Next
    End Sub

#End Region

#Region " Targets "

    ''' <summary>
    ''' The one trade a long or short signal at nRec gives through the block's trade plan or stops;
    ''' False when there is none, or it has not been closed in the data
    ''' </summary>
    Friend Function GetTargetOrders(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal oDP As COTDPBase, ByVal oSymbol As LandeBex,
                                    ByVal bTradePlan As Boolean, ByVal oTradePlans As CBlockTradePlans, ByVal oStops As CBlockStops,
                                    ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase,
                                    ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal sUniqueID As String, ByVal sSystemName As String,
                                    ByRef nBarsInTrade As Integer, ByRef oOrder As COrderStrategy) As Boolean
        nBarsInTrade = 0
        oOrder = Nothing
        If oDP Is Nothing OrElse nRec < 0 OrElse nRec >= oDP.NumRec - 1 Then Return False
        Dim anSig(oDP.NumRec - 1) As Integer
        anSig(nRec) = CInt(IIf(bLong, SIG_LONG, SIG_SHORT))
        Dim aoOrders() As COrderStrategy = Nothing
        If bTradePlan AndAlso oTradePlans IsNot Nothing Then
            oTradePlans.GetStops(oDP, anSig, nRec, oSymbol, tSettings, sUniqueID, sSystemName, oTradePlans.GetEntryType, aoOrders)
        ElseIf oStops IsNot Nothing Then
            oStops.GetStops(oDP, anSig, anLongScore, anShortScore, nRec, oSymbol, tSettings, oResult, aoOrders, Nothing)
        End If
        If aoOrders Is Nothing OrElse aoOrders.Length = 0 OrElse aoOrders(0) Is Nothing Then Return False
        oOrder = aoOrders(0)
        If oOrder.bLong <> bLong OrElse oOrder.nExitExecution = 0 OrElse oOrder.nExitRec < oOrder.nEntryRec Then Return False
        nBarsInTrade = oOrder.nExitRec - nRec
        Return True
    End Function

    ''' <summary>The trade's move over the path it took: net close change over the sum of the bar-to-bar changes</summary>
    Friend Function SignalToNoiseRatio(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As CNSDPBase) As Single
        Dim nEnd As Integer = Math.Min(nRec + nBarsInTrade, oDP.NumRec - 1)
        If nEnd <= nRec Then Return 0
        Dim dNoise As Double = 0
        For n As Integer = nRec + 1 To nEnd
            dNoise += Math.Abs(oDP.Close(n) - oDP.Close(n - 1))
        Next
        If dNoise = 0 Then Return 0
        Return CSng((oDP.Close(nEnd) - oDP.Close(nRec)) * If(bLong, 1, -1) / dNoise)
    End Function

    ''' <summary>The trade's profit (percent) over its worst adverse excursion (percent of the entry close)</summary>
    Friend Function Excursion(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal fProfit As Single, ByVal oDP As CNSDPBase) As Single
        Dim nEnd As Integer = Math.Min(nRec + nBarsInTrade, oDP.NumRec - 1)
        Dim fEntry As Single = oDP.Close(nRec)
        If fEntry = 0 OrElse nEnd <= nRec Then Return 0
        Dim fAdverse As Single = 0
        For n As Integer = nRec + 1 To nEnd
            fAdverse = Math.Max(fAdverse, CSng(IIf(bLong, fEntry - oDP.Low(n), oDP.High(n) - fEntry)) / fEntry * 100)
        Next
        If fAdverse <= 0 Then Return fProfit
        Return fProfit / fAdverse
    End Function

    ''' <summary>The trade's close-to-close move in units of the average true range at the signal (Wilder's)</summary>
    Friend Function WildersRisk(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As CNSDPBase) As Single
        Dim nEnd As Integer = Math.Min(nRec + nBarsInTrade, oDP.NumRec - 1)
        Dim fATR As Single = oDP.ATR(nRec)
        If fATR <= 0 OrElse nEnd <= nRec Then Return 0
        Return (oDP.Close(nEnd) - oDP.Close(nRec)) * If(bLong, 1, -1) / fATR
    End Function

    ''' <summary>High-low range of the trade's bars as a percent of the entry close (nParameter bars when the trade has none)</summary>
    Friend Function Range(ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As CNSDPBase, ByVal fParameter As Single) As Single
        Dim nEnd As Integer = TargetEnd(nRec, nBarsInTrade, oDP, fParameter)
        If nEnd <= nRec OrElse oDP.Close(nRec) = 0 Then Return 0
        Dim fHigh As Single = Single.MinValue, fLow As Single = Single.MaxValue
        For n As Integer = nRec + 1 To nEnd
            fHigh = Math.Max(fHigh, oDP.High(n))
            fLow = Math.Min(fLow, oDP.Low(n))
        Next
        Return (fHigh - fLow) / oDP.Close(nRec) * 100
    End Function

    ''' <summary>The net close change over the trade's bars as a percent of the entry close</summary>
    Friend Function NetRange(ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As CNSDPBase, ByVal fParameter As Single) As Single
        Dim nEnd As Integer = TargetEnd(nRec, nBarsInTrade, oDP, fParameter)
        If nEnd <= nRec OrElse oDP.Close(nRec) = 0 Then Return 0
        Return (oDP.Close(nEnd) - oDP.Close(nRec)) / oDP.Close(nRec) * 100
    End Function

    ''' <summary>How often the close change changed its sign over the trade's bars</summary>
    Friend Function RangeSignChanges(ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As CNSDPBase) As Single
        Dim nEnd As Integer = Math.Min(nRec + nBarsInTrade, oDP.NumRec - 1)
        Dim nChanges As Integer = 0, nLastSign As Integer = 0
        For n As Integer = nRec + 1 To nEnd
            Dim nSign As Integer = Math.Sign(oDP.Close(n) - oDP.Close(n - 1))
            If nSign <> 0 Then
                If nLastSign <> 0 AndAlso nSign <> nLastSign Then nChanges += 1
                nLastSign = nSign
            End If
        Next
        Return nChanges
    End Function

    ''' <summary>How often a bar's direction (close against open) changed over the trade's bars</summary>
    Friend Function DirectionChanges(ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As CNSDPBase) As Single
        Dim nEnd As Integer = Math.Min(nRec + nBarsInTrade, oDP.NumRec - 1)
        Dim nChanges As Integer = 0, nLastSign As Integer = 0
        For n As Integer = nRec + 1 To nEnd
            Dim nSign As Integer = Math.Sign(oDP.Close(n) - oDP.Open(n))
            If nSign <> 0 Then
                If nLastSign <> 0 AndAlso nSign <> nLastSign Then nChanges += 1
                nLastSign = nSign
            End If
        Next
        Return nChanges
    End Function

    ''' <summary>
    ''' The Hurst exponent of the closes over the trade's bars (nParameter bars when it has none), by
    ''' rescaled range: log(R/S) over log(n)
    ''' </summary>
    Friend Function HurstExponent(ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As CNSDPBase, ByVal fParameter As Single) As Single
        Dim nEnd As Integer = TargetEnd(nRec, nBarsInTrade, oDP, fParameter)
        Dim nCount As Integer = nEnd - nRec
        If nCount < 2 Then Return 0
        Dim adReturns(nCount - 1) As Double
        Dim dMean As Double = 0
        For n As Integer = 0 To nCount - 1
            Dim fPrev As Single = oDP.Close(nRec + n)
            adReturns(n) = If(fPrev > 0 AndAlso oDP.Close(nRec + n + 1) > 0, Math.Log(oDP.Close(nRec + n + 1) / fPrev), 0)
            dMean += adReturns(n) / nCount
        Next
        Dim dSum As Double = 0, dMax As Double = Double.MinValue, dMin As Double = Double.MaxValue, dVar As Double = 0
        For n As Integer = 0 To nCount - 1
            dSum += adReturns(n) - dMean
            dMax = Math.Max(dMax, dSum)
            dMin = Math.Min(dMin, dSum)
            dVar += (adReturns(n) - dMean) ^ 2
        Next
        Dim dStDev As Double = Math.Sqrt(dVar / nCount)
        If dStDev = 0 OrElse dMax - dMin <= 0 Then Return 0
        Return CSng(Math.Log((dMax - dMin) / dStDev) / Math.Log(nCount))
    End Function

    Private Function TargetEnd(ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As CNSDPBase, ByVal fParameter As Single) As Integer
        Dim nBars As Integer = If(nBarsInTrade > 0, nBarsInTrade, CInt(fParameter))
        Return Math.Min(nRec + nBars, oDP.NumRec - 1)
    End Function

    Private ReadOnly mcolTargetSeries As New Dictionary(Of String, KeyValuePair(Of CNSDPBase, Single()))

    ''' <summary>The block's long or short target script's value at the trade's exit bar</summary>
    Friend Function VBATarget(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As CNSDPBase, ByVal sRootName As String) As Single
        Dim sName As String = sRootName & If(bLong, SCRIPT_TARGET_LONG, SCRIPT_TARGET_SHORT)
        Dim afSeries() As Single = Nothing
        SyncLock mcolTargetSeries
            If mcolTargetSeries.ContainsKey(sName) AndAlso mcolTargetSeries(sName).Key Is oDP Then afSeries = mcolTargetSeries(sName).Value
        End SyncLock
        If afSeries Is Nothing Then
            afSeries = RunFloatScript(sName, oDP)
            SyncLock mcolTargetSeries
                mcolTargetSeries(sName) = New KeyValuePair(Of CNSDPBase, Single())(oDP, afSeries)
            End SyncLock
        End If
        Dim nExit As Integer = nRec + nBarsInTrade
        If afSeries Is Nothing OrElse nExit < 0 OrElse nExit >= afSeries.Length Then Return Single.NaN
        Return afSeries(nExit)
    End Function

#End Region

#Region " Training period, stops "

    ''' <summary>
    ''' The records a network trains on, within nStartRec to nStartRec + nNumRec - 1: the backtest
    ''' period of the settings (bBackTest), else the nBarsPriorTo bars up to dLastDate; never before
    ''' nWarmUp. Returns the number of records.
    ''' </summary>
    Friend Function GetTrainingPeriod(ByVal dLastDate As Date, ByVal nBarsPriorTo As Integer, ByVal bBackTest As Boolean, ByVal oDP As CNSDPBase,
                                      ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal nWarmUp As Integer,
                                      ByRef nTrainStart As Integer, ByRef nTrainNumRec As Integer) As Integer
        Dim nFirst, nLast As Integer
        If bBackTest Then
            If tSettings.bFloatingBacktest Then
                nLast = oDP.FindRecordByDate(tSettings.dBTEndDate)
                nFirst = nLast - tSettings.nLenBT + 1
            Else
                nFirst = oDP.FindRecordByDate(tSettings.dBTFixedStartDate)
                nLast = oDP.FindRecordByDate(tSettings.dBTFixedEndDate)
            End If
        Else
            nLast = oDP.FindRecordByDate(dLastDate)
            nFirst = nLast - nBarsPriorTo + 1
        End If
        nFirst = Math.Max(Math.Max(nFirst, nStartRec), nWarmUp)
        nLast = Math.Min(nLast, nStartRec + nNumRec - 1)
        nTrainStart = Math.Max(nFirst, 0)
        nTrainNumRec = Math.Max(nLast - nTrainStart + 1, 0)
        Return nTrainNumRec
    End Function

    ''' <summary>
    ''' The stops a block's targets are measured with (the N-bar and next pivot point stops in their
    ''' settings, see ctlOptimizationMetrics); a trade plan the block holds measures them instead
    ''' </summary>
    Friend Sub InitStops(ByVal oIni As CIni, ByVal sStrategyPath As String, ByRef oTradePlans As CBlockTradePlans, ByRef oStops As CBlockStops,
                         ByRef oStopNBar As CStopBase, ByRef oStopNPP As CStopBase, ByRef bTradePlan As Boolean, ByVal bInitStops As Boolean)
        Dim bReversing As Boolean, nOptimizeBy As enuCalculationType
        If bInitStops OrElse oStopNBar Is Nothing OrElse oStopNPP Is Nothing Then
            ctlOptimizationMetrics.LoadSettings(oIni, oStops, oStopNBar, oStopNPP, False, bReversing, False, nOptimizeBy, enuCalculationType.enuOptNetProfit)
        Else
            oStops = New CBlockStops
            If oStopNPP.Enabled Then oStops.AddStop(oStopNPP)
            If oStopNBar.Enabled Then oStops.AddStop(oStopNBar)
        End If
        bTradePlan = oTradePlans IsNot Nothing
    End Sub

    ''' <summary>Saves a target stop's settings as ctlOptimizationMetrics reads them</summary>
    Friend Sub SaveStop(ByVal oIni As CIni, ByVal oStop As CStopBase)
        If oStop Is Nothing Then Return
        If TypeOf oStop Is NorriVo.CStops_NextPivotPoint Then
            oIni.SaveData("General", "NPPEnabled", oStop.Enabled)
            oIni.SaveData("General", "Term", CInt(oStop.Term))
        Else
            oIni.SaveData("General", "NBarEnabled", oStop.Enabled)
            oIni.SaveData("General", "NumBars", oStop.ParameterValue(0))
        End If
    End Sub

#End Region

#Region " Conversions of older tables "

    ''' <summary>Inputs tables before 2011 R3G have no Timeframe (the data's own) and no Dynamic column</summary>
    Friend Sub ConvertTo2011R3G(ByVal oConn As CADOConnection, ByVal sTable As String)
        AddColumn(oConn, sTable, "Timeframe", "INT", "0")
        AddColumn(oConn, sTable, "Dynamic", "BIT", "0")
    End Sub

    ''' <summary>
    ''' Tables from before 2006 name their inputs by indicator (Measurements, with the indicator's
    ''' parameters in Parameters): each becomes an input whose formula is the indicator with those
    ''' parameters, in the order of the old table
    ''' </summary>
    Friend Sub ConvertToOT2006(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal bGA As Boolean, ByVal sStrategyPath As String)
        Dim sOld As String = sUniqueID & "_Measurements"
        Dim sParams As String = sUniqueID & "_Parameters"
        Dim sNew As String = sUniqueID & If(bGA, "_GAGenes", "_NNInputs")
        If Not oConn.TableExists(sOld) OrElse Not oConn.TableExists(sNew) Then Return
        Dim dtOld As DataTable = oConn.GetDataTable("SELECT * FROM [" & sOld & "]", sOld)
        Dim nNumber As Integer = 0
        For Each oRow As DataRow In dtOld.Rows
            Dim sName As String = CStr(Field(oRow, "Name", ""))
            Dim sFormula As String = CStr(Field(oRow, "Measurement", ""))
            If gcolAllIndicators IsNot Nothing AndAlso gcolAllIndicators.Contains(sFormula) Then
                Dim oIndicator As CIndicatorBase = CVotingEngineLib.CreateIndicatorObject(CStr(gcolAllIndicators(sFormula)))
                If oIndicator IsNot Nothing Then
                    If oConn.TableExists(sParams) Then
                        Dim dtParams As DataTable = oConn.GetDataTable("SELECT * FROM [" & sParams & "] WHERE [Name]='" & modDBUtils.SQLFixup(sName) & "'", sParams)
                        For Each oParam As DataRow In dtParams.Rows
                            Dim nParam As Integer = CInt(oParam("Parameter"))
                            If nParam < oIndicator.NumParameters Then oIndicator.ParameterValue(CShort(nParam)) = CSng(oParam("Value"))
                        Next
                    End If
                    sFormula = oIndicator.ShortNameParam
                End If
            End If
            nNumber += 1
            Dim sSQL As String = "INSERT INTO [" & sNew & "] ([Number], [Measurement], [Symbol], [Tolerance], [Signal], [Type]" &
                If(bGA, ", [DisabledLong], [DisabledShort], [IterationsLong], [IterationsShort]", "") & ") VALUES (" & nNumber & ", '" &
                modDBUtils.SQLFixup(sFormula) & "', '" & modDBUtils.SQLFixup(CStr(Field(oRow, "Symbol", ""))) & "', -1, 0, " & CInt(enuAIMeasurementType.enuContinuous) &
                If(bGA, ", 0, 0, 0, 0", "") & ")"
            oConn.ExecuteNonQuery(sSQL)
        Next
        dtOld.Dispose()
    End Sub

    ' The GA's genes and filters tables took their newer columns over the 2016 and 2019 releases;
    ' each step adds the columns of today's layout that a table still lacks
    Private Sub AddGeneColumns(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        Dim sGenes As String = sUniqueID & "_GAGenes"
        Dim sFilters As String = sUniqueID & "_DataFilters"
        For Each sTable As String In New String() {sGenes, sFilters}
            ConvertTo2011R3G(oConn, sTable)
            AddColumn(oConn, sTable, "Req", "BIT", "0")
        Next
        For Each sColumn As String In New String() {"PreserveGeneLong", "PreserveGeneShort", "FrequencyDomain"}
            AddColumn(oConn, sGenes, sColumn, "BIT", "0")
        Next
        AddColumn(oConn, sGenes, "FDFormula", "TEXT(255)", "''")
        For Each sColumn As String In New String() {"FDParent", "UsedLong", "UsedShort", "RemovedLong", "RemovedShort"}
            AddColumn(oConn, sGenes, sColumn, "INT", "0")
        Next
        For Each sColumn As String In New String() {"DeltaFitness", "StDev", "DeltaPPT", "StdevPPT", "DeltaHR", "StdevHR", "DeltaEC", "StdevEC"}
            AddColumn(oConn, sGenes, sColumn & "Long", "FLOAT", "0")
            AddColumn(oConn, sGenes, sColumn & "Short", "FLOAT", "0")
        Next
    End Sub

    Private Sub AddColumn(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal sColumn As String, ByVal sType As String, ByVal sValue As String)
        If Not oConn.TableExists(sTable) OrElse oConn.FieldExists(sTable, sColumn) Then Return
        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [" & sColumn & "] " & sType & " NOT NULL")
        oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [" & sColumn & "] = " & sValue)
    End Sub

    Friend Sub ConvertTo2016R3G(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        AddGeneColumns(oConn, sUniqueID)
    End Sub
    Friend Sub ConvertTo2016R3H(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        AddGeneColumns(oConn, sUniqueID)
    End Sub
    Friend Sub ConvertTo2016R3I(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        AddGeneColumns(oConn, sUniqueID)
    End Sub
    Friend Sub ConvertTo2016R3I2(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        AddGeneColumns(oConn, sUniqueID)
    End Sub
    Friend Sub ConvertTo2016R3J(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        AddGeneColumns(oConn, sUniqueID)
    End Sub
    Friend Sub ConvertTo2019R2E(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        AddGeneColumns(oConn, sUniqueID)
    End Sub
    Friend Sub ConvertTo2019R2H(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        AddGeneColumns(oConn, sUniqueID)
    End Sub
    Friend Sub ConvertTo2019R2I(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        AddGeneColumns(oConn, sUniqueID)
    End Sub
    Friend Sub ConvertTo2019R2J(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        AddGeneColumns(oConn, sUniqueID)
    End Sub
    Friend Sub ConvertTo2019R2K(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        AddGeneColumns(oConn, sUniqueID)
    End Sub
    Friend Sub ConvertTo2019R2P(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        AddGeneColumns(oConn, sUniqueID)
    End Sub

#End Region

End Module
