Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

Public Class ctlNSTreeview

    ''' <summary>
    ''' The event is raised after every toggle attempt on a symbol list node, even when its state
    ''' did not change, for example when the node is locked.
    ''' </summary>
    Public Event CheckBoxStateChange(ByVal oTreeNode As CNSTreeNodeSymbolList)

    'Property delegates
    Public ReadOnly Property TreeView() As System.Windows.Forms.TreeView
        Get
            Return tvTreeView
        End Get
    End Property
    Public ReadOnly Property Nodes() As TreeNodeCollection
        Get
            Return tvTreeView.Nodes
        End Get
    End Property
    Public ReadOnly Property SelectedNode() As TreeNode
        Get
            Return tvTreeView.SelectedNode
        End Get
    End Property

    Private mbTriStateEnabled As Boolean = False
    Public Property TriStateEnabled() As Boolean
        Get
            Return mbTriStateEnabled
        End Get
        Set(ByVal Value As Boolean)
            mbTriStateEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' While this is set, expand and collapse skip their scroll and count work, for example during
    ''' bulk loading.
    ''' </summary>
    Private mbLoadingTreeview As Boolean = False
    Public Property LoadingTreeview() As Boolean
        Get
            Return mbLoadingTreeview
        End Get
        Set(ByVal Value As Boolean)
            mbLoadingTreeview = Value
        End Set
    End Property

    Private mimlStateImageList As ImageList

    Private moNewSelectedNode As TreeNode

    ''' <summary>
    ''' This holds the last height seen, so a resize can tell growth from shrinking.
    ''' </summary>
    Private mnFormHeight As Integer

    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub


#Region " TreeView API's "
    Private Const TV_FIRST As Int32 = &H1100
    Private Const TVM_SETIMAGELIST As Int32 = (TV_FIRST + 9)
    Private Const TVM_GETITEM As Int32 = (TV_FIRST + 12)
    Private Const TVM_SETITEM As Int32 = (TV_FIRST + 13)
    Private Const TVM_HITTEST As Int32 = (TV_FIRST + 17)

    ''' <summary>
    ''' These overloads let the same message marshal a TVITEM or a TVHITTESTINFO by reference. The
    ''' field order in those structures must match the native layout.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As System.IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As IntPtr) As Int32
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As System.IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByRef lParam As TVITEM) As Int32
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As System.IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByRef lParam As TVHITTESTINFO) As Int32
    Private Const TVSIL_STATE As Int32 = 2
    Private Const TVIF_STATE As Int32 = &H8
    Private Const TVIF_HANDLE As Int32 = &H10
    Public Const TVIS_STATEIMAGEMASK As Int32 = &HF000

    Public Const TVHT_ONITEMICON As Int32 = &H2
    Public Const TVHT_ONITEMLABEL As Int32 = &H4
    Public Const TVHT_ONITEM As Int32 = (TVHT_ONITEMICON Or TVHT_ONITEMLABEL)
    Public Const TVHT_TOLEFT As Int32 = &H80
    Public Const TVHT_ONITEMSTATEICON As Int32 = &H40

    Private Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    Private Structure TVHITTESTINFO
        Dim pt As POINTAPI
        Dim flags As Int32
        Dim hItem As IntPtr
    End Structure

    Private Structure TVITEM
        Dim mask As Int32
        Dim hItem As IntPtr
        Dim state As Int32
        Dim stateMask As Int32
        Dim pszText As Int32
        Dim cchTextMax As Int32
        Dim iImage As Int32
        Dim iSelectedImage As Int32
        Dim cChildren As Int32
        Dim lParam As Int32
    End Structure
#End Region

#Region " State Image Constants "
    'Create some named constants to identify the state images on our image list.
    Private Const mnCHECKBOX_NONE As Integer = 0
    ''' <summary>
    ''' These values are indexes into imlStateImageList, so the image order in that list must follow
    ''' them.
    ''' </summary>
    Private Const mnCHECKBOX_UNCHECKED As Integer = 1
    Private Const mnCHECKBOX_CHECKED As Integer = 2
    Private Const mnCHECKBOX_MIXED As Integer = 3
    Private Const mnCHECKBOX_FORCECHECKED As Integer = 4
    Private Const mnCHECKBOX_LOCKED As Integer = 5
