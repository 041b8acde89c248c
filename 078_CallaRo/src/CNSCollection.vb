Option Strict Off
Option Explicit On

''' <summary>
''' The keyed collection behind INSCollection (written for this project from its callers, 033's
''' exchange, country and currency lists): items in the order they were added, each under a key
''' that Object.Equals compares. Adding a key that is already held raises ArgumentException.
''' </summary>
Public Class CNSCollection
    Implements INSCollection

    Private ReadOnly moKeys As New List(Of Object)
    Private ReadOnly moValues As New List(Of Object)

    Public ReadOnly Property Count() As Integer Implements INSCollection.Count
        Get
            Return moKeys.Count
        End Get
    End Property

    Public Sub Add(ByVal oKey As Object, ByVal oValue As Object) Implements INSCollection.Add
        If IndexOfKey(oKey) >= 0 Then Throw New ArgumentException("Key already in the collection: " & CStr(oKey))
        moKeys.Add(oKey)
        moValues.Add(oValue)
    End Sub

    Public Sub Clear() Implements INSCollection.Clear
        moKeys.Clear()
        moValues.Clear()
    End Sub

    Public Function Contains(ByVal oValue As Object) As Boolean Implements INSCollection.Contains
        Return moValues.Contains(oValue)
    End Function

    Default Public Property Item(ByVal nIndex As Integer) As Object Implements INSCollection.Item
        Get
            Return moValues(nIndex)
        End Get
        Set(ByVal value As Object)
            moValues(nIndex) = value
        End Set
    End Property

    Default Public Property Item(ByVal oKey As Object) As Object Implements INSCollection.Item
        Get
            Return moValues(IndexOfKey(oKey))
        End Get
        Set(ByVal value As Object)
            moValues(IndexOfKey(oKey)) = value
        End Set
    End Property

    Public ReadOnly Property Key(ByVal nIndex As Integer) As Object Implements INSCollection.Key
        Get
            Return moKeys(nIndex)
        End Get
    End Property

    Public Sub Remove(ByVal nIndex As Integer) Implements INSCollection.Remove
        moKeys.RemoveAt(nIndex)
        moValues.RemoveAt(nIndex)
    End Sub

    Public Sub Remove(ByVal oKey As Object) Implements INSCollection.Remove
        Remove(IndexOfKey(oKey))
    End Sub

    Public Function IndexOfKey(ByVal oKey As Object) As Integer Implements INSCollection.IndexOfKey
        Return moKeys.FindIndex(Function(o) Object.Equals(o, oKey))
    End Function

    Public ReadOnly Property Values() As ICollection Implements INSCollection.Values
        Get
            Return moValues.ToArray()
        End Get
    End Property

    Public ReadOnly Property Keys() As ICollection Implements INSCollection.Keys
        Get
            Return moKeys.ToArray()
        End Get
    End Property

End Class
