' Numbers program modes: the first twelve are implicit, 0 to 11, and the next six are explicit, 12
' to 17, after which alias names reuse those values. With no Option lines here, the project's
' Strict and Explicit settings apply.
Imports System.Runtime.InteropServices

<Guid("6CADDCAF-BE14-4D9D-ABB5-71870E26AD5E")> _
Public Enum enuMode
    ''' <summary>
    ''' Values are implicit, starting at 0 for STARTUP_MODE. Reordering the members changes their
    ''' numbers.
    ''' </summary>
    STARTUP_MODE
    REAL_MODE
    LAB_MODE
    GAME_MODE
    AUTO_MODE
    WELCOME_MODE
    MARKET_MODE
    SIGNALS_MODE
    TRADES_MODE
    REMOTE_MODE
    SIMULATION_MODE
    HOT_STRATEGY_FINDER_MODE
    ''' <summary>
    ''' The value 12 continues straight on from HOT_STRATEGY_FINDER_MODE at 11. Inserting a member
    ''' above would shift the implicit values into this range and create duplicates.
    ''' </summary>
    enuImport = 12
    enuLocked = 13
    MultiCharts = 14
    nmOneEigthCore = 15
    NoFees = 16
    TradeStation = 17
    ''' <summary>
    ''' Aliases point only at modes below 12. WELCOME, SIGNALS, REMOTE and HOT_STRATEGY_FINDER get
    ''' no alias.
    ''' </summary>
    Backtest = LAB_MODE
    cBackTest = LAB_MODE
    cHistorical = LAB_MODE
    cTest = LAB_MODE
    cTimeShift = SIMULATION_MODE
    emGame = GAME_MODE
    emLAB = LAB_MODE
    EndOfDay = AUTO_MODE
    enuFirstTradeMode = TRADES_MODE
    enuGame = GAME_MODE
    enuLive = REAL_MODE
    enuLiveSimulation = SIMULATION_MODE
    enuReplayMode = SIMULATION_MODE
    enuSimulation = SIMULATION_MODE
    eSimulate = SIMULATION_MODE
    Game = GAME_MODE
    InstantAudit = GAME_MODE
    kOnTheMarket = REAL_MODE
    kOnTheMarketWithHistory = MARKET_MODE
    MODE_GENETICS_REALTIME = REAL_MODE
    MODE_NEURAL_REALTIME = REAL_MODE
    modeRealTime = REAL_MODE
    modeSimulation = SIMULATION_MODE
    MultiThreadEOD = AUTO_MODE
    nsmChart = MARKET_MODE
    nsmGame = GAME_MODE
    nsmHistorical = LAB_MODE
    nsmLab = LAB_MODE
    nsmLoaded = STARTUP_MODE
    nsmTrading = REAL_MODE
    OptimizationPhase = LAB_MODE
    optimize = LAB_MODE
    OptionSampleSearch = LAB_MODE
    RealTime = REAL_MODE
    Replay = SIMULATION_MODE
    Review = SIMULATION_MODE
    RT = REAL_MODE
    Test = LAB_MODE
    TRADE_PLAN = TRADES_MODE
End Enum
