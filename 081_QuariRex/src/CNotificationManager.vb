' Keeps per-broker subscriber tables for five kinds of trading callbacks (broker connection,
' account, order, order notification and position) and fans each event out to the subscribers
' advised for that broker. Each kind has an Advise method that stores a subscriber under a
' generated handle and returns that handle through its ByRef argument, an Unadvise method that
' drops it by handle, and a Notify method that calls the matching interface method on every
' current subscriber. UnadviseAll drops one broker's tables across all five kinds, and Dispose
' releases the tables, so it must be the last call on an instance. The five kinds are independent,
' so a subscriber wanting both order and order-notification callbacks has to advise in both.
Imports CallaRo

Public Class CNotificationManager
    Implements IDisposable

    'broker events
    'note: first layer is sBroker then second layer is handle
    Private mcolBrokerNotify As New SortedList(Of String, SortedList(Of String, IBrokerEventsNotify))
    ''' <summary>
    ''' The other four tables have the same two-layer shape as the broker table; an outer broker key
    ''' exists once anything has been advised for that broker, and it may be left holding an empty
    ''' inner list after its last handle is removed.
    ''' </summary>
    Private mcolAccountNotify As New SortedList(Of String, SortedList(Of String, IAccountEventsNotify))
    Private mcolOrderNotify As New SortedList(Of String, SortedList(Of String, IOrderEventsNotify))
    Private mcolOrderNotificationNotify As New SortedList(Of String, SortedList(Of String, IOrderNotificationEventsNotify))
    Private mcolPositionNotify As New SortedList(Of String, SortedList(Of String, IPositionEventsNotify))

    ''' <summary>
    ''' Each Notify method maps these enum values one-to-one onto interface calls with a Select Case
    ''' and no Case Else, so a new value added here does nothing until a matching Case is added.
    ''' </summary>
    Public Enum enuBrokerEvent
        enuConnect
        enuDisconnect
        enuLogon
        enuQuotesConnect
        enuQuotesDisconnect
        enuQuotesLogon
    End Enum
    Public Enum enuAccountEvent
        enuAccountAdded
        enuAccountRemoved
        enuAccountUpdated
        enuAccountDefaultChanged
        enuAccountChanged
        enuEquityCurveUpdated
    End Enum
    Public Enum enuOrderEvent
        enuOrderAcknowledged
        enuOrderSubmitted
        enuOrderExecuting
        enuOrderExecuted
        enuOrderRemoved
        enuOrderHistoryAdded
        enuOrderHistoryDeleted
        enuOrderReplacePlaced
        enuOrderReplaceRejected
    End Enum
    Public Enum enuOrderNotificationEvent
        enuOrderAcknowledged
        enuOrderRemoved
        enuOrderHistoryAdded
        enuOrderHistoryDeleted
        enuOrderSubmitted
    End Enum
    Public Enum enuPositionEvent
        enuPositionAdded
        enuPositionRemoved
        enuPositionUpdated
        enuPositionUpdatedPL
        enuPositionHistoryAdded
        enuPositionHistoryUpdated
        enuPositionHistoryRemoved
    End Enum


    ''' <summary>
    ''' Sets every table to Nothing, so any later Advise, Unadvise, Notify or UnadviseAll call
    ''' raises a NullReferenceException on the first table lookup.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mcolBrokerNotify = Nothing
        mcolAccountNotify = Nothing
        mcolOrderNotify = Nothing
        mcolPositionNotify = Nothing
        mcolOrderNotificationNotify = Nothing
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Removes the whole inner list for sBroker from each of the five tables; unknown brokers are
    ''' skipped. The Static handle counters are not reset, so handles issued after this keep
    ''' counting upward.
    ''' </summary>
    Public Sub UnadviseAll(ByVal sBroker As String)
        'remove layer one
        If mcolBrokerNotify.ContainsKey(sBroker) = True Then mcolBrokerNotify.Remove(sBroker)
        If mcolAccountNotify.ContainsKey(sBroker) = True Then mcolAccountNotify.Remove(sBroker)
        If mcolOrderNotify.ContainsKey(sBroker) = True Then mcolOrderNotify.Remove(sBroker)
        If mcolPositionNotify.ContainsKey(sBroker) = True Then mcolPositionNotify.Remove(sBroker)
        If mcolOrderNotificationNotify.ContainsKey(sBroker) = True Then mcolOrderNotificationNotify.Remove(sBroker)
    End Sub

#Region " Broker Events "
    ''' <summary>
    ''' Creates the broker's inner list on first use, then stores oNotify under a newly generated
    ''' handle that the caller must keep in order to unadvise later.
    ''' </summary>
    Public Sub AdviseBrokerEvents(ByVal sBroker As String, ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String)
        ' A Static local in an instance method keeps its value between calls for this instance and
        ' starts at 0, so the first handle issued ends in "_1"; the counter is shared by all
        ' brokers of this event kind, so advising broker X then broker Y gives ids 1 and 2.
        Static mlBrokerEventId As Long

        'see if we need to add the first level
        If mcolBrokerNotify.ContainsKey(sBroker) = False Then
            ' Creating the inner list on demand lets callers advise for any broker name without
            ' registering it first.
            mcolBrokerNotify.Add(sBroker, New SortedList(Of String, IBrokerEventsNotify))
        End If
        'use the first layer
        With mcolBrokerNotify(sBroker)
            'create unique handle
            mlBrokerEventId += 1
            ' The counter makes each handle distinct even when several subscribers report the same
            ' Name; for example a third advise from a subscriber named "Chart" yields "Chart_3".
            ' SortedList.Add throws on a duplicate key, which the increasing counter avoids.
            sHandle = oNotify.Name & "_" & CStr(mlBrokerEventId)
            'add to the collection
            .Add(sHandle, oNotify)
        End With
    End Sub
    ''' <summary>
    ''' Silently does nothing for an unknown broker or handle, so calling it twice with the same
    ''' handle is harmless.
    ''' </summary>
    Public Sub UnadviseBrokerEvents(ByVal sBroker As String, ByVal sHandle As String)
        ' The early exit matters because SortedList.ContainsKey throws ArgumentNullException for a
        ' Nothing key, which is what a caller holding a handle that was never set would pass.
        If sHandle Is Nothing = True Then Exit Sub
        'see if we can find the broker
        If mcolBrokerNotify.ContainsKey(sBroker) = True Then
            'use this layer
            With mcolBrokerNotify(sBroker)
                'remove from the collection
                If .ContainsKey(sHandle) = True Then .Remove(sHandle)
            End With
        End If
    End Sub
    ''' <summary>
    ''' Only some callbacks use bSucceeded (the two logon events) or bAutoReconnect (broker
    ''' disconnect); the rest ignore them. If no subscriber was ever advised for sBroker, nothing is
    ''' called.
    ''' </summary>
    Public Sub NotifyBrokerEvent(ByVal sBroker As String, ByVal sAccountName As String, ByVal nBrokerEvent As enuBrokerEvent, ByVal bSucceeded As Boolean, ByVal bAutoReconnect As Boolean)
        Dim oItem As IBrokerEventsNotify

        'see if we can find the broker
        If mcolBrokerNotify.ContainsKey(sBroker) = True Then
            'raise it
            Dim lst As List(Of IBrokerEventsNotify) = mcolBrokerNotify(sBroker).Values.ToList
            ' The loop runs over a copied list rather than the live table, so a subscriber may
            ' unadvise itself or others from inside its callback without breaking enumeration;
            ' anyone removed during the loop is still called in this pass.
            For Each oItem In lst
                With oItem
                    ' Subscribers are called in the SortedList's key order, which is string order
                    ' of the handles and not advise order; for example "Chart_10" is called before
                    ' "Chart_2". An exception thrown by one callback leaves the loop and skips the
                    ' remaining subscribers.
                    Select Case nBrokerEvent
                        Case enuBrokerEvent.enuConnect
                            .OnConnect(sAccountName)
                        Case enuBrokerEvent.enuDisconnect
                            .OnDisconnect(sAccountName, bAutoReconnect)
                        Case enuBrokerEvent.enuLogon
                            .OnLogon(sAccountName, bSucceeded)
                        Case enuBrokerEvent.enuQuotesConnect
                            .QuotesOnConnect(sAccountName)
                        Case enuBrokerEvent.enuQuotesDisconnect
                            .QuotesOnDisconnect(sAccountName)
                        Case enuBrokerEvent.enuQuotesLogon
                            .QuotesOnLogon(sAccountName, bSucceeded)
                    End Select
                End With
            Next
        End If
    End Sub
