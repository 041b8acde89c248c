' Lists four analysis modes, valued 0 to 3 in declared order.
Namespace OrionTools
Namespace Enumerations
    Public Enum enuAnalyzeMode
        enu1Minute
        enuCustomInterval
        enuEndOfDay
        enuOnDemand
    End Enum
End Namespace
End Namespace
