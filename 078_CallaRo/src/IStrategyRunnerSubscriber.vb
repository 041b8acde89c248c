' Callbacks for a strategy being added, removed, changing status or getting new signals, each
' keyed by strategy ID; objects of this type are what SubscribeToStrategyNotifications accepts.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("0B40A57C-689D-4E27-9E03-488183211D5B")>
Public Interface IStrategyRunnerSubscriber
    Sub StrategyAdded(ByVal nStrategyId As Integer)
    Sub StrategyRemoved(ByVal nStrategyId As Integer)
    Sub StrategyStatusChanged(ByVal nStrategyId As Integer, ByVal sStatus As String, ByVal sDetails As String)
    Sub StrategySignalsUpdated(ByVal nStrategyId As Integer)
End Interface
