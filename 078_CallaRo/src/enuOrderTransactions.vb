' Order actions numbered 1 to 6; None is 5, not 0, so an unset variable of this type matches no
' member.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("32E72A08-03FC-4655-96BE-357D076CCE9E")> _
Public Enum enuOrderTransactions
    enuOrderTransactionsBuy = 1
    enuOrderTransactionsSell = 2
    enuOrderTransactionsSellShort = 3
    enuOrderTransactionsCover = 4
    enuOrderTransactionsNone = 5
    enuOrderTransactionsInLong = 6
End Enum
