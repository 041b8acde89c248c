Option Strict On
Option Explicit On

' Written for this project: what the GA and NN indicators of this library share and that is in no
' file, from their callers.
Friend Module modMain

    ''' <summary>
    ''' One lock a strategy file: the GA Rules, GA Value and NN Score indicators take it while they
    ''' load or replace the block they read from that file.
    ''' </summary>
    Friend ReadOnly gcolLocks As New System.Collections.Concurrent.ConcurrentDictionary(Of String, System.Threading.ReaderWriterLockSlim)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The GA Signals block's rule statistics (its Statistic, as the block numbers them when it
    ''' scores a bar): those the block scales by 100 (rule
    ''' accuracy, profit a rule, APR, hit rate, excursion, days in trade), by 1000 (the standard
    ''' deviation) and by 100000 (signal to noise, Wilder's risk). The others (active genes, matches,
    ''' rule number; -1, the number of matching rules) are not scaled.
    ''' </summary>
    Friend Enum enuGAStatisticType
        RuleAccuracy = 0
        ProfitPerRule = 1
        APR = 2
        HitRate = 3
        SignalToNoise = 4
        WildersRisk = 5
        Excursion = 6
        DaysPerTrade = 7
        StandardDeviation = 10
    End Enum

End Module