#End Region

#Region " Paint functions "
    Private Function NodeSpacesOnScreen() As Integer
        ' CInt rounds to the nearest even integer on a tie. The designer's 360-pixel outline with
        ' 16-pixel rows gives 22.5, which becomes 22.
        Return CInt(Me.pnlControlOutline.Height / tvTreeView.ItemHeight)
    End Function
    Private Function TopVisibleNodeIndex() As Integer
        'Returns the zero-based index of the top visible node.
        'Returns 0 if there is not vertical scrollbar.
        Return Math.Max(CInt(tvTreeView.Top / tvTreeView.ItemHeight) * -1, 0)
    End Function

    Private Function BottomVisibleNodeIndex() As Integer
        Return NodeSpacesOnScreen() + TopVisibleNodeIndex() - 2
    End Function

    ''' <summary>
    ''' Only nodes after TopNode are counted, so TopNode plus four more visible nodes returns 4. An
    ''' empty tree returns 0.
    ''' </summary>
    Private Function VisibleNodeCount() As Integer
        Dim oTreeNode As TreeNode
        Dim nVisibleNodeCount As Integer = 0

        If tvTreeView.TopNode Is Nothing Then
            Return 0
        Else
            oTreeNode = tvTreeView.TopNode
            While oTreeNode.NextVisibleNode IsNot Nothing
                nVisibleNodeCount = nVisibleNodeCount + 1
                oTreeNode = oTreeNode.NextVisibleNode
            End While
        End If
        Return nVisibleNodeCount
    End Function

    Friend Sub UnCheckAllNodes()
        RecursiveUnCheckNodes(Me.Nodes)
        RefreshSymbolCount(False)
    End Sub
    Private Sub RecursiveUnCheckNodes(ByVal oNodes As TreeNodeCollection)
        'Recursively cycles thru all of the treeview valid nodes
        'unchecking the checked nodes
        Dim ooNodes As TreeNodeCollection
        Dim oTreeNode As TreeNode
        Dim oToggleNodeBase As CNSTreeNodeSymbolList

        For Each oTreeNode In oNodes
            ooNodes = oTreeNode.Nodes
            'Here is the recursive call
            RecursiveUnCheckNodes(ooNodes)
            If TypeOf oTreeNode Is CNSTreeNodeSymbolList Then
                'TreeNode States
                oToggleNodeBase = CType(oTreeNode, CNSTreeNodeSymbolList)
                ' Only checked symbol list nodes are reset. Children are handled before their
                ' parent, and mixed, forced and locked states are kept.
                If oToggleNodeBase.CheckBoxState = enuCheckBoxState.enuChecked Then
                    oToggleNodeBase.CheckBoxState = enuCheckBoxState.enuUnchecked
                    SetTreeNodeState(oToggleNodeBase, mnCHECKBOX_UNCHECKED)
                End If
            End If
        Next
    End Sub
#End Region

#Region " Treeview Creation and Maintenance "
    Public Sub Initialize()
        ' Reading the tree's Handle here creates the native window, so the state image list can be
        ' attached before anything is drawn.
        InitializeTreeview(imlStateImageList)
        'Set the height of the treeview here - the control will be a fixed parameters.
        Me.AdjustScrollbar()
    End Sub

    Private Sub InitializeTreeview(ByVal imlStateImageList As ImageList)
        'Initialize the treeview by setting the image list it will use.
        SendMessage(tvTreeView.Handle, TVM_SETIMAGELIST, TVSIL_STATE, imlStateImageList.Handle)

    End Sub

    Private Sub ToggleTreeNodeState(ByVal oTreeNode As CNSTreeNodeBase)
        Select Case oTreeNode.CheckBoxState
            Case enuCheckBoxState.enuUnchecked
                oTreeNode.CheckBoxState = enuCheckBoxState.enuChecked
                SetTreeNodeState(oTreeNode, mnCHECKBOX_CHECKED)
            Case enuCheckBoxState.enuChecked
                oTreeNode.CheckBoxState = enuCheckBoxState.enuUnchecked
                SetTreeNodeState(oTreeNode, mnCHECKBOX_UNCHECKED)
            ' Mixed, forced, locked and unmarked nodes ignore clicks and the space bar.
            Case enuCheckBoxState.enuNone
            Case enuCheckBoxState.enuMixed
            Case enuCheckBoxState.enuForceChecked
            Case enuCheckBoxState.enuLocked
        End Select

        If TypeOf oTreeNode Is CNSTreeNodeSymbolList Then
            RaiseEvent CheckBoxStateChange(CType(oTreeNode, CNSTreeNodeSymbolList))
        End If
    End Sub

    Public Sub RemoveSelectedNode()
        'Deletes the currently selected node.
        tvTreeView.SelectedNode.Remove()
        RefreshSymbolCount(True)
    End Sub
