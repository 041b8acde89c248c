''' <summary>
''' Holds the utility's project name and an enumeration naming, in order, the successive parts of a
''' forex symbol.
''' </summary>
Module modGeneral
    Friend Const PROJECT_NAME As String = "Dalriza Symbols Translation Utility"

    Public Enum enuForexSymbolState
        enuNone
        enuFirstCurrency
        enuCurrencySeparator
        enuSecondCurrency
        enuContributorSeparator
        enuContributor
        enuForwardRateSeparator
        enuForwardRate
        enuEndOfSymbol
    End Enum

End Module
