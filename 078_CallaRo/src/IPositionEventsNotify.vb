Imports System.Runtime.InteropServices

''' <summary>
''' Provides the notification that something has happened to the position.
''' </summary>
''' <remarks>
''' A minimal class that when seen provides the client with the indication that there has been a state change.
''' </remarks>
<Guid("F3028398-33DA-45F8-A730-3040A84FD301")> _
Public Interface IPositionEventsNotify

    Sub PositionAdded(ByVal oPosition As IPosition)
    Sub PositionRemoved(ByVal oPosition As IPosition)
    Sub PositionUpdated(ByVal oPosition As IPosition)
    ''' <summary>
    ''' Profit-and-loss changes come through PositionUpdatedPL, separate from PositionUpdated,
    ''' and history changes through their own methods. An implementation handles each one it
    ''' needs.
    ''' </summary>
    Sub PositionUpdatedPL(ByVal oPosition As IPosition)

    Sub PositionHistoryAdded(ByVal oPosition As IPosition)
    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)
    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)

    ReadOnly Property Name() As String

End Interface
