Option Strict Off
Option Explicit On

''' <summary>
''' One item of a context menu and its sub-items, keyed by ID. Clicking an item raises Click on
''' that item with its parent's ID and its own.
''' </summary>
Public Class CMenuItem
    Implements IDisposable

    Public Event Click(ByVal sParentId As String, ByVal sId As String)

    Private msId As String
    Private msParentId As String
    Private moMenu As MenuItem
    Private mcolItems As New Dictionary(Of String, CMenuItem)

    Public Sub New(ByVal sId As String, ByVal sCaption As String, Optional ByVal sParentId As String = "")
        msId = sId
        msParentId = sParentId
        moMenu = New MenuItem(sCaption, AddressOf Menu_Click)
    End Sub

    ''' <summary>
    ''' Adds a sub-item under this one and returns it.
    ''' </summary>
    Public Function Add(ByVal sId As String, ByVal sCaption As String) As CMenuItem
        Dim oItem As New CMenuItem(sId, sCaption, msId)
        mcolItems.Add(sId, oItem)
        moMenu.MenuItems.Add(oItem.Menu)
        Return oItem
    End Function

    Public ReadOnly Property Menu() As MenuItem
        Get
            Return moMenu
        End Get
    End Property

    Public ReadOnly Property Items() As Dictionary(Of String, CMenuItem)
        Get
            Return mcolItems
        End Get
    End Property

    Private Sub Menu_Click(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Click(msParentId, msId)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oItem As CMenuItem In mcolItems.Values
            oItem.Dispose()
        Next
        moMenu.Dispose()
    End Sub

End Class
