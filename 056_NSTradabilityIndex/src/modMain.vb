''' <summary>
''' Project names: full display name, short name and namespace string.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME As String = "Tradability Index Library"
    Friend Const PROJECT_NAME_SHORT As String = "TradabilityIndex"
    Friend Const PROJECT_NAMESPACE As String = "NSTradabilityIndex"

End Module
