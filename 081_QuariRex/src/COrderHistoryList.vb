' Keeps an in-memory list of orders guarded by a reader-writer lock. Lookups, counts and copies
' take the read lock, changes take the write lock, and each lock is released in a Finally block.
' Every member is private and can be reached only through IOrderHistoryList. The class derives
' from MarshalByRefObject, so callers in another application domain work on this instance by
' reference. Members that hand out lists return new lists, which callers can enumerate without the
' lock, though the orders in them are the same objects.
Option Explicit On
Option Strict On

Imports System.Threading
Imports System.Linq

Imports CallaRo

Public Class COrderHistoryList
    Inherits MarshalByRefObject
    Implements IOrderHistoryList

    Private mlistOrders As List(Of IOrder)
    ''' <summary>
    ''' A ReaderWriterLockSlim built with the default constructor rejects recursive entry, so code
    ''' inside a lock must not enter it again; ValidIndex takes no lock and is called only while one
    ''' is held.
    ''' </summary>
    Private moOrdersLock As ReaderWriterLockSlim

    Public Sub New()
        mlistOrders = New List(Of IOrder)
        moOrdersLock = New ReaderWriterLockSlim()
    End Sub

    Private Sub ClearOrders() Implements IOrderHistoryList.ClearOrders
        moOrdersLock.EnterWriteLock()
        Try
            mlistOrders.Clear()
        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the new order's index, e.g. 3 when the list held three orders; later removals can
    ''' shift it.
    ''' </summary>
    Private Function AddOrder(ByVal oHistOrder As IOrder) As Integer Implements IOrderHistoryList.AddOrder
        moOrdersLock.EnterWriteLock()
        Try
            mlistOrders.Add(oHistOrder)
            Return mlistOrders.Count - 1
        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Function

    ''' <summary>
    ''' An index out of range is ignored instead of raising.
    ''' </summary>
    Private Sub RemoveOrderAt(ByVal nIndex As Integer) Implements IOrderHistoryList.RemoveOrderAt
        moOrdersLock.EnterWriteLock()
        Try
            If ValidIndex(nIndex) = True Then mlistOrders.RemoveAt(nIndex)
        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Removes the first entry equal to the given order; nothing happens if it is absent.
    ''' </summary>
    Private Sub RemoveOrder(ByVal oHistOrder As IOrder) Implements IOrderHistoryList.RemoveOrder
        moOrdersLock.EnterWriteLock()
        Try
            mlistOrders.Remove(oHistOrder)
        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Sub

    Private Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer Implements IOrderHistoryList.IndexOfOrder
        moOrdersLock.EnterReadLock()
        Try
            If mlistOrders.Count > 0 Then Return mlistOrders.IndexOf(oOrderHist)
            Return -1
        Finally
            moOrdersLock.ExitReadLock()
        End Try
    End Function

    ''' <summary>
    ''' Nothing or an empty number returns Nothing without taking the lock. Otherwise the first
    ''' order whose number matches, ignoring case, is returned.
    ''' </summary>
    Private Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder Implements IOrderHistoryList.GetOrderByNumber
        If sOrderNumber Is Nothing Then Return Nothing
        If sOrderNumber.Length <= 0 Then Return Nothing
        moOrdersLock.EnterReadLock()
        Try
            For Each IOrder As IOrder In mlistOrders
                If StrComp(IOrder.OrderNumber, sOrderNumber, CompareMethod.Text) = 0 Then Return IOrder
            Next IOrder
            Return Nothing
        Finally
            moOrdersLock.ExitReadLock()
        End Try

    End Function

    Private Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder) Implements IOrderHistoryList.OrdersByAccount
        Dim listOrders As New List(Of IOrder)
        Dim IEnum As IEnumerable(Of IOrder)

        moOrdersLock.EnterReadLock()
        Try
            ' ToList runs the query while the read lock is held, so the filtering is not deferred
            ' until after the lock is released.
            IEnum = (From IOrder In mlistOrders Where StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 Select IOrder).ToList()
        Finally
            moOrdersLock.ExitReadLock()
        End Try
        If IEnum Is Nothing = False Then
            If IEnum.Count > 0 Then listOrders.AddRange(IEnum)
        End If
        Return listOrders
    End Function

#Region " Accessors "
    Private ReadOnly Property NumOrders() As Integer Implements IOrderHistoryList.NumOrders
        Get
            moOrdersLock.EnterReadLock()
            Try
                Return mlistOrders.Count
            Finally
                moOrdersLock.ExitReadLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The getter returns Nothing for an index outside 0 to count minus one, and the setter ignores
    ''' such an index.
    ''' </summary>
    Private Property Orders(ByVal nIndex As Integer) As IOrder Implements IOrderHistoryList.Order
        Get
            moOrdersLock.EnterReadLock()
            Try
                If ValidIndex(nIndex) = True Then
                    Return mlistOrders.Item(nIndex)
                Else
                    Return Nothing
                End If
            Finally
                moOrdersLock.ExitReadLock()
            End Try
        End Get
        Set(ByVal Value As IOrder)
            moOrdersLock.EnterWriteLock()
            Try
                If ValidIndex(nIndex) Then
                    mlistOrders.Item(nIndex) = Value
                End If
            Finally
                moOrdersLock.ExitWriteLock()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns a snapshot copy taken under the read lock.
    ''' </summary>
    Private ReadOnly Property IOrderHistoryList_Orders() As System.Collections.Generic.List(Of IOrder) Implements IOrderHistoryList.Orders
        Get
            Dim listOrders As List(Of IOrder)
            listOrders = New List(Of IOrder)
            moOrdersLock.EnterReadLock()
            Try
                listOrders.AddRange(mlistOrders)
            Finally
                moOrdersLock.ExitReadLock()
            End Try
            Return listOrders
        End Get
    End Property

    ''' <summary>
    ''' True when 0 &lt;= nIndex &lt; count, e.g. 0 to 2 for three orders. Callers must already hold
    ''' the lock.
    ''' </summary>
    Private Function ValidIndex(ByVal nIndex As Integer) As Boolean
        Dim bRetVal As Boolean

        bRetVal = mlistOrders.Count > nIndex And nIndex >= 0
        If bRetVal = False Then

        End If

        Return bRetVal
    End Function

#End Region
End Class
