''' <summary>
''' Holds the project's full name, short name and namespace as Friend constants.
''' </summary>
Module modConstants

    '=== Constants ============================================

    Friend Const PROJECT_NAME = "Load/Save Library"
    Friend Const PROJECT_NAME_SHORT = "LoadSave"
    Friend Const PROJECT_NAMESPACE = "CyleZa"
End Module