#End Region

#Region " Account Events "
    ''' <summary>
    ''' Uses the same lazy first layer and a Static counter separate from the other event kinds, so
    ''' account handles and broker handles number independently.
    ''' </summary>
    Public Sub AdviseAccountEvents(ByVal sBroker As String, ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String)
        Static mlAccountEventId As Long

        'see if we need to add the first level
        If mcolAccountNotify.ContainsKey(sBroker) = False Then
            mcolAccountNotify.Add(sBroker, New SortedList(Of String, IAccountEventsNotify))
        End If
        'use the first layer
        With mcolAccountNotify(sBroker)
            'create unique handle
            mlAccountEventId += 1
            sHandle = oNotify.Name & "_" & CStr(mlAccountEventId)
            'add to the collection
            .Add(sHandle, oNotify)
        End With
    End Sub
    Public Sub UnadviseAccountEvents(ByVal sBroker As String, ByVal sHandle As String)
        If sHandle Is Nothing = True Then Exit Sub
        'see if we can find the broker
        If mcolAccountNotify.ContainsKey(sBroker) = True Then
            'use this layer
            With mcolAccountNotify(sBroker)
                'remove from the collection
                If .ContainsKey(sHandle) = True Then .Remove(sHandle)
            End With
        End If
    End Sub
    ''' <summary>
    ''' Passes the same oAccount to every subscriber, so a change made to it by one callback is seen
    ''' by the callbacks after it.
    ''' </summary>
    Public Sub NotifyAccountEvent(ByVal sBroker As String, ByVal nAccountEvent As enuAccountEvent, ByVal oAccount As IAccount)
        Dim oItem As IAccountEventsNotify

        'see if we can find the broker
        If mcolAccountNotify.ContainsKey(sBroker) = True Then
            'raise it
            Dim lst As List(Of IAccountEventsNotify) = mcolAccountNotify(sBroker).Values.ToList
            ' Iterates a snapshot of the values for the same reason as the broker loop, so
            ' unadvising inside AccountRemoved or any other callback is allowed.
            For Each oItem In lst
                With oItem
                    Select Case nAccountEvent
                        Case enuAccountEvent.enuAccountAdded
                            .AccountAdded(oAccount)
                        Case enuAccountEvent.enuAccountDefaultChanged
                            .AccountDefaultChanged(oAccount)
                        Case enuAccountEvent.enuAccountRemoved
                            .AccountRemoved(oAccount)
                        Case enuAccountEvent.enuAccountUpdated
                            .AccountUpdated(oAccount)
                        Case enuAccountEvent.enuAccountChanged
                            .AccountChanged(oAccount)

                        ' The equity curve change is reported through the account object rather
                        ' than with data of its own.
                        Case enuAccountEvent.enuEquityCurveUpdated

                            .EquityCurveUpdated(oAccount)
                    End Select
                End With
            Next
        End If
    End Sub
