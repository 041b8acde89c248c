' Orders equity order collections for sorting. Keys are compared in this order: OrderDate, then
' Pending, then NewPosition, then OrderExit, then TradePlanOrderIndex. The constructor's flag only
' changes the direction of the NewPosition key. Any nonzero key result is mapped to -1 or 2.
Imports System.Collections.Generic

Public Class CEquityOrderCollectionComparer
   Implements IComparer(Of CEquityOrdersCollection)
   ''' <summary>
   ''' Set once in the constructor. When True, NewPosition sorts ascending; when False, it sorts
   ''' descending.
   ''' </summary>
   Private mbReUseIntradayMoney As Boolean

   Public Sub New(ByVal bReUseIntradayMoney As Boolean)
      mbReUseIntradayMoney = bReUseIntradayMoney
   End Sub

   Public Shadows Function Compare(ByVal oOrderX As CEquityOrdersCollection, ByVal oOrderY As CEquityOrdersCollection) As Integer Implements System.Collections.Generic.IComparer(Of CEquityOrdersCollection).Compare
      'Used to sort orders, so that open positions always go first, 
      Dim nResult As Integer
      ' An earlier OrderDate sorts first. A later one returns 2 rather than 1.
      nResult = Date.Compare(oOrderX.OrderDate, oOrderY.OrderDate)
      If (nResult <> 0) Then
         If nResult < 0 Then
            Return -1
         Else
            Return 2
         End If
      End If

      nResult = oOrderX.Pending.CompareTo(oOrderY.Pending)
      If (nResult <> 0) Then
         If nResult < 0 Then Return -1 Else Return 2
      End If
      If mbReUseIntradayMoney Then
         nResult = oOrderX.NewPosition.CompareTo(oOrderY.NewPosition)
         If (nResult <> 0) Then
            If nResult < 0 Then
               Return -1
            Else
               Return 2
            End If
         End If
         nResult = oOrderX.OrderExit.CompareTo(oOrderY.OrderExit)
         If (nResult <> 0) Then
            If nResult < 0 Then
               Return -1
            Else
               Return 2
            End If
         End If
      Else
         ' Negating flips the order. For example, a CompareTo result of 1 becomes -1, so X sorts
         ' ahead of Y.
         nResult = -1 * oOrderX.NewPosition.CompareTo(oOrderY.NewPosition)
         If (nResult <> 0) Then
            If nResult < 0 Then
               Return -1
            Else
               Return 2
            End If
         End If
         nResult = oOrderX.OrderExit.CompareTo(oOrderY.OrderExit)
         If (nResult <> 0) Then
            If nResult < 0 Then
               Return -1
            Else
               Return 2
            End If
         End If
      End If

      ' The plan index sorts descending: X=5 and Y=3 gives 1, negated to -1, so X sorts first.
      nResult = -1 * oOrderX.TradePlanOrderIndex.CompareTo(oOrderY.TradePlanOrderIndex)
      If (nResult <> 0) Then
         If nResult < 0 Then Return -1 Else Return 2
      End If
      ' When every key ties, the result is 1, so this method never returns 0.
      Return 1

   End Function

End Class
