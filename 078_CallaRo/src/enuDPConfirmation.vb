Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Values start at 0, so an unset value means TimeFrame confirmation.
''' </summary>
<Guid("994A9A1D-8C82-464E-A239-BA0BE9A5EF3C")> _
Public Enum enuDPConfirmation
    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex = 1
    enuDPConfirmationSector = 2
    enuDPConfirmationGroup = 3
    enuDPConfirmationSubGroup = 4
End Enum
