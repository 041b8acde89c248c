Option Strict Off
Option Explicit On

''' <summary>
''' The list types that IOTSignalInterpreter.Description describes. No caller names a member; an
''' Enum needs at least one, so None stands for the zero value.
''' </summary>
Public Enum enumTradingLists
    None = 0
End Enum