#End Region

#Region " Order Events "
    ''' <summary>
    ''' Order subscribers live in their own table, separate from order-notification subscribers,
    ''' even though both receive IOrder objects.
    ''' </summary>
    Public Sub AdviseOrderEvents(ByVal sBroker As String, ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String)
        Static mlOrderEventId As Long

        'see if we need to add the first level
        If mcolOrderNotify.ContainsKey(sBroker) = False Then
            mcolOrderNotify.Add(sBroker, New SortedList(Of String, IOrderEventsNotify))
        End If
        'use the first layer
        With mcolOrderNotify(sBroker)
            'create unique handle
            mlOrderEventId += 1
            ' The counter here is independent of the order-notification counter, so the two kinds
            ' can issue identical handle strings; each handle only means something to its own
            ' Unadvise method.
            sHandle = oNotify.Name & "_" & CStr(mlOrderEventId)
            'add to the collection
            .Add(sHandle, oNotify)
        End With
    End Sub
    Public Sub UnadviseOrderEvents(ByVal sBroker As String, ByVal sHandle As String)
        If sHandle Is Nothing = True Then Exit Sub
        'see if we can find the broker
        If mcolOrderNotify.ContainsKey(sBroker) = True Then
            'use this layer
            With mcolOrderNotify(sBroker)
                'remove from the collection
                If .ContainsKey(sHandle) = True Then .Remove(sHandle)
            End With
        End If
    End Sub
    ''' <summary>
    ''' All nine order events are dispatched; every subscriber gets the same oOrder instance in
    ''' handle sort order.
    ''' </summary>
    Public Sub NotifyOrderEvent(ByVal sBroker As String, ByVal nOrderEvent As enuOrderEvent, ByVal oOrder As IOrder)
        Dim oItem As IOrderEventsNotify

        'see if we can find the broker
        If mcolOrderNotify.ContainsKey(sBroker) = True Then
            'raise it
            Dim lst As List(Of IOrderEventsNotify) = mcolOrderNotify(sBroker).Values.ToList
            ' The snapshot lets an OrderRemoved or OrderExecuted handler unadvise itself while the
            ' loop is running.
            For Each oItem In lst
                With oItem
                    Select Case nOrderEvent
                        Case enuOrderEvent.enuOrderAcknowledged
                            .OrderAcknowledged(oOrder)
                        Case enuOrderEvent.enuOrderExecuted
                            .OrderExecuted(oOrder)
                        Case enuOrderEvent.enuOrderExecuting
                            .OrderExecuting(oOrder)
                        Case enuOrderEvent.enuOrderHistoryAdded
                            .OrderHistoryAdded(oOrder)
                        Case enuOrderEvent.enuOrderRemoved
                            .OrderRemoved(oOrder)
                        Case enuOrderEvent.enuOrderHistoryDeleted
                            ' The enum value is named HistoryDeleted while the interface method it
                            ' calls is named HistoryRemoved.
                            .OrderHistoryRemoved(oOrder)
                        Case enuOrderEvent.enuOrderSubmitted
                            .OrderSubmitted(oOrder)
                        Case enuOrderEvent.enuOrderReplacePlaced
                            .OrderReplacePlaced(oOrder)
                        Case enuOrderEvent.enuOrderReplaceRejected
                            .OrderReplaceRejected(oOrder)
                    End Select
                End With
            Next
        End If
    End Sub
