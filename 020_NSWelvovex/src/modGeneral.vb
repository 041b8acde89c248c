Module modGeneral

    'Begin Defines NeuroShell Trader
    Friend Const FLT_FLOOR = -3.402823466E+38F
    Friend Const FLT_CEILING = 3.402823466E+38F
    Friend Const IGNOREFILTERPARAM = 999999F
End Module
