Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("423E39D4-7560-4EE0-95C9-2EEB9B676914")> _
Public Enum enuFieldType
    ''' <summary>
    ''' Values start at 0, so an unset field type reads as String.
    ''' </summary>
    enuFieldTypeString = 0
    enuFieldTypeDate = 1
    enuFieldTypeBoolean = 2
    enuFieldTypeLong = 3
    enuFieldTypeSingle = 4
    enuFieldTypeDouble = 5
    enuFieldTypeBinary = 6
    enuFieldTypeAutoPrune = 7
End Enum
