' Zero is invalid; OnFirstUse 1, OpenProfile 2 and Manual 3 follow implicitly.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("F248035F-E6FB-4F1F-BF24-1473E7D343C7")> _
Public Enum enuModelingDataUpdate
    enuInvalid = 0
    enuOnFirstUse
    enuOpenProfile
    enuManual
End Enum
