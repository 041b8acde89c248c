' Three optimization goals 0 to 2; NetGainLoss aliases EndingEquity at 0, the default.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("0212B8BB-2553-4BAB-B5ED-3FB7D49DB071")> _
Public Enum enuOptimizationGoal
    enuEndingEquity = 0
    enuMaxAvgAnnualROI_AvgAnnualMDD = 1
    enuMaxTotalReturn_MDD = 2
    NetGainLoss = enuEndingEquity
End Enum
