' A callback contract through which a named receiver is given each alert that fires.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("855A1DD0-C438-4CD7-B9B8-FC0FB6189CE3")> _
Public Interface IAlertNotify

    ReadOnly Property Name() As String
    Sub AlertFired(ByVal oAlert As IAlert)
End Interface
