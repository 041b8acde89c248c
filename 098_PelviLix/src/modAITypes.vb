''' <summary>
''' Shared definitions for the AI inputs: enums for the AI kind, the binning method, the signal side
''' and the measurement type, plus the bin-settings and input structures. Most enum members are
''' aliases that give other names to the same underlying value. A TypeInput holds one input's
''' definition with paired long and short counters and statistics, and it embeds a TypeBinSettings
''' that says how the input's values are binned. TypeInput's two constructors differ in what they
''' take: one takes the measurement type and fixes the tolerance at -1, the other takes a system and
''' tolerance and works out the measurement type from the system measurement index.
''' </summary>
Public Class modAITypes
    ''' <summary>
    ''' Aliases share one value, so a stored or compared integer cannot tell them apart. Scoring,
    ''' Neural and Continous all equal 0 and pass any test against enuNeuralNetwork, and turning
    ''' such a value back into text may give any of the names that share it.
    ''' </summary>
    Public Enum enuAIType
        enuNeuralNetwork = 0
        enuGeneticAlgorithm = 1
        enuFuzzyLogic = 2
        enuTradeScope = 3
        ''' <summary>The consensus matrix (100's "Consensus" block)</summary>
        enuAIConsensus = 4
        ' Other names (100's AI blocks and editors)
        Scoring = enuNeuralNetwork
        Neural = enuNeuralNetwork
        Continous = enuNeuralNetwork
        GASignals = enuGeneticAlgorithm
        AIType_AIGene = enuGeneticAlgorithm
        aitGAInput = enuGeneticAlgorithm
        atMultiGA = enuGeneticAlgorithm
        Index = enuGeneticAlgorithm
        TradeScope = enuTradeScope
    End Enum


    ''' <summary>
    ''' As a Structure, a zeroed instance has both bin counts at 0 and sCustomBoundaries as Nothing,
    ''' so Initialize is needed before the settings are usable.
    ''' </summary>
    Public Structure TypeBinSettings
        Dim nBinningMethod As enuBinningMethod
        Dim nNumBinsSamples As Integer
        Dim fMinBin As Single
        Dim fMaxBin As Single
        Dim nNumBinsSize As Integer
        Dim sCustomBoundaries As String

        ''' <summary>
        ''' Defaults to equal-samples binning with 5 bins, a 0 to 100 range, 5 size bins, and three
        ''' custom boundaries inside that range.
        ''' </summary>
        Public Sub Initialize()
            nBinningMethod = enuBinningMethod.enuEqualSamples
            nNumBinsSamples = 5
            fMinBin = 0
            fMaxBin = 100
            nNumBinsSize = 5
            sCustomBoundaries = "20, 50, 80"
        End Sub

        ''' <summary>
        ''' Copies every field, so the result is the same as a plain assignment. When called on a
        ''' structure that was returned by a property or read from a collection, it changes only
        ''' that temporary copy.
        ''' </summary>
        Public Sub SetValues(tBinSettings As TypeBinSettings)
            nBinningMethod = tBinSettings.nBinningMethod
            nNumBinsSamples = tBinSettings.nNumBinsSamples
            fMinBin = tBinSettings.fMinBin
            fMaxBin = tBinSettings.fMaxBin
            nNumBinsSize = tBinSettings.nNumBinsSize
            sCustomBoundaries = tBinSettings.sCustomBoundaries
        End Sub
    End Structure

    ''' <summary>
    ''' Three distinct values, each with two aliases. Because enuEqualSamples is 0, a zeroed
    ''' TypeBinSettings already reports equal-samples binning.
    ''' </summary>
    Public Enum enuBinningMethod
        enuEqualSamples = 0
        enuEqualSize = 1
        enuCustomBoundaries = 2
        EqualSampleSize = enuEqualSamples
        EQUAL_SAMPLE = enuEqualSamples
        EqualBinSize = enuEqualSize
        EQUAL_SIZE = enuEqualSize
        Custom = enuCustomBoundaries
        CUSTOM_BOUNDARY = enuCustomBoundaries
    End Enum
    ''' <summary>
    ''' A value type, so assigning it copies the fields. The abUserData array is a reference,
    ''' however, so copies share the same array, and changing an element through one copy shows in
    ''' the other.
    ''' </summary>
    Public Structure TypeInput
        Dim nNumber As Integer
        Dim sFormula As String
        Dim oSystem As CallaRo.CSystemBase
        ''' <summary>
        ''' The second constructor treats -1 as "no system measurement". The first constructor
        ''' leaves this field at 0, and oSystem stays Nothing.
        ''' </summary>
        Dim nIndexSystemMeas As Integer
        Dim sCondition As String
        Dim sSymbol As String
        Dim nTimeframe As Integer
        Dim bDynamic As Boolean
        Dim nTolerance As Integer
        Dim nSignal As enuAISignalType
        Dim nType As enuAIMeasurementType
        Dim bRequired As Boolean   ' Only for Genetic Algorithm
        Dim bFrequencyDomain As Boolean
        Dim sFrequencyDomain As String
        Dim nFrequencyDomain As Integer
        Dim bDisabledLong As Boolean
        Dim bDisabledShort As Boolean
        Dim nIterationsLong As Integer
        Dim nIterationsShort As Integer
        Dim nUsedLong As Integer    ' Number of times the input has been used since last sort
        Dim nUsedShort As Integer
        Dim nRemovedLong As Integer    ' Number of times the input has been removed since last sort
        Dim nRemovedShort As Integer
        Dim bPreserveLong As Boolean
        Dim bPreserveShort As Boolean
        Dim dDeltaFitnessLong As Double
        Dim dDeltaFitnessShort As Double
        Dim dDFStDevLong As Double
        Dim dDFStDevShort As Double
        Dim dCVLong As Double
        Dim dCVShort As Double
        Dim dDeltaPPTLong As Double
        Dim dDeltaPPTShort As Double
        Dim dStDevPPTLong As Double
        Dim dStDevPPTShort As Double
        Dim dDeltaHRLong As Double
        Dim dDeltaHRShort As Double
        Dim dStDevHRLong As Double
        Dim dStDevHRShort As Double
        Dim dDeltaECLong As Double
        Dim dDeltaECShort As Double
        Dim dStDevECLong As Double
        Dim dStDevECShort As Double
        ''' <summary>
        ''' Neither constructor sets this field, so it is Nothing until a caller allocates it.
        ''' </summary>
        Dim abUserData() As Boolean
        Dim tBinSettings As TypeBinSettings

        ''' <summary>
        ''' The Double parameters come in a different order from the field declarations: the four
        ''' delta pairs first, then the four standard-deviation pairs, then the CV pair. Every one
        ''' of them is a Double, so a positional argument shifted by one still compiles and ends up
        ''' in the wrong field. Naming the arguments avoids this.
        ''' </summary>
        Public Sub New(ByVal nNumber As Integer, ByVal sFormula As String, ByVal sCondition As String, ByVal sSymbol As String, ByVal nTimeframe As Integer, ByVal bDynamic As Boolean, ByVal nSignal As enuAISignalType, ByVal nType As enuAIMeasurementType, ByVal bRequired As Boolean, ByVal bFrequencyDomain As Boolean, ByVal sFrequencyDomain As String, ByVal nFrequencyDomain As Integer, ByVal bDisabledLong As Boolean, ByVal bDisabledShort As Boolean, ByVal bPreserveLong As Boolean, ByVal bPreserveShort As Boolean, ByVal nIterationsLong As Integer, ByVal nIterationsShort As Integer, ByVal nUsedLong As Integer, ByVal nUsedShort As Integer, ByVal nRemovedLong As Integer, ByVal nRemovedShort As Integer, ByVal dDeltaFitnessLong As Double, ByVal dDeltaFitnessShort As Double, ByVal dDeltaPPTLong As Double, ByVal dDeltaPPTShort As Double, ByVal dDeltaHRLong As Double, ByVal dDeltaHRShort As Double, ByVal dDeltaECLong As Double, ByVal dDeltaECShort As Double, ByVal dDFStDevLong As Double, ByVal dDFStDevShort As Double, ByVal dStDevPPTLong As Double, ByVal dStDevPPTShort As Double, ByVal dStDevHRLong As Double, ByVal dStDevHRShort As Double, ByVal dStDevECLong As Double, ByVal dStDevECShort As Double, ByVal dCVLong As Double, ByVal dCVShort As Double, ByVal tBinSettings As TypeBinSettings)
            ' This constructor is used only for Neural Network and Fuzzy Logic
            Me.nNumber = nNumber
            Me.sFormula = sFormula
            Me.sCondition = sCondition
            Me.sSymbol = sSymbol
            Me.nTimeframe = nTimeframe
            Me.bDynamic = bDynamic
            Me.nTolerance = -1        ' Tolerance is not applicable to Neural Networks and Fuzzy Logic
            Me.nSignal = nSignal
            Me.nType = nType
            Me.bRequired = bRequired
            Me.bFrequencyDomain = bFrequencyDomain
            Me.sFrequencyDomain = sFrequencyDomain
            Me.nFrequencyDomain = nFrequencyDomain
            Me.bDisabledLong = bDisabledLong
            Me.bDisabledShort = bDisabledShort
            Me.bPreserveLong = bPreserveLong
            Me.bPreserveShort = bPreserveShort
            Me.nIterationsLong = nIterationsLong
            Me.nIterationsShort = nIterationsShort
            Me.nUsedLong = nUsedLong
            Me.nUsedShort = nUsedShort
            Me.nRemovedLong = nRemovedLong
            Me.nRemovedShort = nRemovedShort
            Me.dDeltaFitnessLong = dDeltaFitnessLong
            Me.dDeltaFitnessShort = dDeltaFitnessShort
            Me.dDFStDevLong = dDFStDevLong
            Me.dDFStDevShort = dDFStDevShort
            Me.dDeltaPPTLong = dDeltaPPTLong
            Me.dDeltaPPTShort = dDeltaPPTShort
            Me.dStDevPPTLong = dStDevPPTLong
            Me.dStDevPPTShort = dStDevPPTShort
            Me.dDeltaHRLong = dDeltaHRLong
            Me.dDeltaHRShort = dDeltaHRShort
            Me.dStDevHRLong = dStDevHRLong
            Me.dStDevHRShort = dStDevHRShort
            Me.dDeltaECLong = dDeltaECLong
            Me.dDeltaECShort = dDeltaECShort
            Me.dStDevECLong = dStDevECLong
            Me.dStDevECShort = dStDevECShort
            Me.dCVLong = dCVLong
            Me.dCVShort = dCVShort
            Me.tBinSettings = tBinSettings
        End Sub

        ''' <summary>
        ''' There is no nType parameter here; the type is chosen at the end of the constructor from
        ''' nIndexSystemMeas.
        ''' </summary>
        Public Sub New(ByVal nNumber As Integer, ByVal sFormula As String, ByVal sCondition As String, ByVal oSystem As CallaRo.CSystemBase, ByVal nIndexSystemMeas As Integer, ByVal sSymbol As String, ByVal nTimeframe As Integer, ByVal bDynamic As Boolean, ByVal nTolerance As Integer, ByVal nSignal As enuAISignalType, ByVal bRequired As Boolean, ByVal bFrequencyDomain As Boolean, ByVal sFrequencyDomain As String, ByVal nFrequencyDomain As Integer, ByVal bDisabledLong As Boolean, ByVal bDisabledShort As Boolean, ByVal bPreserveLong As Boolean, ByVal bPreserveShort As Boolean, ByVal nIterationsLong As Integer, ByVal nIterationsShort As Integer, ByVal nUsedLong As Integer, ByVal nUsedShort As Integer, ByVal nRemovedLong As Integer, ByVal nRemovedShort As Integer, ByVal dDeltaFitnessLong As Double, ByVal dDeltaFitnessShort As Double, ByVal dDeltaPPTLong As Double, ByVal dDeltaPPTShort As Double, ByVal dDeltaHRLong As Double, ByVal dDeltaHRShort As Double, ByVal dDeltaECLong As Double, ByVal dDeltaECShort As Double, ByVal dDFStDevLong As Double, ByVal dDFStDevShort As Double, ByVal dStDevPPTLong As Double, ByVal dStDevPPTShort As Double, ByVal dStDevHRLong As Double, ByVal dStDevHRShort As Double, ByVal dStDevECLong As Double, ByVal dStDevECShort As Double, ByVal dCVLong As Double, ByVal dCVShort As Double, ByVal tBinSettings As TypeBinSettings)
            ' This constructor is used only for Genetic Algorithm
            Me.nNumber = nNumber
            Me.sFormula = sFormula
            Me.sCondition = sCondition
            Me.oSystem = oSystem
            Me.nIndexSystemMeas = nIndexSystemMeas
            Me.sSymbol = sSymbol
            Me.nTimeframe = nTimeframe
            Me.bDynamic = bDynamic
            Me.nTolerance = nTolerance
            Me.nSignal = nSignal
            Me.bRequired = bRequired
            Me.bFrequencyDomain = bFrequencyDomain
            Me.sFrequencyDomain = sFrequencyDomain
            Me.nFrequencyDomain = nFrequencyDomain
            Me.bDisabledLong = bDisabledLong
            Me.bDisabledShort = bDisabledShort
            Me.bPreserveLong = bPreserveLong
            Me.bPreserveShort = bPreserveShort
            Me.nIterationsLong = nIterationsLong
            Me.nIterationsShort = nIterationsShort
            Me.nUsedLong = nUsedLong
            Me.nUsedShort = nUsedShort
            Me.nRemovedLong = nRemovedLong
            Me.nRemovedShort = nRemovedShort
            Me.dDeltaFitnessLong = dDeltaFitnessLong
            Me.dDeltaFitnessShort = dDeltaFitnessShort
            Me.dDFStDevLong = dDFStDevLong
            Me.dDFStDevShort = dDFStDevShort
            Me.dDeltaPPTLong = dDeltaPPTLong
            Me.dDeltaPPTShort = dDeltaPPTShort
            Me.dStDevPPTLong = dStDevPPTLong
            Me.dStDevPPTShort = dStDevPPTShort
            Me.dDeltaHRLong = dDeltaHRLong
            Me.dDeltaHRShort = dDeltaHRShort
            Me.dStDevHRLong = dStDevHRLong
            Me.dStDevHRShort = dStDevHRShort
            Me.dDeltaECLong = dDeltaECLong
            Me.dDeltaECShort = dDeltaECShort
            Me.dStDevECLong = dStDevECLong
            Me.dStDevECShort = dStDevECShort
            Me.dCVLong = dCVLong
            Me.dCVShort = dCVShort
            Me.tBinSettings = tBinSettings

            ' An index of -1 gives enuTrinary (2), and any other index, including 0, gives
            ' enuSystemMeas (4). For example, an nIndexSystemMeas of 3 sets nType to 4.
            If nIndexSystemMeas = -1 Then
                Me.nType = enuAIMeasurementType.enuTrinary
            Else
                Me.nType = enuAIMeasurementType.enuSystemMeas
            End If
        End Sub
    End Structure

    ''' <summary>
    ''' There are only three distinct values, so every alias below falls into one of the both, long
    ''' or short cases.
    ''' </summary>
    Public Enum enuAISignalType
        enuBoth = 0
        enuLong = 1
        enuShort = 2
        ' Other names; a neutral input counts for both sides
        LongsAndShorts = enuBoth
        enuAIBoth = enuBoth
        nAIBoth = enuBoth
        Neutral = enuBoth
        asNeutral = enuBoth
        enuAINoSignal = enuBoth
        enuAISignalNone = enuBoth
        [Long] = enuLong
        Longs = enuLong
        enuAILong = enuLong
        enuAILongSignal = enuLong
        nAILong = enuLong
        asLongSignals = enuLong
        [Short] = enuShort
        Shorts = enuShort
        enuAIShort = enuShort
        enuAIShortSignal = enuShort
        nAIShort = enuShort
        asShortSignals = enuShort
        ' Other names 026 gives the same sides
        eLongShort = enuBoth
        eLong = enuLong
        eShort = enuShort
        TypeSignalLongOnly = enuLong
        TypeSignalShortOnly = enuShort
        AI_LONG_SIGNAL = enuLong
        AI_SHORT_SIGNAL = enuShort
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so a zeroed TypeInput has an nType of 0, which matches no member.
    ''' </summary>
    Public Enum enuAIMeasurementType
        enuBinary = 1
        enuTrinary = 2
        enuContinuous = 3
        enuSystemMeas = 4
        enuSymbol = 5
        enuGroup = 6
        enuFilter = 7
        ''' <summary>A percentage and a dollar index (the GA's date and dollar-index genes)</summary>
        AIPercent = 12
        ''' <summary>
        ''' The values 12 and 13 come after 8 to 11, which are declared further down, so all the
        ''' distinct values stay unique from 1 to 13.
        ''' </summary>
        AIDollarIndex = 13
        ' Other names (100's AI blocks)
        [Boolean] = enuBinary
        enuAIBoolean = enuBinary
        enuAIBooleanType = enuBinary
        enuAIBinaryConstant = enuBinary
        AINominal = enuBinary
        ''' <summary>
        ''' This is the same value the second TypeInput constructor assigns when nIndexSystemMeas is
        ''' -1.
        ''' </summary>
        enuAISignal = enuTrinary
        SignalState = enuTrinary
        AIOrdinal = enuTrinary
        enuAIMeasuredIndicatorValue = enuContinuous
        enuAINeuralNetwork = enuContinuous
        SeriesRate = enuContinuous
        InstantMaxMin = enuContinuous
        InstantMinMax = enuContinuous
        AIInterval = enuContinuous
        AIRatio = enuContinuous
        mnuSymbolID = enuSymbol
        enuAISymbolCompare = enuSymbol
        mnuGroupID = enuGroup
        enuAIGroupCompare = enuGroup
        ' Other names 026 gives the types above: a measurement is a continuous value, a trade
        ' filter the filter type
        eMeasurement = enuContinuous
        eTradeFilter = enuFilter
        ' Input types of their own that 026 names (its server uploads and input tracking)
        eSignalNoCurrent = 8
        ePTR = 9
        enuCandlestickPattern = 10
        enuTALibPattern = 11
    End Enum


End Class