#End Region

#Region " Order Notification Events "
    ''' <summary>
    ''' Same advise pattern again, storing IOrderNotificationEventsNotify subscribers under handles
    ''' from their own counter.
    ''' </summary>
    Public Sub AdviseOrderNotificationEvents(ByVal sBroker As String, ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String)
        Static mlOrderNotificationEventId As Long

        'see if we need to add the first level
        If mcolOrderNotificationNotify.ContainsKey(sBroker) = False Then
            mcolOrderNotificationNotify.Add(sBroker, New SortedList(Of String, IOrderNotificationEventsNotify))
        End If
        'use the first layer
        With mcolOrderNotificationNotify(sBroker)
            'create unique handle
            mlOrderNotificationEventId += 1
            sHandle = oNotify.Name & "_" & CStr(mlOrderNotificationEventId)
            'add to the collection
            .Add(sHandle, oNotify)
        End With
    End Sub
    ''' <summary>
    ''' A handle obtained from AdviseOrderEvents will not be found here unless it happens to match a
    ''' key in this table, so each handle must be passed back to the Unadvise of the kind that
    ''' issued it.
    ''' </summary>
    Public Sub UnadviseOrderNotificationEvents(ByVal sBroker As String, ByVal sHandle As String)
        If sHandle Is Nothing = True Then Exit Sub
        'see if we can find the broker
        If mcolOrderNotificationNotify.ContainsKey(sBroker) = True Then
            'use this layer
            With mcolOrderNotificationNotify(sBroker)
                'remove from the collection
                If .ContainsKey(sHandle) = True Then .Remove(sHandle)
            End With
        End If
    End Sub
    ''' <summary>
    ''' This enum covers only five order events, a subset of the nine in enuOrderEvent, and its
    ''' values are passed to methods with an OrderNotification prefix.
    ''' </summary>
    Public Sub NotifyOrderNotificationEvent(ByVal sBroker As String, ByVal nOrderEvent As enuOrderNotificationEvent, ByVal oOrder As IOrder)
        Dim oItem As IOrderNotificationEventsNotify

        'see if we can find the broker
        If mcolOrderNotificationNotify.ContainsKey(sBroker) = True Then
            'raise it
            Dim lst As List(Of IOrderNotificationEventsNotify) = mcolOrderNotificationNotify(sBroker).Values.ToList
            For Each oItem In lst
                With oItem
                    Select Case nOrderEvent
                        Case enuOrderNotificationEvent.enuOrderAcknowledged
                            .OrderNotificationAcknowledged(oOrder)
                        Case enuOrderNotificationEvent.enuOrderRemoved
                            .OrderNotificationRemoved(oOrder)
                        Case enuOrderNotificationEvent.enuOrderHistoryAdded
                            .OrderNotificationHistoryAdded(oOrder)
                        Case enuOrderNotificationEvent.enuOrderHistoryDeleted
                            .OrderNotificationHistoryDeleted(oOrder)
                        Case enuOrderNotificationEvent.enuOrderSubmitted
                            .OrderNotificationSubmitted(oOrder)
                    End Select
                End With
            Next
        End If
    End Sub
#End Region

#Region " Position Events "
    ''' <summary>
    ''' Stores position subscribers the same way; the first advise for a broker creates its inner
    ''' list.
    ''' </summary>
    Public Sub AdvisePositionEvents(ByVal sBroker As String, ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String)
        Static mlPositionEventId As Long

        'see if we need to add the first level
        If mcolPositionNotify.ContainsKey(sBroker) = False Then
            mcolPositionNotify.Add(sBroker, New SortedList(Of String, IPositionEventsNotify))
        End If
        'use the first layer
        With mcolPositionNotify(sBroker)
            'create unique handle
            mlPositionEventId += 1
            sHandle = oNotify.Name & "_" & CStr(mlPositionEventId)
            'add to the collection
            .Add(sHandle, oNotify)
        End With
    End Sub
    ''' <summary>
    ''' Leaves the broker's inner list in place even when it becomes empty; only UnadviseAll removes
    ''' it.
    ''' </summary>
    Public Sub UnadvisePositionEvents(ByVal sBroker As String, ByVal sHandle As String)
        If sHandle Is Nothing = True Then Exit Sub
        'see if we can find the broker
        If mcolPositionNotify.ContainsKey(sBroker) = True Then
            'use this layer
            With mcolPositionNotify(sBroker)
                'remove from the collection
                If .ContainsKey(sHandle) = True Then .Remove(sHandle)
            End With
        End If
    End Sub
    ''' <summary>
    ''' Every position event, including the separate PL update, sends the same oPosition to each
    ''' subscriber in handle sort order.
    ''' </summary>
    Public Sub NotifyPositionEvent(ByVal sBroker As String, ByVal nPositionEvent As enuPositionEvent, ByVal oPosition As IPosition)
        Dim oItem As IPositionEventsNotify

        'see if we can find the broker
        If mcolPositionNotify.ContainsKey(sBroker) = True Then
            'raise it
            Dim lst As List(Of IPositionEventsNotify) = mcolPositionNotify(sBroker).Values.ToList
            ' Iterates a copy so that a PositionRemoved handler can unadvise itself during the
            ' loop.
            For Each oItem In lst
                With oItem
                    Select Case nPositionEvent
                        Case enuPositionEvent.enuPositionAdded
                            .PositionAdded(oPosition)
                        Case enuPositionEvent.enuPositionHistoryAdded
                            .PositionHistoryAdded(oPosition)
                        Case enuPositionEvent.enuPositionHistoryRemoved
                            .PositionHistoryRemoved(oPosition)
                        Case enuPositionEvent.enuPositionHistoryUpdated
                            .PositionHistoryUpdated(oPosition)
                        Case enuPositionEvent.enuPositionRemoved
                            .PositionRemoved(oPosition)
                        Case enuPositionEvent.enuPositionUpdated
                            .PositionUpdated(oPosition)
                        Case enuPositionEvent.enuPositionUpdatedPL
                            .PositionUpdatedPL(oPosition)
                    End Select
                End With
            Next
        End If
    End Sub
#End Region

End Class
