' Numbers the passes 0 to 19 with explicit values, then adds many alias names, most pointing at 0
' to 6. The Guid attribute fixes the COM identifier. Because enuAnalyze is 0, None, Unknown and
' any unset variable all compare equal to it.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("1F3B5C47-F060-4462-8D26-84E84995762B")> _
Public Enum enuNeuralNetworkPass
    ''' <summary>
    ''' Analyze is 0, so an unset pass means Analyze. The data collection steps are numbered 1, 2
    ''' and 3.
    ''' </summary>
    enuAnalyze = 0
    enuCollectDataInitialize = 1
    enuCollectData = 2
    enuCollectDataFinalize = 3
    enuTrain = 4
    enuTrainPerSymbol = 5
    enuReplaceInputs = 6
    ''' <summary>
    ''' From 7 to 19 the members are listed in alphabetical order and numbered consecutively.
    ''' Inserting one alphabetically would mean renumbering the members after it by hand.
    ''' </summary>
    AllTimeframes = 7
    enuNNNoPass = 8
    enuPriorToGlobalOptimization = 9
    GettingSPRating = 10
    GlobalOptimization = 11
    OptimizingBrokerSystem = 12
    OptimizingPBValue = 13
    ResetSettings = 14
    SortGlobalOptimization = 15
    SortOptInputs = 16
    Test = 17
    Validate = 18
    ValuingChannelLength = 19
    ''' <summary>
    ''' Aliases may point at any member, not only enu-prefixed ones. eTestOutOfSampleNNOverall takes
    ''' Test's 17, and OptimizingGlobally takes GlobalOptimization's 11.
    ''' </summary>
    CollectClearData = enuCollectDataInitialize
    CollectData = enuCollectData
    CollectFuzzyData = enuCollectData
    ebcNNPNormal = enuAnalyze
    ebcNNPSimBegin = enuCollectData
    ebcNNPSimEnd = enuCollectDataFinalize
    ebcNNPSimInit = enuCollectDataInitialize
    ebcNNPTrain = enuTrain
    enuNNDataCollection = enuCollectDataInitialize
    enuNNDataCollectionComplete = enuCollectDataFinalize
    enuNNFinalAdaptation = enuTrainPerSymbol
    enuNNFinalTrain = enuTrain
    enuNNPerformDataCollection = enuCollectData
    enuNNRunningBackTest = enuAnalyze
    enuNNScore = enuAnalyze
    enuStandard = enuAnalyze
    eTestOutOfSampleNNOverall = Test
    eTestResultNNTraining = enuTrain
    Finalize = enuCollectDataFinalize
    InitCollect = enuCollectDataInitialize
    InputsOptimization = enuReplaceInputs
    nnPass_AutoInputs = enuReplaceInputs
    nnPass_CollectData = enuCollectData
    nnPass_CreateKB = enuTrain
    nnPass_DataCollection = enuCollectDataInitialize
    nnPass_DataCollectionEnd = enuCollectDataFinalize
    nnPass_Optimize = enuTrainPerSymbol
    nnPass_Signals = enuAnalyze
    None = enuAnalyze
    Normal = enuAnalyze
    optimize_DE_compute_fitness = enuCollectData
    optimize_DE_select_best_population = enuCollectDataFinalize
    optimize_DE_train_populations = enuTrain
    optimize_MT_train_populations = enuTrainPerSymbol
    OptimizingGlobally = GlobalOptimization
    RunNetwork = enuAnalyze
    Train = enuTrain
    Training = enuTrain
    TrainingAI = enuTrain
    TrainPerSymbol = enuTrainPerSymbol
    Unknown = enuAnalyze
    ValidationPass = Validate
End Enum
