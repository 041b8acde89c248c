''' <summary>
''' Holds a binned sample table for the genetic algorithm: one Short column per gene, parallel
''' per-sample arrays for symbol, record, dates, bars in trade and scoring figures, and a lookup
''' from each gene and bin to the samples in that bin. The first constructor wraps data that is
''' already prepared and converts the Single values to Short. The second constructor builds one
''' training or validation subset from a source set, either by assigning whole symbols to folds or
''' by cutting each symbol's bars into a training block followed by validation slices. It then trims
''' the arrays and rebuilds the lookup.
''' </summary>
Public Class CGADataSet
    Public Enum EnumDataSetMethod
        enuAll = 0
        enuSymbol = 1
        enuTimeSlices = 2
        ' The names 100's GA Signals block gives no validation (all samples in one set) and a fixed
        ' number of validation bars (the time slices)
        NONE = enuAll
        FIXED = enuTimeSlices
    End Enum
    ''' <summary>
    ''' Share of the source's samples kept in this subset; it stays 1 for the first constructor or
    ''' for an empty source.
    ''' </summary>
    Public mfDataSampleRatio As Single = 1
    Public mnDatasetMethod As EnumDataSetMethod = EnumDataSetMethod.enuAll
    ''' <summary>
    ''' Selects the fold the second constructor keeps: a symbol group under enuSymbol, or, under
    ''' enuTimeSlices, 0 for training and k for validation slice k-1.
    ''' </summary>
    Public mnParam As Integer
    Public mnNumDataSets As Integer
    Public mnNumTrainingBars As Integer
    Public mnNumValidationBars As Integer
    Public mnNumSamplesAll As Integer
    ''' <summary>
    ''' Indexed (gene, bin); each list holds, in ascending order, the sample indices whose value for
    ''' that gene equals the bin.
    ''' </summary>
    Public anLookup(,) As List(Of Integer)
    ''' <summary>
    ''' Indexed [gene][sample]; every per-sample array below uses the same sample index.
    ''' </summary>
    Public anDataSet()() As Short
    Public anRecord() As Integer
    Public asSymbols() As String
    Public adDates() As Date
    Public adTargetDates() As Date
    Public anBarsInTrade() As Integer
    Public afProfit() As Single
    Public afAPR() As Single
    Public afSNR() As Single
    Public afExcursion() As Single
    Public afWildersRisk() As Single
    Public afVBATarget() As Single

    Public Sub New(ByVal anLookup(,) As List(Of Integer), ByVal afDataSet()() As Single, ByVal anRecord() As Integer, ByVal asSymbols() As String, ByVal adDates() As Date, ByVal adTargetDates() As Date, ByVal anBarsInTrade() As Integer, ByVal afProfit() As Single, ByVal afAPR() As Single, ByVal afSNR() As Single, ByVal afExcursion() As Single, ByVal afWildersRisk() As Single, ByVal afVBATarget() As Single, ByVal nNumSamplesAll As Integer)
        '- create Short datasets from given data
        Dim anShortDataset()() As Short
        ReDim anShortDataset(afDataSet.Length - 1)
        For nGene As Integer = 0 To afDataSet.Length - 1
            ReDim anShortDataset(nGene)(afDataSet(nGene).Length - 1)
            For nSample As Integer = 0 To afDataSet(nGene).Length - 1
                ' CShort rounds to the nearest whole number and throws OverflowException for
                ' values outside the Short range.
                anShortDataset(nGene)(nSample) = CShort(afDataSet(nGene)(nSample))
            Next
        Next
        ' The remaining arrays, including the lookup, are stored by reference rather than copied.
        Me.anLookup = anLookup
        anDataSet = anShortDataset
        Me.anRecord = anRecord
        Me.asSymbols = asSymbols
        Me.adDates = adDates
        Me.adTargetDates = adTargetDates
        Me.anBarsInTrade = anBarsInTrade
        Me.afProfit = afProfit
        Me.afAPR = afAPR
        Me.afSNR = afSNR
        Me.afExcursion = afExcursion
        Me.afWildersRisk = afWildersRisk
        Me.afVBATarget = afVBATarget
        mnNumSamplesAll = nNumSamplesAll
    End Sub

    ''' <summary>
    ''' nNumBins and nNumGenes size the lookup that is rebuilt for the kept samples.
    ''' </summary>
    Public Sub New(ByVal nDataSetMethod As EnumDataSetMethod, ByVal nParam As Integer, ByVal nNumDataSets As Integer, ByVal nNumTrainingBars As Integer, ByVal nNumValidationBars As Integer, ByVal oSource As CGADataSet, ByVal nNumBins As Integer, ByVal nNumGenes As Integer)
        Dim nSymbol As Integer
        Dim nCurDataset As Integer
        Dim nDest As Integer
        Dim nTimeIdx As Integer
        Dim bIncludeRecord As Boolean
        Dim nTotalNumSamples As Integer

        mnDatasetMethod = nDataSetMethod
        mnParam = nParam
        mnNumDataSets = nNumDataSets
        mnNumTrainingBars = nNumTrainingBars
        mnNumValidationBars = nNumValidationBars

        ' Sized to the full source first, then trimmed to the kept count nDest after the loop.
        ReDim anDataSet(oSource.anDataSet.Length - 1)
        For nGene As Integer = 0 To oSource.anDataSet.Length - 1
            ReDim anDataSet(nGene)(oSource.anDataSet(nGene).Length - 1)
        Next

        ReDim asSymbols(oSource.asSymbols.Length - 1)
        ReDim anRecord(oSource.anRecord.Length - 1)
        ReDim adDates(oSource.adDates.Length - 1)
        ReDim adTargetDates(oSource.adDates.Length - 1)
        ReDim anBarsInTrade(oSource.anBarsInTrade.Length - 1)
        ReDim afProfit(oSource.afProfit.Length - 1)
        ReDim afAPR(oSource.afAPR.Length - 1)
        ReDim afSNR(oSource.afSNR.Length - 1)
        ReDim afExcursion(oSource.afExcursion.Length - 1)
        ReDim afWildersRisk(oSource.afWildersRisk.Length - 1)
        ReDim afVBATarget(oSource.afVBATarget.Length - 1)

        ' Length of one cycle of bars: the training block plus one validation slice for each
        ' dataset after the first; e.g. 100 training bars, 20 validation bars and 4 datasets give
        ' 160.
        nTotalNumSamples = nNumTrainingBars + nNumValidationBars * (nNumDataSets - 1)
        nTimeIdx = 0
        nSymbol = 0
        For nSamp As Integer = 0 To oSource.asSymbols.Length - 1
            If nDataSetMethod = EnumDataSetMethod.enuSymbol Then
                If nSamp >= 1 Then
                    ' Symbols are counted by changes between neighbouring samples, so one symbol's
                    ' samples must be contiguous; e.g. 3 datasets and symbols A, A, B, C, D give
                    ' folds 0, 0, 1, 2, 0, and nParam 0 keeps A, A and D.
                    If Not oSource.asSymbols(nSamp) = oSource.asSymbols(nSamp - 1) Then
                        nSymbol += 1
                        '- set the number of timeslices in this portion of the dataset
                        nTimeIdx = nSymbol Mod mnNumDataSets
                    End If
                End If
                ' With one dataset or fewer, every sample is kept.
                bIncludeRecord = (mnNumDataSets <= 1) OrElse (nTimeIdx = mnParam)
            ElseIf nDataSetMethod = EnumDataSetMethod.enuTimeSlices Then
                If nSamp >= 1 Then
                    If Not oSource.asSymbols(nSamp) = oSource.asSymbols(nSamp - 1) Then
                        ' The bar counter restarts for each symbol, so every symbol is cut into
                        ' the same training and validation pattern.
                        nTimeIdx = 0
                    End If
                End If
                '- always include the training bars... only one copy of these.... lagging by mnNumDataSets or ma... 
                bIncludeRecord = ((nParam = 0) AndAlso (nTimeIdx Mod nTotalNumSamples) < nNumTrainingBars) OrElse
                                 ((nTimeIdx Mod nTotalNumSamples) >= nNumTrainingBars AndAlso
                                 Math.Floor(((nTimeIdx Mod nTotalNumSamples) - nNumTrainingBars) / nNumValidationBars) = (nParam - 1))
                nTimeIdx += 1
            Else
                ' enuAll, and therefore NONE, is rejected by this constructor.
                Throw New ArgumentException("Invalid Dataset validation method!")
            End If
            If bIncludeRecord Then
                '- for each dataset item
                For nGene As Integer = 0 To oSource.anDataSet.Length - 1
                    anDataSet(nGene)(nDest) = oSource.anDataSet(nGene)(nSamp)
                Next
                asSymbols(nDest) = oSource.asSymbols(nSamp)
                anRecord(nDest) = oSource.anRecord(nSamp)
                adDates(nDest) = oSource.adDates(nSamp)
                adTargetDates(nDest) = oSource.adTargetDates(nSamp)
                anBarsInTrade(nDest) = oSource.anBarsInTrade(nSamp)
                afProfit(nDest) = oSource.afProfit(nSamp)
                afAPR(nDest) = oSource.afAPR(nSamp)
                afSNR(nDest) = oSource.afSNR(nSamp)
                afExcursion(nDest) = oSource.afExcursion(nSamp)
                afWildersRisk(nDest) = oSource.afWildersRisk(nSamp)
                afVBATarget(nDest) = oSource.afVBATarget(nSamp)
                nDest += 1
            End If
        Next

        '- change all data to right size
        For nGene As Integer = 0 To nNumGenes - 1
            ' Only the columns below nNumGenes are trimmed; when nDest is 0, every array becomes
            ' empty.
            ReDim Preserve anDataSet(nGene)(nDest - 1)
        Next

        ReDim Preserve asSymbols(nDest - 1)
        ReDim Preserve anRecord(nDest - 1)
        ReDim Preserve adDates(nDest - 1)
        ReDim Preserve adTargetDates(nDest - 1)
        ReDim Preserve anBarsInTrade(nDest - 1)
        ReDim Preserve afProfit(nDest - 1)
        ReDim Preserve afAPR(nDest - 1)
        ReDim Preserve afSNR(nDest - 1)
        ReDim Preserve afExcursion(nDest - 1)
        ReDim Preserve afWildersRisk(nDest - 1)
        ReDim Preserve afVBATarget(nDest - 1)

        ReDim anLookup(nNumGenes - 1, nNumBins - 1)
        For nGene As Integer = 0 To nNumGenes - 1
            For nBin As Integer = 0 To nNumBins - 1
                anLookup(nGene, nBin) = New List(Of Integer)
            Next
        Next
        '- generate lookup
        For nGene As Integer = 0 To nNumGenes - 1
            For nSamp As Integer = 0 To anDataSet(nGene).Length - 1
                ' Each stored value must lie between 0 and nNumBins - 1, or the index raises
                ' IndexOutOfRangeException; e.g. gene values {2, 0, 2} give anLookup(g, 2) = {0,
                ' 2} and anLookup(g, 0) = {1}.
                anLookup(nGene, anDataSet(nGene)(nSamp)).Add(nSamp)
            Next
        Next
        If oSource.asSymbols.Length > 0 Then
            ' E.g. keeping 40 of 160 samples gives 0.25.
            mfDataSampleRatio = asSymbols.Length / oSource.asSymbols.Length
        End If
        ' Carried over from the source rather than counted from this subset.
        mnNumSamplesAll = oSource.mnNumSamplesAll
    End Sub

End Class
