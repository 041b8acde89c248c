' Three delete modes numbered from 0, so zero, the type's default, selects deleting N records.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("86AEEB69-3260-4545-9245-A532DC44559B")> _
Public Enum enuDeleteData
    enuDeleteNRecords = 0
    enuDeletePastDate = 1
    enuDeleteAll = 2
End Enum
