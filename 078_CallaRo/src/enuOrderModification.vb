' Outcome of an order change: 0 success, then 1 unknown error, 2 already executed, 3 unknown
' order.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("63ACA228-9CC5-4A74-8EC0-636B50699C73")> _
Public Enum enuOrderModification

    enuOrderModificationSuccess = 0
    enuOrderModificationUnknownError
    enuOrderModificationAlreadyExecuted
    enuOrderModificationUnknownOrder

End Enum