#End Region

    Friend Sub SetTreeNodeState(ByVal oTreeNode As TreeNode, ByVal nImageIndex As Integer)
        'Change the node to the passed in state.  Passed in value must be a constant that relates
        'to the images index of the image list.  This is how you can make custom images show the state.
        Dim poTVITEM As New TVITEM

        If Not oTreeNode Is Nothing Then
            poTVITEM.mask = TVIF_HANDLE Or TVIF_STATE
            poTVITEM.hItem = oTreeNode.Handle
            poTVITEM.stateMask = TVIS_STATEIMAGEMASK
            ' The state image index lives in bits 12 to 15 of the item state, so multiplying by
            ' 4096 shifts it left 12 bits. For example, mnCHECKBOX_CHECKED (2) becomes &H2000,
            ' which stays inside TVIS_STATEIMAGEMASK (&HF000). Only indexes 0 to 15 fit.
            poTVITEM.state = nImageIndex * 4096
            SendMessage(tvTreeView.Handle, TVM_SETITEM, 0, poTVITEM)
        End If
    End Sub

    Public Function GetTreeNodeHitAtCheckBoxByScreenPosition(ByVal nXScreenPos As Integer, ByVal nYScreenPos As Integer) As TreeNode
        Dim pointScreen As Point

        ' Hit testing uses the tree's own client coordinates, so screen points are converted
        ' first.
        pointScreen = tvTreeView.PointToClient(New Point(nXScreenPos, nYScreenPos))
        Return GetTreeNodeHitAtCheckBoxByClientPosition(pointScreen.X, pointScreen.Y)
    End Function
    Public Function GetTreeNodeHitAtCheckBoxByClientPosition(ByVal nXClientPos As Integer, ByVal nYClientPos As Integer) As TreeNode
        Dim poTVHITTESTINFO As New TVHITTESTINFO
        Dim lParam As IntPtr
        Dim hItemPtr As Integer

        poTVHITTESTINFO.pt.x = nXClientPos
        poTVHITTESTINFO.pt.y = nYClientPos
        hItemPtr = SendMessage(tvTreeView.Handle, TVM_HITTEST, 0, poTVHITTESTINFO)
        ' Only a hit on the state icon counts as a check box click.
        If hItemPtr <> 0 AndAlso Convert.ToBoolean(poTVHITTESTINFO.flags And TVHT_ONITEMSTATEICON) Then
            lParam = New IntPtr(hItemPtr)
            Return System.Windows.Forms.TreeNode.FromHandle(tvTreeView, lParam)
        End If
        Return Nothing
    End Function
    Public Function GetTreeNodeHitAtItemTextByClientPosition(ByVal nXClientPos As Integer, ByVal nYClientPos As Integer) As TreeNode
        Dim poTVHITTESTINFO As New TVHITTESTINFO
        Dim lParam As IntPtr
        Dim hItemPtr As Integer

        poTVHITTESTINFO.pt.x = nXClientPos
        poTVHITTESTINFO.pt.y = nYClientPos
        hItemPtr = SendMessage(tvTreeView.Handle, TVM_HITTEST, 0, poTVHITTESTINFO)
        If Not hItemPtr = 0 AndAlso CBool(poTVHITTESTINFO.flags And TVHT_ONITEM) Then
            lParam = New IntPtr(hItemPtr)
            Return System.Windows.Forms.TreeNode.FromHandle(tvTreeView, lParam)
        End If
        Return Nothing
    End Function
