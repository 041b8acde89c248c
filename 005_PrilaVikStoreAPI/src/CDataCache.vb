''' <summary>
''' Holds values of several kinds (Single, Boolean, Date, arrays, any object) in one Hashtable keyed
''' by string. AddItem stores a new key and throws when the key is already present, because
''' Hashtable.Add rejects duplicates. UpdateItem removes first and then adds, so it both inserts and
''' replaces. Each typed GetItem returns whether the key exists and writes the value, converted from
''' Object to the argument's type, through its ByRef argument only on a hit.
''' </summary>
Public Class CDataCache
    Private moCache As Hashtable
    Public Sub New(ByVal nCapacity As Integer)
        MyBase.New()
        ' The capacity is only the starting size; the table grows as items are added.
        moCache = New Hashtable(nCapacity)
    End Sub
    Public Sub Reset()
        moCache.Clear()
    End Sub
    Public ReadOnly Property CacheData() As System.Collections.ICollection
        Get
            ' Values is a live view of the table, so it reflects later adds and removes, and
            ' enumerating it while the cache changes raises an error.
            Return moCache.Values
        End Get
    End Property
    Public Function Contains(ByVal sKey As String) As Boolean
        Return moCache.Contains(sKey)
    End Function
    Public Sub RemoveItem(ByVal sKey As String)
        moCache.Remove(sKey)
    End Sub
    Public Function GetItem(ByVal sKey As String, ByRef afValues() As Single) As Boolean
        If Not moCache.Contains(sKey) Then Return False
        afValues = moCache(sKey)
        Return True
    End Function
    Public Function GetItem(ByVal sKey As String, ByRef anValues() As Byte) As Boolean
        If Not moCache.Contains(sKey) Then Return False
        anValues = moCache(sKey)
        Return True
    End Function
    Public Function GetItem(ByVal sKey As String, ByRef fValue As Single) As Boolean
        If Not moCache.Contains(sKey) Then Return False
        fValue = moCache(sKey)
        Return True
    End Function
    Public Function GetItem(ByVal sKey As String, ByRef bValue As Boolean) As Boolean
        If Not moCache.Contains(sKey) Then Return False
        bValue = moCache(sKey)
        Return True
    End Function
    Public Function GetItem(ByVal sKey As String, ByRef dValue As Date) As Boolean
        If Not moCache.Contains(sKey) Then Return False
        dValue = moCache(sKey)
        Return True
    End Function
    Public Function GetItem(ByVal sKey As String) As Object
        ' Unlike the typed overloads, a missing key gives Nothing here rather than a False result.
        Return moCache(sKey)
    End Function
    Public Sub AddItem(ByVal sKey As String, ByVal afValues As System.Array)
        Dim aCopy As System.Array
        ' The array is copied into a new array whose element type is taken from its first element.
        ' For example, a 3-element Single() becomes a fresh Single(2), so later edits by the
        ' caller don't reach the cache. An empty array is stored as given, not copied.
        If afValues.Length > 0 Then
            aCopy = Array.CreateInstance(afValues.GetValue(0).GetType(), afValues.Length)
            afValues.CopyTo(aCopy, 0)
        Else
            aCopy = afValues
        End If
        moCache.Add(sKey, aCopy)
    End Sub
    Public Sub AddItem(ByVal sKey As String, ByVal fValue As Single)
        moCache.Add(sKey, fValue)
    End Sub
    Public Sub AddItem(ByVal sKey As String, ByVal bValue As Boolean)
        moCache.Add(sKey, bValue)
    End Sub
    Public Sub AddItem(ByVal sKey As String, ByVal dValue As Date)
        moCache.Add(sKey, dValue)
    End Sub
    Public Sub AddItem(ByVal sKey As String, ByVal oValue As Object)
        moCache.Add(sKey, oValue)
    End Sub
    Public Sub UpdateItem(ByVal sKey As String, ByVal afValues As System.Array)
        RemoveItem(sKey)
        AddItem(sKey, afValues)
    End Sub
    Public Sub UpdateItem(ByVal sKey As String, ByVal fValue As Single)
        RemoveItem(sKey)
        AddItem(sKey, fValue)
    End Sub
    Public Sub UpdateItem(ByVal sKey As String, ByVal bValue As Boolean)
        RemoveItem(sKey)
        AddItem(sKey, bValue)
    End Sub
    Public Sub UpdateItem(ByVal sKey As String, ByVal dValue As Date)
        RemoveItem(sKey)
        AddItem(sKey, dValue)
    End Sub
    Public Sub UpdateItem(ByVal sKey As String, ByVal oValue As Object)
        RemoveItem(sKey)
        AddItem(sKey, oValue)
    End Sub
End Class
