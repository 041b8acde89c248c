' Import sources numbered from 0, with -1 invalid; NUMBER_IMPORT_TYPES ends the list at 3, the
' count of valid types.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("07A7DF6B-1499-427B-A78D-FA441BC18DB1")> _
Public Enum enuImportType
    enuImportInvalid = -1
    enuImportTypeExcel = 0
    enuImportTypeMDB
    enuImportTypeText
    NUMBER_IMPORT_TYPES
End Enum
