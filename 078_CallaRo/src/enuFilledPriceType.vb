''' <summary>
''' Price used for a fill: close 0, open 1, stop 2, limit 3.
''' </summary>
Public Enum enuFilledPriceType
    FilledWithClose = 0
    FilledWithOpen = 1
    FilledWithStop = 2
    FilledWithLimit = 3
End Enum
