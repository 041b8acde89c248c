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
End Enum
