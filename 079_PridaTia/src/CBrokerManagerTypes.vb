Option Strict Off
Option Explicit On

' The types of CBrokerManager's fields that no file holds (moEditSettings, moAccountSettings, the four
' event-handle collections, mnLastEliteBroker). Nothing in the code sets or reads those fields, so
' the types are written for this project with no members: only their names, for the declarations.

Friend Class CAdminSettings
End Class

Friend Class CAccountSettings
End Class

Friend Class CCentralEventHandles
End Class

Friend Enum enuBroker
    None = 0
End Enum
