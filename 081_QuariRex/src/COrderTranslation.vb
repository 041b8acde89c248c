''' <summary>
''' Maps a paper-trading order type and time-in-force to the order type and time-in-force a given
''' broker uses. Entries live in a SortedList under a string that Key builds by joining the broker
''' name and the two paper enum values with hyphens, so broker "X" with enum values 2 and 1 gives
''' "X-2-1". AddTranslation keeps the first mapping for a key and ignores later ones, so replacing a
''' mapping needs ResetTranslations first. GetTranslation writes its ByRef outputs only when the key
''' is found; otherwise they keep whatever the caller passed in, which then acts as the default.
''' </summary>
Public Class COrderTranslation

    Private Structure TypeBrokerOrder
        Friend nBrokerOrderType As CallaRo.IOrder.enuOrderType
        Friend nBrokerTIF As CallaRo.IOrder.enuTimeInForce
    End Structure

    Private mcolOrderTranslations As SortedList

    Public Sub New()
        MyBase.New()

        mcolOrderTranslations = New SortedList
    End Sub

    Public Sub AddTranslation(ByVal sBroker As String, ByVal nPaperOrderType As CallaRo.IOrder.enuOrderType, ByVal nPaperTIF As CallaRo.IOrder.enuTimeInForce, ByVal nBrokerOrderType As CallaRo.IOrder.enuOrderType, ByVal nBrokerTIF As CallaRo.IOrder.enuTimeInForce)
        Dim ot As TypeBrokerOrder
        Dim sKey As String

        sKey = Key(sBroker, nPaperOrderType, nPaperTIF)
        If Not mcolOrderTranslations.Contains(sKey) Then
            ot.nBrokerOrderType = nBrokerOrderType
            ot.nBrokerTIF = nBrokerTIF
            mcolOrderTranslations.Add(sKey, ot)
        End If
    End Sub

    Public Sub GetTranslation(ByVal sBroker As String, ByVal nPaperOrderType As CallaRo.IOrder.enuOrderType, ByVal nPaperTIF As CallaRo.IOrder.enuTimeInForce, ByRef nBrokerOrderType As CallaRo.IOrder.enuOrderType, ByRef nBrokerTIF As CallaRo.IOrder.enuTimeInForce)
        Dim ot As TypeBrokerOrder
        Dim sKey As String

        sKey = Key(sBroker, nPaperOrderType, nPaperTIF)
        If mcolOrderTranslations.Contains(sKey) Then
            ot = CType(mcolOrderTranslations(sKey), TypeBrokerOrder)
            nBrokerOrderType = ot.nBrokerOrderType
            nBrokerTIF = ot.nBrokerTIF
        End If
    End Sub

    Public Sub ResetTranslations()
        mcolOrderTranslations.Clear()
    End Sub

    Friend Function Key(ByVal sBroker As String, ByVal nPaperOrderType As CallaRo.IOrder.enuOrderType, ByVal nPaperTIF As CallaRo.IOrder.enuTimeInForce) As String
        Return sBroker & "-" & CStr(nPaperOrderType) & "-" & CStr(nPaperTIF)
    End Function

End Class
