' Exposes a CMenuItem tree to COM as a WinForms context menu that can pop up over a window known
' only by its handle. Initialize must run first, because it builds the menu and subscribes to
' every item's Click. The handle-based Show uses a zero-size dummy control placed at the requested
' point. Each item click is re-raised with the tab index that Show recorded.
Imports System.Windows.Forms

<ComClass("C32A3727-C142-41C8-A070-4972FAE5BB6C", "07D133C8-1FB1-46DD-B2D4-AB9B9D6C928A", "FE743977-2F60-46F6-BED8-A91CDFA40ACC")> _
Public Class CContextMenu
  Implements IDisposable


  Public Event Click(ByVal sParentId As String, ByVal sId As String, ByVal nTabIndex As Integer)

  Private moDummyCtl As New System.Windows.Forms.Control
  Private moMenuItem As CMenuItem
  Private moContextMenu As ContextMenu
  Private mnTabIndex As Integer

  Public ReadOnly Property Menu() As CMenuItem
    Get
      Return moMenuItem
    End Get
  End Property

  ''' <summary>
  ''' Handlers are added recursively, so a click on an item at any depth raises this class's Click
  ''' event.
  ''' </summary>
  Public Sub Initialize(ByVal oMenu As CMenuItem)
    moMenuItem = oMenu

    Dim oItems(oMenu.Menu.MenuItems.Count - 1) As MenuItem
    oMenu.Menu.MenuItems.CopyTo(oItems, 0)

    moContextMenu = New ContextMenu(oItems)
    AddItemClickHandlers(moMenuItem)

  End Sub

  Public Sub Show(ByVal hWnd As IntPtr, ByVal nX As Integer, ByVal nY As Integer, ByVal nTabIndex As Integer)

    SetParent(moDummyCtl.Handle, hWnd)
    moDummyCtl.Size = New Drawing.Size(0, 0)
    moDummyCtl.Location = New Drawing.Point(nX, nY)

    moContextMenu.Show(moDummyCtl, New Drawing.Point(0, 0))

    mnTabIndex = nTabIndex
  End Sub

  ''' <summary>
  ''' This overload does not update mnTabIndex, so clicks report the value from the last
  ''' handle-based Show, or 0.
  ''' </summary>
  Public Sub Show(ByVal oCtl As System.Windows.Forms.Control, ByVal nX As Integer, ByVal nY As Integer)
    moContextMenu.Show(oCtl, New Drawing.Point(nX, nY))

  End Sub

  Private Sub AddItemClickHandlers(ByVal oMenu As CMenuItem)

    AddHandler oMenu.Click, AddressOf Menu_Click

    For Each oSubMenu As CMenuItem In oMenu.Items.Values
      AddItemClickHandlers(oSubMenu)
    Next

  End Sub

  ''' <summary>
  ''' Also disposes the CMenuItem passed to Initialize, so this object owns that tree.
  ''' </summary>
  Public Sub Dispose() Implements System.IDisposable.Dispose
    If Not moContextMenu Is Nothing Then
      moContextMenu.Dispose()
      moContextMenu = Nothing
    End If
    If Not moMenuItem Is Nothing Then
      moMenuItem.Dispose()
      moMenuItem = Nothing
    End If
    If Not moDummyCtl Is Nothing Then
      moDummyCtl.Dispose()
      moDummyCtl = Nothing
    End If
  End Sub

  Private Sub Menu_Click(ByVal sParentId As String, ByVal sId As String)
    RaiseEvent Click(sParentId, sId, mnTabIndex)
  End Sub

End Class
