''' <summary>
''' Holds broker clients keyed by broker name in a DictionaryBase, and the collection disposes a
''' client when it is replaced or removed. The OnSet and OnRemove hooks call Dispose on the outgoing
''' client. OnClear is not overridden, so ClearClients empties the dictionary without disposing
''' anything. The public members check for a Nothing name before they touch the dictionary, and the
''' Item setter and RemoveClient act only on names that are already present.
''' </summary>
Public Class CBrokerClientCollection
	Inherits DictionaryBase
	Implements CallaRo.IBrokerClientCollection

	'****************************************************************************************************
	'Private member variables
	'****************************************************************************************************

	'****************************************************************************************************
	'Private constants
	'****************************************************************************************************

	'****************************************************************************************************
	'Class initialization
	'****************************************************************************************************

	'****************************************************************************************************
	'Class destruction
	'****************************************************************************************************

	'****************************************************************************************************
	'Internal functions
	'****************************************************************************************************
	Protected Overrides Sub OnInsert(ByVal oKey As Object, ByVal oValue As Object)
	End Sub

	Protected Overrides Sub OnSet(ByVal oKey As Object, ByVal oOldValue As Object, ByVal oNewValue As Object)
		Dim oBrokerClient As CallaRo.IBrokerClient

		' Reassigning the same instance is skipped, so the live client is not disposed.
		If oOldValue Is oNewValue Then Exit Sub
		oBrokerClient = CType(oOldValue, CallaRo.IBrokerClient)
		oBrokerClient.Dispose()
		oBrokerClient = Nothing
	End Sub

	Protected Overrides Sub OnRemove(ByVal oKey As Object, ByVal oValue As Object)
		Dim oBrokerClient As CallaRo.IBrokerClient

		oBrokerClient = CType(oValue, CallaRo.IBrokerClient)
		oBrokerClient.Dispose()
		oBrokerClient = Nothing
	End Sub

	Protected Overrides Function OnGet(ByVal oKey As Object, ByVal oCurrentValue As Object) As Object
		Return oCurrentValue
	End Function

	'****************************************************************************************************
	'Public Interface to this class
	'****************************************************************************************************
	Private Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As CallaRo.IBrokerClient) Implements CallaRo.IBrokerClientCollection.AddClient
		If sBrokerName Is Nothing = True Then Exit Sub
		' A Nothing name is ignored. A name that is already present makes Dictionary.Add throw,
		' and the existing client stays in place.
		Dictionary.Add(sBrokerName, oBrokerClient)
	End Sub

	Private Sub ClearClients() Implements CallaRo.IBrokerClientCollection.ClearClients
		Clear()
	End Sub

	Private Function ContainsClient(ByVal sBrokerName As String) As Boolean Implements CallaRo.IBrokerClientCollection.ContainsClient
		If sBrokerName Is Nothing = True Then Return False
		Return Dictionary.Contains(sBrokerName)
	End Function

	Private Sub RemoveClient(ByVal sBrokerName As String) Implements CallaRo.IBrokerClientCollection.RemoveClient
		If ContainsClient(sBrokerName) = True Then Dictionary.Remove(sBrokerName)
	End Sub

	Private ReadOnly Property NumClients() As Integer Implements CallaRo.IBrokerClientCollection.NumClients
		Get
			Return Count
		End Get
	End Property

	Private ReadOnly Property Clients() As CallaRo.IBrokerClient() Implements CallaRo.IBrokerClientCollection.Clients
		Get
			' With no clients, Count - 1 is -1, which declares an empty array rather than Nothing.
			' Clients appear in the dictionary's enumeration order.
			Dim aoClients(Dictionary.Count - 1) As CallaRo.IBrokerClient

			Dictionary.Values.CopyTo(aoClients, 0)
			Return aoClients
		End Get
	End Property

	Private Property Item(ByVal sBrokerName As String) As CallaRo.IBrokerClient Implements CallaRo.IBrokerClientCollection.Client
		Get
			If ContainsClient(sBrokerName) = True Then
				Return CType(Dictionary.Item(sBrokerName), CallaRo.IBrokerClient)
			Else
				Return Nothing
			End If
		End Get
		Set(ByVal Value As CallaRo.IBrokerClient)
			' The setter changes existing entries only, and the OnSet hook disposes the client
			' being replaced.
			If ContainsClient(sBrokerName) = True Then Dictionary.Item(sBrokerName) = Value
		End Set
	End Property
End Class
