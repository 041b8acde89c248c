' Numbers five confirmation settings from 0 to 4 and gives every extra name the value 0, the
' TimeFrame setting. Because an unset variable is also 0, none of those aliases can be told apart
' from a missing value.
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
    ''' <summary>
    ''' No alias reaches Index, Sector, Group or SubGroup, so those values are set only by their own
    ''' names.
    ''' </summary>
    All = enuDPConfirmationTimeFrame
    Close = enuDPConfirmationTimeFrame
    Confirmed = enuDPConfirmationTimeFrame
    Current = enuDPConfirmationTimeFrame
    Daily = enuDPConfirmationTimeFrame
    DP_CONFIRM_DEFAULT = enuDPConfirmationTimeFrame
    eCONFIRMATION_DESIRED = enuDPConfirmationTimeFrame
    enuClosedBar = enuDPConfirmationTimeFrame
    enuFDS_CONTINOUS_UNCONFIRMED = enuDPConfirmationTimeFrame
    Historical = enuDPConfirmationTimeFrame
    Intraday = enuDPConfirmationTimeFrame
    Max = enuDPConfirmationTimeFrame
    None = enuDPConfirmationTimeFrame
    Standard = enuDPConfirmationTimeFrame
    UNCONFIRMED = enuDPConfirmationTimeFrame
End Enum
