''' <summary>
''' The option object's interface as the plan manager names it (IOTOption.enuSymbolType): only the
''' symbol type of an option contract, which is 078's option symbol type. Written for this project
''' from the one caller (CTradePlanManager.ProcessOrderMultiLeg).
''' </summary>
Friend Interface IOTOption
    Enum enuSymbolType
        OptionContract = CallaRo.enuSymbolType.enuSymbolTypeOption
    End Enum
End Interface
