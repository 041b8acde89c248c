''' <summary>
''' Stores routes in a hashtable keyed by route name and exposes them only through the
''' IRouteCollection interface, since every implementing member is Private. AddRoute writes straight
''' to the inner dictionary. RemoveRoute, the Route getter and its setter first check ContainsRoute,
''' so unknown names are ignored or yield Nothing. DefaultRoute and Routes read the stored values by
''' enumerating them rather than by key.
''' </summary>
Public Class CRouteCollection
    Inherits DictionaryBase
    Implements CallaRo.IRouteCollection

#Region " Dictionary Routines "

    ''' <summary>
    ''' The insert, set and remove hooks are empty and OnGet passes the value through, so entries
    ''' are stored without any checks.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal oKey As Object, ByVal oValue As Object)
    End Sub

    Protected Overrides Sub OnSet(ByVal oKey As Object, ByVal oOldValue As Object, ByVal oNewValue As Object)
    End Sub

    Protected Overrides Sub OnRemove(ByVal oKey As Object, ByVal oValue As Object)
    End Sub

    Protected Overrides Function OnGet(ByVal oKey As Object, ByVal oCurrentValue As Object) As Object
        Return oCurrentValue
    End Function
#End Region

    ''' <summary>
    ''' Dictionary.Add throws if the name is already present, so replacing a route means calling
    ''' RemoveRoute first or using the Route setter.
    ''' </summary>
    Private Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As CallaRo.IRoute) Implements CallaRo.IRouteCollection.AddRoute
        Dictionary.Add(sRouteName, oRoute)
    End Sub

    Private Sub ClearRoutes() Implements CallaRo.IRouteCollection.ClearRoutes
        Me.Clear()
    End Sub

    Private Function ContainsRoute(ByVal sRouteName As String) As Boolean Implements CallaRo.IRouteCollection.ContainsRoute
        Return Dictionary.Contains(sRouteName)
    End Function

    Private Sub RemoveRoute(ByVal sRouteName As String) Implements CallaRo.IRouteCollection.RemoveRoute
        If Me.ContainsRoute(sRouteName) Then
            Dictionary.Remove(sRouteName)
        End If
    End Sub

    Private Property IRouteCollection_Item(ByVal sRouteName As String) As CallaRo.IRoute Implements CallaRo.IRouteCollection.Route
        Get
            If Me.ContainsRoute(sRouteName) Then
                Return DirectCast(Dictionary.Item(sRouteName), CallaRo.IRoute)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As CallaRo.IRoute)
            ' The setter only replaces an existing route. A new name is dropped, not added.
            If Me.ContainsRoute(sRouteName) Then
                Dictionary.Item(sRouteName) = Value
            End If
        End Set
    End Property

    Private ReadOnly Property IRouteCollection_DefaultRoute() As CallaRo.IRoute Implements CallaRo.IRouteCollection.DefaultRoute
        Get
            Dim oRoute As CallaRo.IRoute

            ' This returns the first flagged route in hashtable enumeration order, which is not
            ' defined. If several routes are flagged, which one comes back is not fixed.
            For Each oRoute In Dictionary.Values
                If oRoute.DefaultRoute Then
                    Return oRoute
                End If
            Next
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IRouteCollection_Routes() As CallaRo.IRoute() Implements CallaRo.IRouteCollection.Routes
        Get
            ' An upper bound of Count - 1 gives Count slots: 3 routes make oRoutes(2), and an
            ' empty collection gives a zero-length array.
            Dim oRoutes(Dictionary.Count - 1) As CallaRo.IRoute
            Dictionary.Values.CopyTo(oRoutes, 0)
            Return oRoutes
        End Get
    End Property

    Private ReadOnly Property IRouteCollection_NumRoutes() As Integer Implements CallaRo.IRouteCollection.NumRoutes
        Get
            Return Count
        End Get
    End Property
End Class
