' A callback contract for receivers of account events. Each event passes the affected IAccount,
' and Name reports the receiver's name.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("545C33C4-241B-4A2D-89A4-6848B3E41240")>
Public Interface IAccountEventsNotify
    Sub AccountAdded(oAccount As IAccount)
    Sub AccountRemoved(oAccount As IAccount)
    Sub AccountUpdated(oAccount As IAccount)
    Sub AccountChanged(oAccount As IAccount)
    Sub AccountDefaultChanged(oAccount As IAccount)
    Sub EquityCurveUpdated(oAccount As IAccount)

    ReadOnly Property Name() As String
End Interface
