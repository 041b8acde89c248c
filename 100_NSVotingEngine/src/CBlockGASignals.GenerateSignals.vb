Imports CallaRo
Imports PelviLix
Imports PelviLix.modAITypes
Imports PelviLix.modMiningUtils
Imports DaldeVex

' Written for this project: the members of the GA Signals block that its Analyze, probe and
' adjustment code call and that are in no file — the scoring of bars against the trained rules
' (GenerateSignals), the start time of a data collection, and the disabled genes' statement.
Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase

    ' When the data collection of a run started (its log line gives the seconds it took)
    Private mdtStartTime As Date

    ''' <summary>
    ''' Scores the bars nStartRec .. nStartRec + nNumRec - 1 against the trained rules of each side:
    ''' the genes' and data filters' values on the bars (with the symbol and group IDs), the filters
    ''' combined, each side's genes binned by the grid of the rules that apply to the bar (in a
    ''' dynamic GA those trained last before it), and the rules searched bar by bar. With oSignals
    ''' the long and short signals and their hit rates go into its vote line; without, each bar's
    ''' rule statistic comes back in anValuesLong and anValuesShort. A probe of a bar takes the rule
    ''' that matched there and its side's input values and bins.
    ''' </summary>
    Private Sub GenerateSignals(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings,
                                ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                ByVal sGroup As String, ByVal oProbe As CAIProbe, ByRef anValuesLong() As Integer, ByRef anValuesShort() As Integer)
        Dim afData(,) As Single = Nothing
        Dim afFilter(,) As Single = Nothing
        Dim colDataFilters As Collection
        Dim abLongFilter() As Boolean = Nothing, abShortFilter() As Boolean = Nothing
        Dim anLongFilterIndex() As Integer = Nothing, anShortFilterIndex() As Integer = Nothing
        Dim anDynamicIndex(nStartRec + nNumRec - 1) As Integer
        Dim aGenes() As enuAISignalType = GetSignalTypes(mcolGenes)
        Dim colSignals As New SortedList(Of Integer, Integer)
        Dim colInfo As New Dictionary(Of Integer, TypePatternSystemInfo)
        Dim anLongScore(oDP.NumRec - 1) As Short, anShortScore(oDP.NumRec - 1) As Short

        If matGA Is Nothing OrElse matGA.Length = 0 Then GetRules(Nothing)
        If Not UploadData(mcolGenes, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Gene", afData, Nothing, enuAIType.atMultiGA, False, mcolTimeframes) Then Return
        Call UploadSymbolAndGroupIDs(mcolGenes, oDP, nStartRec, nNumRec, sGroup, afData)

        colDataFilters = GetUserGADataFilters(tSettings)
        If colDataFilters Is Nothing OrElse colDataFilters.Count = 0 Then colDataFilters = mcolDataFilters
        If colDataFilters IsNot Nothing AndAlso colDataFilters.Count > 0 AndAlso
           UploadData(colDataFilters, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Filter", afFilter, Nothing, enuAIType.atMultiGA, True, mcolTimeframes) Then
            Call CombineFilterData(colDataFilters, nStartRec, nNumRec, afFilter, abLongFilter, abShortFilter, anLongFilterIndex, anShortFilterIndex, Nothing, Nothing)
        Else
            abLongFilter = Enumerable.Repeat(True, nStartRec + nNumRec).ToArray()
            abShortFilter = Enumerable.Repeat(True, nStartRec + nNumRec).ToArray()
        End If

        ' The rules of a bar: in a dynamic GA those trained last at or before its date (none before
        ' the first training), else the one set
        For nRec As Integer = 0 To nStartRec + nNumRec - 1
            anDynamicIndex(nRec) = -1
            For nGA As Integer = 0 To matGA.Length - 1
                If matGA(nGA).EndDataCollection <= oDP.Date(Math.Min(nRec, oDP.NumRec - 1)) Then anDynamicIndex(nRec) = nGA
            Next
        Next

        For Each bLong As Boolean In New Boolean() {True, False}
            Dim anSideGenes As New List(Of Integer)
            For nGene As Integer = 1 To mcolGenes.Count
                If aGenes(nGene) = enuAISignalType.asNeutral OrElse aGenes(nGene) = If(bLong, enuAISignalType.asLongSignals, enuAISignalType.asShortSignals) Then anSideGenes.Add(nGene)
            Next
            Dim afSide(Math.Max(anSideGenes.Count - 1, 0), nStartRec + nNumRec - 1) As Single
            Dim anDiscrete(nStartRec + nNumRec - 1, Math.Max(anSideGenes.Count - 1, 0)) As Integer
            For nRec As Integer = nStartRec To nStartRec + nNumRec - 1
                Dim oGA As CGeneticAlgorithm = If(anDynamicIndex(nRec) < 0, Nothing, If(bLong, matGA(anDynamicIndex(nRec)).LongGA, matGA(anDynamicIndex(nRec)).ShortGA))
                For nGene As Integer = 0 To anSideGenes.Count - 1
                    afSide(nGene, nRec) = afData(anSideGenes(nGene), nRec)
                    If oGA IsNot Nothing Then anDiscrete(nRec, nGene) = oGA.Discretize(bLong, nGene, afSide(nGene, nRec))
                Next
            Next

            Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing, atInfo() As TypePatternSystemInfo = Nothing
            Dim anScore() As Short = Nothing, anRules() As Integer = Nothing
            Dim aoProbes() As CAIProbe = New CAIProbe() {}
            Call SearchMatches(nStartRec, nNumRec, oSignals, afSide, If(bLong, abLongFilter, abShortFilter), anDiscrete, nPeriodicity, nCompression,
                               bLong, anSideGenes.Count, anDynamicIndex, anSig, anRec, atInfo, anScore, aoProbes, anRules)
            If bLong Then anValuesLong = anRules Else anValuesShort = anRules

            If anSig IsNot Nothing Then
                For n As Integer = 0 To anSig.Length - 1
                    colSignals(anRec(n)) = If(colSignals.ContainsKey(anRec(n)), colSignals(anRec(n)), 0) Or anSig(n)
                    If atInfo IsNot Nothing AndAlso Not colInfo.ContainsKey(anRec(n)) Then colInfo(anRec(n)) = atInfo(n)
                    If anRec(n) < oDP.NumRec Then
                        If bLong Then anLongScore(anRec(n)) = anScore(anRec(n)) Else anShortScore(anRec(n)) = anScore(anRec(n))
                    End If
                Next
            End If

            ' The probe's bar: the rule that matched there (the long side first) and its side's inputs
            If oProbe IsNot Nothing AndAlso oProbe.AIResults.Count = 0 AndAlso oProbe.Rec >= nStartRec AndAlso oProbe.Rec < aoProbes.Length AndAlso
               aoProbes(oProbe.Rec) IsNot Nothing Then
                With aoProbes(oProbe.Rec)
                    oProbe.Rule = .Rule : oProbe.HitRate = .HitRate : oProbe.Fitness = .Fitness : oProbe.StdDev = .StdDev
                    oProbe.ProfitPerTrade = .ProfitPerTrade : oProbe.Hits = .Hits : oProbe.APR = .APR : oProbe.LongSig = .LongSig
                    oProbe.Dynamic = .Dynamic : oProbe.DynamicDate = .DynamicDate : oProbe.DynamicStartDate = .DynamicStartDate : oProbe.RuleReqBin = .RuleReqBin
                End With
                For nGene As Integer = 0 To anSideGenes.Count - 1
                    oProbe.AIResults.Add(False, afSide(nGene, oProbe.Rec))
                    oProbe.AIResults.Item(nGene).Bin = anDiscrete(oProbe.Rec, nGene)
                Next
            End If
        Next

        If oSignals IsNot Nothing Then
            Dim anSig() As Integer = colSignals.Values.ToArray(), anRec() As Integer = colSignals.Keys.ToArray()
            Dim atInfo() As TypePatternSystemInfo = (From nRec In anRec Select If(colInfo.ContainsKey(nRec), colInfo(nRec), Nothing)).ToArray()
            oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, anSig.Length, anSig, anRec, atInfo, anLongScore, anShortScore)
        End If
    End Sub

    ''' <summary>
    ''' The genes that are disabled on each side (a static GA's genes' flags, a dynamic GA's
    ''' disabled genes of dDate), as the statement that keeps a rule off them: each such gene's
    ''' rules column at don't care ("[Gene3] = -1 AND [Gene5] = -1"), empty where none is.
    ''' </summary>
    Private Sub DisabledGenesStatement(ByVal colGenes As Collection, ByVal oGA As CGeneticAlgorithm, ByVal dDate As Date, ByRef sLong As String, ByRef sShort As String)
        For Each bLong As Boolean In New Boolean() {True, False}
            Dim asGenes As New List(Of String)
            Dim anDisabled() As Integer = Nothing
            Dim nIndex As Integer = 0
            If oGA.Dynamic Then oGA.DisabledGenes(dDate, bLong, anDisabled)
            For Each tGene As TypeInput In colGenes
                If tGene.nSignal = If(bLong, enuAISignalType.enuShort, enuAISignalType.enuLong) Then Continue For
                nIndex += 1
                If If(oGA.Dynamic, anDisabled IsNot Nothing AndAlso Array.IndexOf(anDisabled, tGene.nNumber) >= 0, If(bLong, tGene.bDisabledLong, tGene.bDisabledShort)) Then
                    asGenes.Add("[Gene" & nIndex & "] = -1")
                End If
            Next
            If bLong Then sLong = String.Join(" AND ", asGenes) Else sShort = String.Join(" AND ", asGenes)
        Next
    End Sub

End Class
