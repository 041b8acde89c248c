' A user control that loads index and stock symbols into a list view and lets the user pick them
' by folder, by typed prefix, by double-click or by drag. Initialize must be called first: it
' fills two item arrays from goDBCD, and selecting the first combo entry makes
' cboSearchFolder_SelectedIndexChanged fill lvSymbols from those arrays. Typing waits for the text
' to settle, then selects the first symbol with the typed prefix, or the nearest one before it, in
' the current list order. The picked rows are read back through SelectedItems.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports CallaRo
Imports VeltaDor
Imports System.Runtime.InteropServices
Imports System.Collections

Public Class ctlNSSymbolLookup
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Positions of the entries added to cboSearchFolder in LoadSymbolArrays; the order of those
    ''' Add calls must match these values.
    ''' </summary>
    Private Const mnALLSYMBOLS As Integer = 0
    Private Const mnSTOCKSYMBOLS As Integer = 1
    Private Const mnINDEXSYMBOLS As Integer = 2

    ''' <summary>
    ''' When True, TextChanged on the search box is ignored.
    ''' </summary>
    Dim mbSuspendSearchTextChangeEvent As Boolean
    ''' <summary>
    ''' Last string searched, so ProcessSearchRequest does nothing when the same text arrives again.
    ''' </summary>
    Dim msPreviousSearchString As String = ""


    ''' <summary>
    ''' Rows are built once per symbol type and re-added to lvSymbols on each folder change, so the
    ''' same ListViewItem objects move between the list and these arrays.
    ''' </summary>
    Dim malviAllListViewItems() As ListViewItem
    Dim malviStockListViewItems() As ListViewItem
    Dim malviIndexListViewItems() As ListViewItem
    Dim malviCurrentListViewItems() As ListViewItem

    Dim mslAllItemsArrayList As SortedList
    Dim mslStockArrayList As SortedList
    Dim mslIndexArrayList As SortedList


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region


    ''' <summary>
    ''' Copies the current selection into a new array; with nothing selected the bound is -1, giving
    ''' a zero-length array.
    ''' </summary>
    Public ReadOnly Property SelectedItems() As ListViewItem()
        Get

            Dim lviItems(lvSymbols.SelectedItems.Count - 1) As ListViewItem
            Dim nListView As Integer
            Dim lviItem As ListViewItem

            For Each lviItem In lvSymbols.SelectedItems
                lviItems(nListView) = lviItem
                nListView += 1
            Next

            Return lviItems
        End Get
    End Property

    Public Event AddSelectedSymbols(ByVal sender As System.Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Must run before the control is used, since both item arrays and the list are empty until
    ''' then.
    ''' </summary>
    Public Sub Initialize()

        LoadSymbolArrays()

        ' LoadSymbolArrays sets the combo index, which fills the list, so this copy holds the
        ' indexes and the stocks together.
        ReDim malviAllListViewItems(lvSymbols.Items.Count - 1)
        lvSymbols.Items.CopyTo(malviAllListViewItems, 0)
    End Sub

    Public Sub ResetSearch()
        txtSearchText.Text = ""
    End Sub

    Private Sub LoadSymbolArrays()
        cboSearchFolder.Items.Add("All Symbols")
        cboSearchFolder.Items.Add("All Stocks")
        cboSearchFolder.Items.Add("All Indexes")

        ' Data globals are set up here only if the host has not already created goDBCD.
        If goDBCD Is Nothing Then
            InitializeDataGlobals(False, False)
        End If

        ReDim malviIndexListViewItems(-1)
        ReDim malviStockListViewItems(-1)
        LoadSymbolArray(enuSymbolType.INDEXSYMBOL, malviIndexListViewItems, mslIndexArrayList)
        LoadSymbolArray(enuSymbolType.STOCKSYMBOL, malviStockListViewItems, mslStockArrayList)

        cboSearchFolder.SelectedIndex = 0
    End Sub

    Private Sub LoadSymbolArray(ByVal nSymbolType As enuSymbolType, _
                                ByRef alviListViewItemArray() As ListViewItem, _
                                ByRef aSearchArrayList As SortedList)

        Dim nListViewItemCount As Integer
        Dim tHistory As New TypeHistoryInfo
        Dim atHistory(-1) As TypeHistoryInfo
        Dim lviListViewItem As ListViewItem

        ' Fills atHistory with the symbols of the given type and nListViewItemCount with how many
        ' there are; the array is sized from that count.
        goDBCD.GetFilteredSymbolList("US", nSymbolType, False, 0, 0, atHistory, nListViewItemCount)

        ' A count of 0 gives a bound of -1, an empty array, so AddRange later adds nothing.
        ReDim alviListViewItemArray(nListViewItemCount - 1)

        Dim nSymbol As Integer
        If Not (atHistory Is Nothing) Then
            For Each tHistory In atHistory

                With tHistory.tSymbol
                    ' Column order is symbol, name, exchange; Text holds the symbol used by prefix
                    ' search.
                    lviListViewItem = New ListViewItem(New String() {.sSymbol, .sName, .sExchange})
                End With

                alviListViewItemArray(nSymbol) = lviListViewItem
                nSymbol += 1
            Next
        End If


        atHistory = Nothing
        tHistory = Nothing
        lviListViewItem = Nothing
    End Sub

    ''' <summary>
    ''' Walks the list in its current order, assuming it is sorted ascending as the All folder
    ''' leaves it.
    ''' </summary>
    Private Sub ProcessSearchRequest(ByVal sSearchString As String)

        If msPreviousSearchString <> sSearchString Then

            ' Empty text clears the selection and scrolls back to the first row.
            If sSearchString.Length() = 0 Then

                lvSymbols.SelectedItems.Clear()
                lvSymbols.Items(0).EnsureVisible()

            Else
                Dim nListItem As Integer
                For nListItem = 0 To lvSymbols.Items.Count - 1
                    ' The match is case-sensitive; the text was upper-cased by
                    ' WaitForStringToStopChanging.
                    If lvSymbols.Items(nListItem).Text.StartsWith(sSearchString) Then

                        lvSymbols.SelectedItems.Clear()
                        ' Scrolling to the last row first makes the following EnsureVisible scroll
                        ' upward, leaving the match near the top of the view.
                        lvSymbols.Items(lvSymbols.Items.Count - 1).EnsureVisible()

                        lvSymbols.Items(nListItem).Selected = True
                        lvSymbols.Items(nListItem).EnsureVisible()
                        Exit For

                    ElseIf lvSymbols.Items(nListItem).Text > sSearchString Then

                        ' The scan has passed where the text would sort, so the item before it is
                        ' picked: with AA, AB, B and search AC, the loop stops at B (index 2) and
                        ' selects AB (index 1); Math.Max keeps index 0 when the first item already
                        ' sorts after.
                        lvSymbols.SelectedItems.Clear()
                        lvSymbols.Items(lvSymbols.Items.Count - 1).EnsureVisible()

                        lvSymbols.Items(Math.Max(nListItem - 1, 0)).Selected = True
                        lvSymbols.Items(Math.Max(nListItem - 1, 0)).EnsureVisible()

                        Exit For

                    End If
                Next
            End If

            ' Recorded even when nothing matched, so retyping the same text does not rescan.
            msPreviousSearchString = sSearchString
        End If

    End Sub

    Private Sub PerformExclusionSearch(ByVal sSearchString As String)

        lvSymbols.BeginUpdate()

        Dim nStartOfMidList As Integer
        Dim nStartOfBottomList As Integer
        Dim nBottomList As Integer

        Dim lviItem As ListViewItem
        For Each lviItem In lvSymbols.Items

            If lviItem.Text.StartsWith(sSearchString) Then

                lviItem.Remove()
                lvSymbols.Items.Insert(nStartOfMidList, lviItem)
                nStartOfMidList += 1

            ElseIf lviItem.SubItems(1).Text.StartsWith(sSearchString) Then

                lviItem.Remove()
                lvSymbols.Items.Insert(nStartOfMidList + nStartOfBottomList, lviItem)
                nStartOfBottomList += 1

            ElseIf lviItem.SubItems(1).Text.IndexOf(sSearchString) > 0 Then
                lviItem.Remove()
                lvSymbols.Items.Insert(nStartOfMidList + nStartOfBottomList + nBottomList, lviItem)
                nBottomList += 1

            Else
                lviItem.Remove()


            End If

        Next
        lvSymbols.EndUpdate()

    End Sub

    ''' <summary>
    ''' Debounces typing: every 5 ms it pumps messages so keystrokes arrive, and returns only after
    ''' 50 ticks (about 250 ms) with no change, or at once when the text is empty.
    ''' </summary>
    Private Sub WaitForStringToStopChanging(ByRef sSearchString As String, ByVal txtTargetTextBox As TextBox)
        Dim nPauseCount As Integer

        While nPauseCount < 50

            System.Threading.Thread.Sleep(5)
            Application.DoEvents()

            ' Any change, including case, resets the counter and takes the upper-cased text.
            If sSearchString <> (txtTargetTextBox.Text.ToUpper) Then
                sSearchString = txtTargetTextBox.Text.ToUpper

                nPauseCount = 0

            Else

                nPauseCount += 1

            End If

            If sSearchString.Length = 0 Then
                Exit While
            End If

        End While
    End Sub

    Private Sub RefreshItemListWithAllItems()

        lvSymbols.Items.Clear()
        lvSymbols.Items.AddRange(malviIndexListViewItems)
        lvSymbols.Items.AddRange(malviStockListViewItems)
        lvSymbols.Sorting = SortOrder.Ascending
        lvSymbols.Sort()
        lvSymbols.Sorting = SortOrder.None

    End Sub

    Private Sub txtSearchText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearchText.TextChanged
        If mbSuspendSearchTextChangeEvent = True Then Exit Sub

        ' Text is a property passed ByRef, so the upper-cased string is copied back into the box
        ' when the call returns.
        WaitForStringToStopChanging(txtSearchText.Text, txtSearchText)

        lvSymbols.BeginUpdate()

        ProcessSearchRequest(txtSearchText.Text)

        ' Puts the caret at the end, since the text may have been rewritten.
        txtSearchText.SelectionStart = txtSearchText.Text.Length
        lvSymbols.EndUpdate()
    End Sub

    Private Sub lvSymbols_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lvSymbols.ItemDrag
        ' The drag payload is only this fixed string, not the items; the rows are in
        ' SelectedItems.
        DoDragDrop("NSSymbolLookupItems", DragDropEffects.Move)
    End Sub

    Private Sub lvSymbols_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvSymbols.DoubleClick
        ' Handlers get empty EventArgs and read the rows through SelectedItems.
        RaiseEvent AddSelectedSymbols(Me, New EventArgs)
    End Sub

    Private Sub cboSearchFolder_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSearchFolder.SelectedIndexChanged
        lvSymbols.BeginUpdate()

        lvSymbols.Items.Clear()

        Select Case cboSearchFolder.SelectedIndex
            Case mnALLSYMBOLS
                lvSymbols.Items.AddRange(malviIndexListViewItems)
                lvSymbols.Items.AddRange(malviStockListViewItems)
                ' Sorting is switched back to None after one sort so later adds are not re-sorted
                ' automatically.
                lvSymbols.Sorting = SortOrder.Ascending
                lvSymbols.Sort()
                lvSymbols.Sorting = SortOrder.None

            Case mnSTOCKSYMBOLS
                lvSymbols.Items.AddRange(malviStockListViewItems)

            Case mnINDEXSYMBOLS
                lvSymbols.Items.AddRange(malviIndexListViewItems)

        End Select

        lvSymbols.EndUpdate()
    End Sub
End Class
