' Project-wide constants for the library's full name, short name and root namespace.
Option Explicit On
Option Strict On
Module modMain
    Friend Const PROJECT_NAME As String = "Rising Stop Library"
    Friend Const PROJECT_NAME_SHORT As String = "RisingStop"
    Friend Const PROJECT_NAMESPACE As String = "NSRisingStop"

End Module
