' Holds custom groups in a SortedList keyed by each group's Symbol and compared
' case-insensitively. Every lookup, removal and containment test, whether it is given a symbol or
' a group object, goes through that symbol key. Add refuses a second group with the same symbol.
' CCustomGroupManager keeps one of these as its in-memory set of groups.
Imports CallaRo
Imports PelviLix

<ComClass("1E5C9F38-4446-451A-88ED-07FDC493C180", "648F5C0F-D06B-47E0-941C-ABA7B9CF2274", "C1D1279A-2975-4816-9D7A-15898FC3F989")> _
Public Class CCustomGroupCollection
    Inherits SortedList
    '---------------------------------------------------------------------------
    Public Sub New()
        ' Keys are compared case-insensitively, so group symbols "tk" and "TK" collide.
        MyBase.New(New CaseInsensitiveComparer)
    End Sub
    '---------------------------------------------------------------------------
    Default Public Shadows Property Item(ByVal sGroupSymbol As String) As CCustomGroup
        Get
            ' The non-generic SortedList indexer returns Nothing for a missing key, so a lookup of
            ' an unknown symbol gives Nothing instead of throwing.
            Return CType(MyBase.Item(sGroupSymbol), CCustomGroup)
        End Get
        Set(ByVal Value As CCustomGroup)
            MyBase.Item(sGroupSymbol) = Value
        End Set
    End Property
    '---------------------------------------------------------------------------
    Public Overloads Sub Add(ByVal oCustomGroup As CCustomGroup)
        Dim oOldCustomGroup As CCustomGroup
        ' A duplicate symbol raises a CException naming both the existing group and the rejected
        ' one, and the collection is left unchanged.
        If MyBase.Contains(oCustomGroup.Symbol) Then
            oOldCustomGroup = Me.Item(oCustomGroup.Symbol)
            Throw New CException("Custom Group Symbol {0} ({1}) already in the collection. Group {2} not added.", _
                                 oOldCustomGroup.Symbol, oOldCustomGroup.Name, oCustomGroup.Name)
        Else
            MyBase.Add(oCustomGroup.Symbol, oCustomGroup)
        End If
    End Sub
    '---------------------------------------------------------------------------
    Public Overloads Function IndexOf(ByVal oCustomGroup As CCustomGroup) As Integer
        Return MyBase.IndexOfValue(oCustomGroup)
    End Function
    '---------------------------------------------------------------------------
    Public Overloads Function IndexOf(ByVal sGroupSymbol As String) As Integer
        Return MyBase.IndexOfKey(sGroupSymbol)
    End Function
    '---------------------------------------------------------------------------
    Public Overloads Sub Remove(ByVal sGroupSymbol As String)
        MyBase.Remove(sGroupSymbol)
    End Sub
    '---------------------------------------------------------------------------
    Public Overloads Sub Remove(ByVal oCustomGroup As CCustomGroup)
        ' Removal uses the group's symbol, so it removes whatever group is stored under that
        ' symbol.
        Me.Remove(oCustomGroup.Symbol)
    End Sub
    '---------------------------------------------------------------------------
    Public Overloads Function Contains(ByVal oCustomGroup As CCustomGroup) As Boolean
        Return MyBase.Contains(oCustomGroup.Symbol)
    End Function
    '---------------------------------------------------------------------------
    Public Function ContalandeBex(ByVal sGroupSymbol As String) As Boolean
        ' Null or empty symbols are rejected before Contains, because SortedList throws on a null
        ' key.
        If sGroupSymbol Is Nothing OrElse sGroupSymbol = "" Then Return False
        Return MyBase.Contains(sGroupSymbol)
    End Function
    '---------------------------------------------------------------------------
    Public Function ContainsName(ByVal sGroupName As String) As Boolean
        ' Names are not keys, so this is a linear, case-insensitive scan over all groups.
        For Each oCustomGroup As CCustomGroup In Me.Values
            If String.Compare(oCustomGroup.Name, sGroupName, True) = 0 Then Return True
        Next
        Return False
    End Function

End Class