#Region " Scroll Bar and Symbol Count Bar Maintenance "
    Private Sub AdjustScrollbar()
        ' The bar is hidden only when six or more empty rows would remain on screen.
        If VisibleNodeCount() + 6 < NodeSpacesOnScreen() Then
            TurnOffScrollBar()
            scrControlVScroll.Visible = False
        Else
            TurnOnScrollBar()
            scrControlVScroll.Maximum = Math.Max(VisibleNodeCount() - NodeSpacesOnScreen(), 0)
        End If
        ' The tree is never scrollable itself. It is sized to hold every node and is scrolled by
        ' moving its Top within pnlControlOutline. For example, 40 nodes of 16 pixels give 640
        ' pixels, and the height is never less than the outline panel. The count panel matches
        ' this height so its labels line up with the rows.
        tvTreeView.Height = Math.Max(tvTreeView.GetNodeCount(True) * tvTreeView.ItemHeight, Me.pnlControlOutline.Height)
        pnlSymbolCountLabels.Height = tvTreeView.Height
        ' This replaces the Maximum set above. It keeps six spare units and never drops below 3.
        scrControlVScroll.Maximum = Math.Max(VisibleNodeCount() - NodeSpacesOnScreen() + 6, 3)
        ' Value is clamped because setting a ScrollBar Value above Maximum throws
        ' ArgumentOutOfRangeException.
        scrControlVScroll.Value = Math.Min(TopVisibleNodeIndex(), scrControlVScroll.Maximum)
    End Sub
    ''' <summary>
    ''' This is a VB Collection, so it is 1-based. Label k sits at Top (k - 1) * ItemHeight.
    ''' </summary>
    Private mcolSymbolCountLabels As New Collection

    Private Sub AddSymbolCountLabel()
        Dim oLabel As New Label

        With oLabel
            .BackColor = tvTreeView.BackColor
            .Height = tvTreeView.ItemHeight
            If mcolSymbolCountLabels.Count = 0 Then
                .Top = 0
            Else
                .Top = CType(mcolSymbolCountLabels.Item(mcolSymbolCountLabels.Count), Label).Top + tvTreeView.ItemHeight
            End If
            .Left = 0
            .Width = pnlSymbolCountLabels.Width
            .TextAlign = ContentAlignment.MiddleRight
            .Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        End With
        pnlSymbolCountLabels.Controls.Add(oLabel)
        mcolSymbolCountLabels.Add(oLabel)
        AddHandler oLabel.MouseDown, AddressOf OnSymbolCountLabelMouseDown
    End Sub

    Public Sub RefreshSymbolCount(ByVal bHasFocus As Boolean)
        'Calculate and displays the symbol count visible beside the treeview.

        Dim nCurrentSymbolCountLabelCount As Integer = mcolSymbolCountLabels.Count
        Dim nVisibleSymbolLabels As Integer
        Dim nSymbolLabelIndex As Integer
        Dim oTreeNode As TreeNode
        Dim oLabel As Label

        'Determine if we need more labels for the number of visible
        'symbol counts displayed adjacent to the treeview.
        nVisibleSymbolLabels = tvTreeView.VisibleCount
        ' The loop bounds are inclusive. With no labels and a VisibleCount of 22, it adds 23
        ' labels. Nothing is added when labels already outnumber visible rows.
        For nSymbolLabelIndex = nCurrentSymbolCountLabelCount To nVisibleSymbolLabels
            AddSymbolCountLabel()
        Next nSymbolLabelIndex

        'Initialize to the first visible label which is the second (index 1) overall
        nSymbolLabelIndex = 1
        'Start with the top treenode on display
        oTreeNode = tvTreeView.TopNode
        ' Label 1 sits beside the top node and is always left blank. Label k shows the (k - 1)th
        ' node after TopNode. The loop below is skipped when TopNode is Nothing.
        CType(mcolSymbolCountLabels.Item(nSymbolLabelIndex), Label).Text = ""
        'It is the symbol count label array location is 1 less than the node index #
        'because the first node is at index 0 but the first symbol count label is at index 1.
        While oTreeNode IsNot Nothing AndAlso Not oTreeNode.NextVisibleNode Is Nothing
            nSymbolLabelIndex = nSymbolLabelIndex + 1
            oTreeNode = oTreeNode.NextVisibleNode

            'Error check - make sure our symbol count labels are enough to handle the
            'treenodes and their sub-treenodes that are setting up the symbol count display.
            If nSymbolLabelIndex > mcolSymbolCountLabels.Count Then
                AddSymbolCountLabel()
            End If

            'Here is where we establish the name of the current label - so we can
            'access it directly.  The label is NOT in an array - rather each of the
            'labels needs to be set up explicitly here.
            oLabel = CType(mcolSymbolCountLabels.Item(nSymbolLabelIndex), Label)

            'Load text
            If TypeOf oTreeNode Is CNSTreeNodeSymbolList Then
                'Note: This code is possibly called too many times per data load.
                oLabel.Text = String.Format("{0:n}", CType(oTreeNode, CNSTreeNodeSymbolList).SymbolList.CountText)
            ElseIf TypeOf oTreeNode Is CNSTreeNodeFolder Then
                oLabel.Text = ""
            End If
            oLabel = Nothing
            'Note:  Implementation for Folder treenode types has no symbol counts.
        End While
        ' Labels past the last visible node are cleared, for example after a collapse or a
        ' removal.
        While nSymbolLabelIndex < mcolSymbolCountLabels.Count
            'This select if for if we deleted some treenodes so their symbol
            ' counts anyway if there were no drops of nodes.
            nSymbolLabelIndex = nSymbolLabelIndex + 1
            CType(mcolSymbolCountLabels.Item(nSymbolLabelIndex), Label).Text = ""
        End While
        RefreshSelectedSymbolCount(bHasFocus, False)

        'Always perform this check when refreshing the symbol count so we know
        'whether or not we need to show a scroll bar.
        AdjustScrollbar()
    End Sub
    Public Sub RefreshSelectedSymbolCount(ByVal bHasFocus As Boolean, ByVal bEnsureSelectedVisible As Boolean)

        'Assign the highlight colors to the count label of the selected node if the treeview
        'control has focus, and the control colors if it doesn't.
        'In addition, ensures that the currently selected node is visible.

        bHasFocus = tvTreeView.Focused()
        Dim nSymbolLabelIndex As Integer
        Dim oTreeNode As TreeNode
        Dim nSelectedSymbolIndex As Integer
        Dim oLabel As Label

        'Start with the top treenode on display
        oTreeNode = tvTreeView.TopNode
        ' The node n places after TopNode uses label n + 1, the same pairing RefreshSymbolCount
        ' uses.
        While oTreeNode IsNot Nothing AndAlso Not oTreeNode.NextVisibleNode Is Nothing
            nSymbolLabelIndex = nSymbolLabelIndex + 1
            oTreeNode = oTreeNode.NextVisibleNode

            'Only set the label if it exists
            If nSymbolLabelIndex + 1 <= mcolSymbolCountLabels.Count Then
                oLabel = CType(mcolSymbolCountLabels.Item(nSymbolLabelIndex + 1), Label)
                ' moNewSelectedNode is set in BeforeSelect, before SelectedNode changes, so the
                ' highlight follows the node that is about to be selected.
                If tvTreeView.SelectedNode IsNot Nothing AndAlso oTreeNode Is moNewSelectedNode Then
                    ' Blank labels, such as those beside folders, receive no highlight colours.
                    If oLabel.Text.Length > 0 Then
                        If TypeOf oTreeNode Is CNSTreeNodeSymbolList Then
                            oLabel.Text = String.Format("{0:n}", CType(oTreeNode, CNSTreeNodeSymbolList).SymbolList.CountText)
                        Else
                            'Don't replace the text.
                        End If
                        oLabel.BackColor = Color.FromKnownColor(CType(IIf(bHasFocus, System.Drawing.KnownColor.Highlight, System.Drawing.KnownColor.Control), System.Drawing.KnownColor))
                        oLabel.ForeColor = Color.FromKnownColor(CType(IIf(bHasFocus, System.Drawing.KnownColor.HighlightText, System.Drawing.KnownColor.WindowText), System.Drawing.KnownColor))
                    End If
                    ' This is an offset from TopNode. It stays 0 when no row matches the selected
                    ' node.
                    nSelectedSymbolIndex = nSymbolLabelIndex
                Else
                    oLabel.BackColor = tvTreeView.BackColor
                    oLabel.ForeColor = tvTreeView.ForeColor
                End If
                oLabel = Nothing
            End If
            'Note:  Implementation for Folder treenode types has no symbol counts.
        End While
        nSymbolLabelIndex = nSymbolLabelIndex + 1
        While nSymbolLabelIndex < mcolSymbolCountLabels.Count
            nSymbolLabelIndex = nSymbolLabelIndex + 1
                CType(mcolSymbolCountLabels.Item(nSymbolLabelIndex), Label).BackColor = tvTreeView.BackColor
                CType(mcolSymbolCountLabels.Item(nSymbolLabelIndex), Label).ForeColor = tvTreeView.ForeColor
        End While
        If bEnsureSelectedVisible Then
            EnsureSelectedNodeVisible(nSelectedSymbolIndex)
        End If
        Me.Refresh()
    End Sub

    Friend Sub EnsureSelectedNodeVisible(ByVal nSelectedNodeIndex As Integer)
        'Ensures that the selected node is visible.
        Dim nNumberOfNodesToScroll As Integer = 0
        Dim nTopVisibleNodeIndex As Integer = TopVisibleNodeIndex()
        Dim nBottomVisibleNodeIndex As Integer = BottomVisibleNodeIndex()
        Dim bNodeIsCurrentlyVisible As Boolean = True

        If nSelectedNodeIndex >= nTopVisibleNodeIndex And nSelectedNodeIndex <= nBottomVisibleNodeIndex Then
            bNodeIsCurrentlyVisible = True
        Else
            bNodeIsCurrentlyVisible = False
        End If

        If bNodeIsCurrentlyVisible <> True Then
            ' bNodeIsCurrentlyVisible is False here, so this branch runs when the node lies below
            ' the view. With bottom 20 and selected 25, the result is -5, which moves the tree up
            ' 80 pixels. A node above the view gives a positive count, which moves the tree down.
            If bNodeIsCurrentlyVisible <> (nSelectedNodeIndex > nBottomVisibleNodeIndex) Then
                nNumberOfNodesToScroll = nBottomVisibleNodeIndex - nSelectedNodeIndex
            ElseIf bNodeIsCurrentlyVisible <> (nSelectedNodeIndex < nTopVisibleNodeIndex) Then
                nNumberOfNodesToScroll = nTopVisibleNodeIndex - nSelectedNodeIndex
            End If
        End If

        If nNumberOfNodesToScroll <> 0 Then
            tvTreeView.Top += nNumberOfNodesToScroll * tvTreeView.ItemHeight
            ' The count panel must always share the tree's Top, or the counts drift away from
            ' their rows.
            pnlSymbolCountLabels.Top = tvTreeView.Top
            AdjustScrollbar()
        End If
    End Sub
#End Region

#Region " Treeview Event Handlers "
    Private Sub tvTreeView_BeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvTreeView.BeforeCheck
        ' Every native check change is cancelled. Check boxes change only through
        ' ToggleTreeNodeState and SetTreeNodeState, which set the state image directly.
        e.Cancel = True
    End Sub

    Private Sub tvTreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvTreeView.MouseDown
        Dim bTreeNodeMouseDownValid As Boolean
        Dim oTreeNode As TreeNode

        If e.Button = Windows.Forms.MouseButtons.Left Then
            'Determine if the user clicked directly at a treenode checkbox.  If so,
            'toggle its checked / indeterminate state.
            oTreeNode = GetTreeNodeHitAtCheckBoxByClientPosition(e.X, e.Y)
            If Not oTreeNode Is Nothing Then
                ToggleTreeNodeState(CType(oTreeNode, CNSTreeNodeBase))
                ' A check box click selects the node only when its Checked property is True.
                bTreeNodeMouseDownValid = oTreeNode.Checked
            Else
                'Determine if the user clicked on the selected node.  If so,
                'create a reference to it.
                oTreeNode = GetTreeNodeHitAtItemTextByClientPosition(e.X, e.Y)
                bTreeNodeMouseDownValid = True
            End If

            If bTreeNodeMouseDownValid AndAlso oTreeNode IsNot Nothing Then
                moNewSelectedNode = oTreeNode
                If oTreeNode IsNot Nothing Then
                    tvTreeView.SelectedNode = oTreeNode
                End If
            End If
        End If
    End Sub

    Private Sub tvTreeView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvTreeView.KeyUp
        'Let them toggle the three-state check box by using the space
        'bar, the same as regular checkboxes.
        If e.KeyCode = Keys.Space And CBool(TypeOf tvTreeView.SelectedNode Is CNSTreeNodeSymbolList) Then
            If tvTreeView.SelectedNode IsNot Nothing Then ToggleTreeNodeState(CType(tvTreeView.SelectedNode, CNSTreeNodeBase))
        End If
    End Sub

    Private Sub tvTreeView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvTreeView.BeforeExpand
        ' A click on a check box must not also expand or collapse the node.
        If Not GetTreeNodeHitAtCheckBoxByScreenPosition(MousePosition.X, MousePosition.Y) Is Nothing Then
            e.Cancel = True
        End If
    End Sub

    Private Sub tvTreeView_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvTreeView.BeforeCollapse
        If Not GetTreeNodeHitAtCheckBoxByScreenPosition(MousePosition.X, MousePosition.Y) Is Nothing Then
            e.Cancel = True
        End If
    End Sub

    Private Sub tvTreeView_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvTreeView.AfterCollapse
        If Not LoadingTreeview Then
            ' After a collapse the scrolled tree may leave blank rows, so it is moved down before
            ' the bar is resized.
            MoveTreeDown()
            AdjustScrollbar()
            RefreshSymbolCount(True)
        End If
    End Sub

    Private Sub tvTreeView_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvTreeView.AfterExpand
        If Not LoadingTreeview Then
            AdjustScrollbar()
            RefreshSymbolCount(False)
        End If
    End Sub

    Private Sub tvTreeView_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvTreeView.BeforeSelect
        'In order to refresh the symbol counts correctly, we need to
        'keep track of the active treenode immediately before it's about
        'to change to the new treenode.
        moNewSelectedNode = e.Node
        RefreshSelectedSymbolCount(True, True)
    End Sub

    Private Sub tvTreeView_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvTreeView.GotFocus
        RefreshSelectedSymbolCount(True, False)
    End Sub

    Private Sub tvTreeView_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvTreeView.LostFocus
        RefreshSelectedSymbolCount(False, False)
    End Sub

    Private Sub scrControlVScroll_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles scrControlVScroll.Scroll
        'Fires whenever the user clicks on the scroll bar, either to move
        'it or to scroll up / down.
        Dim nDifference As Integer
        Dim oVScrollBar As VScrollBar

        'Note: This sub is not fired when a program sets the .Value property.
        'For example, it is not fired in ScrollTreeview.
        oVScrollBar = CType(sender, VScrollBar)
        ' Snapping to 0 at the top removes any offset built up from earlier relative moves.
        If e.NewValue = 0 Then
            tvTreeView.Top = 0
        Else
            ' During the Scroll event the bar's Value still holds the old position. Going from 3
            ' to 5 with 16-pixel rows gives (3 - 5) * 16 = -32, so the tree moves up two rows.
            nDifference = (oVScrollBar.Value - e.NewValue) * tvTreeView.ItemHeight
            tvTreeView.Top += nDifference
        End If
        pnlSymbolCountLabels.Top = tvTreeView.Top
    End Sub
    Private Sub ScrollTreeview(ByVal nNumberUnits As Integer)
        'Move the treeview up or down and adjust the scroll bar.

        Dim nTryValue As Integer

        Try
            'Throws an invalid argument exception if you click in
            'strange places with the cursor.
            If scrControlVScroll.Visible Then
                ' The move is clamped to the range 0 to Maximum. With Value 2 and a move of -3,
                ' the move becomes -2, Value becomes 0, and Top grows by 32 pixels.
                nTryValue = nNumberUnits + scrControlVScroll.Value
                If nTryValue <= 0 Then
                    nNumberUnits = 0 - scrControlVScroll.Value
                    scrControlVScroll.Value = 0
                ElseIf nTryValue >= scrControlVScroll.Maximum Then
                    nNumberUnits = scrControlVScroll.Maximum - scrControlVScroll.Value
                    scrControlVScroll.Value = scrControlVScroll.Maximum
                Else
                    scrControlVScroll.Value += nNumberUnits
                End If
                ' The tree moves opposite to the bar: a positive unit count shifts the tree up.
                tvTreeView.Top += (0 - nNumberUnits) * tvTreeView.ItemHeight
                pnlSymbolCountLabels.Top = tvTreeView.Top
            End If
        Catch
            'Nothing done here.
        End Try
    End Sub

    Private Sub OnSymbolCountLabelMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim oLabel As Label
        Dim nLoopCounter As Integer
        Dim nLabelIndex As Integer
        Dim nCurrentLabelIndex As Integer
        Dim oTreeNodeCurrent As TreeNode

        oLabel = CType(sender, Label)

        'Transfer focus to the treeview in the mouse event to highlight
        tvTreeView.Focus()

        'Select a different node if a node has been clicked on
        If oLabel.Top > 0 Then
            ' A label Top of 48 with 16-pixel rows selects the third node after TopNode. The label
            ' at Top 0 selects TopNode itself.
            nCurrentLabelIndex = CInt(Fix(oLabel.Top / tvTreeView.ItemHeight))
            oTreeNodeCurrent = tvTreeView.TopNode
            While Not oTreeNodeCurrent.NextVisibleNode Is Nothing
                nLoopCounter = nLoopCounter + 1
                oTreeNodeCurrent = oTreeNodeCurrent.NextVisibleNode
                If nLoopCounter = nCurrentLabelIndex Then
                    tvTreeView.SelectedNode = oTreeNodeCurrent
                    Exit Sub
                End If
            End While
        Else
            tvTreeView.SelectedNode = tvTreeView.TopNode
        End If
    End Sub

    Private Sub tvTreeView_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvTreeView.MouseWheel
        Dim nNumberOfNodesToScroll As Integer

        'The reason for the call to SystemInformation.MouseWheelScrollLines
        'is that it allows the control to respect the scroll wheel settings
        'on the mouse.  The average default value is probably 3, but many
        'wheel mice ship with the value set differently.  Setting this value
        'to 1 is not a good idea, because the treeview scrolls too slowly.
        'On the other hand, setting it to many lines causes it to scroll
        'too quickly: plus, you skip a good number of nodes - a definite
        'no-no as a user, you could usually rather see every treenode.
        nNumberOfNodesToScroll = -CInt(e.Delta * SystemInformation.MouseWheelScrollLines / 120)
        If nNumberOfNodesToScroll <> 0 Then ScrollTreeview(nNumberOfNodesToScroll)
    End Sub

    Private Sub ctlNSTreeview_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'Use the mnFormHeight variable to track changes in the form height, since that is the
        'ultimate reason why this control will resize.
        If mnFormHeight < Me.Height Then
            MoveTreeDown()
        End If
        mnFormHeight = Me.Height
        AdjustScrollbar()
    End Sub
#End Region

    Public Sub ResetTreeview()
        'Sets the treeview back to the top - this happens whenever the
        'user clicks on a different sheet tab.
        tvTreeView.Top = 0
        pnlSymbolCountLabels.Top = 0
        AdjustScrollbar()
    End Sub

    Private Sub TurnOffScrollBar()
        If scrControlVScroll.Visible Then
            scrControlVScroll.Visible = False
            ' The count panel takes over the width the hidden bar frees.
            pnlSymbolCountLabels.Width += scrControlVScroll.Width
        End If
    End Sub
    Private Sub TurnOnScrollBar()
        If Not scrControlVScroll.Visible Then
            scrControlVScroll.Visible = True
            pnlSymbolCountLabels.Width -= scrControlVScroll.Width
        End If
    End Sub
    Private Sub MoveTreeDown()
        'Some controls will operate in simple mode, but the dynamics of the
        'tree may may be such that all of the nodes are not filled up to the
        'bottom of the control.  Since we don't want to have a "void" in the
        'treeview, we need to move the treeview down. It can only be moved down
        'AS FAR AS IT CAN GO so that all nodes are still filled the treeview.
        If TopVisibleNodeIndex() > 0 And BottomVisibleNodeIndex() > VisibleNodeCount() Then
            tvTreeView.Top += Math.Min(TopVisibleNodeIndex(), BottomVisibleNodeIndex - VisibleNodeCount()) * tvTreeView.ItemHeight
            pnlSymbolCountLabels.Top = tvTreeView.Top
        End If
    End Sub

    Private Sub pnlSymbolCountLabels_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlSymbolCountLabels.Resize
        ' Every resize pins the panel at 44 pixels. This includes the width changes made in
        ' TurnOnScrollBar and TurnOffScrollBar.
        pnlSymbolCountLabels.Width = 44
    End Sub
End Class
