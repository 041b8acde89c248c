' Store of IRoute objects keyed by route name; the default Route property allows
' collection("name") indexing.
Imports System
Imports System.Runtime.InteropServices

<Guid("B5F2C7CE-2FFD-45B4-9BF6-429DF8E47105")> Public Interface IRouteCollection
    Sub ClearRoutes()
    Sub RemoveRoute(ByVal sRouteName As String)
    Function ContainsRoute(ByVal sRouteName As String) As Boolean
    Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)

    Default Property Route(ByVal sRouteName As String) As IRoute
    ReadOnly Property DefaultRoute() As IRoute
    ReadOnly Property Routes() As IRoute()
    ReadOnly Property NumRoutes() As Integer
End Interface
