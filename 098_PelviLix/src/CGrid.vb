' Keeps a grid's row selection in its own list of row indexes and copies that list into the grid's
' SelectedRows, taking the place of the grid's built-in multi-select with its own mouse, keyboard
' and drag-scroll handling. The mouse and key handlers change the list while holding a lock on its
' SyncRoot, track an anchor row (mnShiftRow) and a current row (mnLastRow), and then call
' UpdateRowSelections, which brings the grid into line and raises SelectionChanged only when
' something differed. While the left button is held past the top or bottom edge, a timer tied to
' the grid scrolls one row per tick. Shared helpers load and save column and split widths through
' CIni, check edited cell text, set a Boolean field on the data rows behind the selection, and
' copy a DataView sort onto the grid. A selection can be saved by field value and restored after
' the view is rebuilt.
Imports System.Threading
Imports CallaRo.modLocalize

#Region "cGrid"
Public Class CGrid
    ''' <summary>
    ''' Drag-scroll rate: after the first tick, the timer interval becomes 1000 / 20 = 50 ms.
    ''' </summary>
    Private mnRowsPerSecond As Integer = 20
    Private moGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    ''' <summary>
    ''' With enuMultiSelectNoModify no handlers are attached, so the grid keeps its own selection
    ''' behaviour.
    ''' </summary>
    Private mnMultiSelect As enuMultiSelect
    ''' <summary>
    ''' Kept so that MouseUp can restore AllowSort after MouseDown has turned it off.
    ''' </summary>
    Private mbAllowSort As Boolean

    ''' <summary>
    ''' The selection that counts: display row indexes of split 0. Rows can appear more than once
    ''' after overlapping Ctrl+Shift ranges. Its SyncRoot also guards the no-select column list and
    ''' scrolling into view.
    ''' </summary>
    Private mcolSelection As New ArrayList
    ''' <summary>
    ''' Field values captured by SaveSelectionsByField and matched again by
    ''' RestoreSelectionsByField.
    ''' </summary>
    Private mcolSavedValues As New ArrayList

    ''' <summary>
    ''' Anchor row that Shift ranges start from.
    ''' </summary>
    Private mnShiftRow As Integer
    ''' <summary>
    ''' Row most recently moved to; the arrow and page keys step from here.
    ''' </summary>
    Private mnLastRow As Integer
    ''' <summary>
    ''' Elapsed is raised through the grid because SynchronizingObject is set in the constructor, so
    ''' the handler can touch the grid.
    ''' </summary>
    Private WithEvents moTimer As New Timers.Timer

    ''' <summary>
    ''' True only after a MouseDown has finished updating the selection and until MouseUp; MouseMove
    ''' starts the timer only while it is set.
    ''' </summary>
    Private mbScrollEnabled As Boolean
    ''' <summary>
    ''' Set by MouseMove while the pointer is within 5 pixels of the bottom edge, and read by the
    ''' timer tick.
    ''' </summary>
    Private mbScrollDown As Boolean
    Private mbScrollUp As Boolean

    Private mbPageOneRow As Boolean

    ''' <summary>
    ''' Column indexes where a left click leaves the selection unchanged.
    ''' </summary>
    Private mcolNoSelectCols As New ArrayList

    Public Event SelectionChanged()
    Public Event KeyReleaseUp(sender As Object, e As KeyEventArgs)

    Public Sub New(ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal nMultiSelect As enuMultiSelect, ByVal bAllowSort As Boolean)

        moGrid = oGrid

        ' Elapsed would otherwise run on a thread-pool thread, while the handler scrolls and
        ' selects in the grid.
        moTimer.SynchronizingObject = oGrid
        mnMultiSelect = nMultiSelect
        mbAllowSort = bAllowSort

        oGrid.AllowSort = bAllowSort
        ' The grid's own MultiSelect is turned off so its click selection does not compete with
        ' the list kept here.
        If nMultiSelect <> enuMultiSelect.enuMultiSelectNoModify Then
            moGrid.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
            AddHandler moGrid.MouseDown, AddressOf MouseDown
            AddHandler moGrid.MouseMove, AddressOf MouseMove
            AddHandler moGrid.MouseUp, AddressOf MouseUp
            AddHandler moGrid.KeyUp, AddressOf KeyUp
        End If

    End Sub
    ''' <summary>
    ''' Applies shared appearance defaults and needs no instance.
    ''' </summary>
    Public Shared Sub InitGrid(ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)

        oGrid.ExtendRightColumn = True
        oGrid.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        oGrid.RecordSelectors = False
        oGrid.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        oGrid.AllowSort = True
        oGrid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        oGrid.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard

    End Sub

    ''' <summary>
    ''' Reads each split-0 column width from the section named after the grid plus "_Width", keyed
    ''' by column name, so the widths written by SaveGrid come back.
    ''' </summary>
    Public Shared Sub LoadGrid(oIni As CIni, ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal nDefaultWidth As Integer)

        Dim n As Integer
        Dim oCol As C1.Win.C1TrueDBGrid.C1DisplayColumn

        For n = 0 To oGrid.Splits.Item(0).DisplayColumns.Count - 1
            oCol = oGrid.Splits.Item(0).DisplayColumns.Item(n)
            oCol.Width = oIni.LoadData(oGrid.Name & "_Width", oCol.Name, nDefaultWidth)
        Next
    End Sub

    ''' <summary>
    ''' anDefaultWidth is indexed by column position and must have an entry for every display
    ''' column, or the lookup fails.
    ''' </summary>
    Public Shared Sub LoadGrid(oIni As CIni, ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal anDefaultWidth() As Integer)

        Dim n As Integer
        Dim oCol As C1.Win.C1TrueDBGrid.C1DisplayColumn

        For n = 0 To oGrid.Splits.Item(0).DisplayColumns.Count - 1
            oCol = oGrid.Splits.Item(0).DisplayColumns.Item(n)
            oCol.Width = oIni.LoadData(oGrid.Name & "_Width", oCol.Name, anDefaultWidth(n))
        Next
    End Sub

    ''' <summary>
    ''' Pairs with SaveGridEx. The same anDefaultColWidth array is indexed by column position within
    ''' each split, and the column keys hold only the column name, so same-named columns in
    ''' different splits read one entry.
    ''' </summary>
    Public Shared Sub LoadGrid(ByVal oIni As CIni, ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal anDefaultSplitWidth() As Integer, ByVal anDefaultColWidth() As Integer)

        Dim oSplit As C1.Win.C1TrueDBGrid.Split
        Dim oCol As C1.Win.C1TrueDBGrid.C1DisplayColumn
        Dim nSplit As Integer
        Dim nCol As Integer

        For nSplit = 0 To oGrid.Splits.Count - 1
            oSplit = oGrid.Splits.Item(nSplit)
            oSplit.SplitSize = oIni.LoadData(oGrid.Name & "_Split_Width", oSplit.Name, anDefaultSplitWidth(nSplit))
            For nCol = 0 To oGrid.Splits.Item(nSplit).DisplayColumns.Count - 1
                oCol = oGrid.Splits.Item(nSplit).DisplayColumns.Item(nCol)
                oCol.Width = oIni.LoadData(oGrid.Name & "_Col_Width", oCol.Name, anDefaultColWidth(nCol))
            Next
        Next

    End Sub

    ''' <summary>
    ''' Writes split-0 widths under the grid's name, matching the first two LoadGrid overloads.
    ''' </summary>
    Public Shared Sub SaveGrid(oIni As CIni, oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)

        Dim oCol As C1.Win.C1TrueDBGrid.C1DisplayColumn

        For Each oCol In oGrid.Splits.Item(0).DisplayColumns
            oIni.SaveData(oGrid.Name & "_Width", oCol.Name, oCol.Width)
        Next

    End Sub

    ''' <summary>
    ''' Stores the widths under sGridName; the LoadGrid overloads read by oGrid.Name.
    ''' </summary>
    Public Shared Sub SaveGrid(oIni As CIni, oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, sGridName As String)
        Dim oCol As C1.Win.C1TrueDBGrid.C1DisplayColumn

        For Each oCol In oGrid.Splits.Item(0).DisplayColumns
            oIni.SaveData(sGridName & "_Width", oCol.Name, oCol.Width)
        Next

    End Sub

    ''' <summary>
    ''' Saves split sizes and the columns of every split, matching the four-argument LoadGrid.
    ''' </summary>
    Public Shared Sub SaveGridEx(oIni As CIni, oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)

        Dim oCol As C1.Win.C1TrueDBGrid.C1DisplayColumn
        Dim oSplit As C1.Win.C1TrueDBGrid.Split

        For Each oSplit In oGrid.Splits
            oIni.SaveData(oGrid.Name & "_Split_Width", oSplit.Name, oSplit.SplitSize)
            For Each oCol In oSplit.DisplayColumns
                oIni.SaveData(oGrid.Name & "_Col_Width", oCol.Name, oCol.Width)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Meant for a BeforeColUpdate handler: on bad text it cancels the edit, shows a message and
    ''' returns False. Column types other than numeric or Boolean always pass.
    ''' </summary>
    Public Shared Function ValidateGridData(e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs, ByVal nDataType As System.Type, ByVal sData As String) As Boolean

        If nDataType Is GetType(Byte) Or nDataType Is GetType(Short) Or nDataType Is GetType(Integer) Or nDataType Is GetType(Long) Or nDataType Is GetType(Single) Or nDataType Is GetType(Double) Or nDataType Is GetType(Decimal) Then
            ' Only the form of the text is checked, so "1.5" passes for an Integer column.
            ' "Infinity" is turned away here in case IsNumeric accepts it.
            If Not IsNumeric(sData) OrElse StrComp(sData, "Infinity", vbTextCompare) = 0 Then
                e.Cancel = True
                MsgBox(TL("'%1' is not a valid numeric value for '%2'.", sData, e.Column.Name), vbOKOnly, TL("Invalid Data"))
                Return False
            End If
        ElseIf nDataType Is GetType(Boolean) Then
            If Not IsBool(sData) Then
                e.Cancel = True
                MsgBox(TL("'%1' is not a valid value for '%2'.", sData, e.Column.Name), vbOKOnly, TL("Invalid Data"))
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Case-insensitive match against "True" or "False" only, so "yes" or "1" is rejected.
    ''' </summary>
    Private Shared Function IsBool(sData As String) As Boolean
        Return StrComp(Boolean.FalseString, sData, vbTextCompare) = 0 Or StrComp(Boolean.TrueString, sData, vbTextCompare) = 0
    End Function
    ''' <summary>
    ''' Reads the primary key of every selected grid row first, then finds each key in a separate
    ''' view of dtData sorted on that key and sets sField to bValue.
    ''' </summary>
    Public Shared Sub SetFields(oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, sPrimaryKeyField As String, dtData As DataTable, sField As String, bValue As Boolean)

        Dim dvFind As New DataView(dtData)
        Dim drv As DataRowView
        ' With no selected rows the bounds are 0 To -1, which gives an empty array, and both loops
        ' are skipped.
        Dim asKey(0 To oGrid.SelectedRows.Count - 1) As String
        Dim nRow As Integer
        Dim n As Integer

        For n = 0 To oGrid.SelectedRows.Count - 1
            nRow = oGrid.SelectedRows.Item(n)
            asKey(n) = oGrid.Columns(sPrimaryKeyField).CellValue(nRow)
        Next
        dvFind.Sort = sPrimaryKeyField
        For n = 0 To asKey.GetLength(0) - 1
            ' Find returns -1 for a key not found, and that row is skipped.
            nRow = dvFind.Find(asKey(n))
            If nRow >= 0 And nRow < dvFind.Count Then
                drv = dvFind.Item(nRow)
                ' Each row is committed one at a time with its own BeginEdit/EndEdit pair.
                drv.BeginEdit()
                drv.Item(sField) = bValue
                drv.EndEdit()
            End If
        Next


    End Sub

    ''' <summary>
    ''' Composite-key form: every selected row yields one key value per field, in the order of
    ''' asPrimaryKeyField.
    ''' </summary>
    Public Shared Sub SetFields(oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, asPrimaryKeyField() As String, dtData As DataTable, sField As String, bValue As Boolean)

        Dim dvFind As New DataView(dtData)
        Dim drv As DataRowView
        Dim asKey()() As String
        Dim sSortOrder As String = ""

        ReDim asKey(0 To oGrid.SelectedRows.Count - 1)

        Dim i As Integer
        Dim j As Integer
        Dim nRow As Integer

        For i = 0 To oGrid.SelectedRows.Count - 1
            nRow = oGrid.SelectedRows.Item(i)
            ReDim asKey(i)(0 To asPrimaryKeyField.Length - 1)
            For j = 0 To asPrimaryKeyField.Length - 1
                asKey(i)(j) = oGrid.Columns(asPrimaryKeyField(j)).CellValue(nRow)
            Next
        Next

        ' Builds the sort list. For example, {"Id", "Line"} gives "Id, Line, ", which is trimmed
        ' to "id, line". An empty field array makes the Substring length negative and throws.
        For j = 0 To asPrimaryKeyField.Length - 1
            sSortOrder = sSortOrder & asPrimaryKeyField(j) & ", "
        Next

        sSortOrder = sSortOrder.Substring(0, sSortOrder.Length - 2).ToLower
        dvFind.Sort = sSortOrder

        For i = 0 To asKey.GetLength(0) - 1
            ' The String() converts to Object() through array covariance, and its values are
            ' matched against the sort columns in order.
            nRow = dvFind.Find(CType(asKey(i), Object()))
            If nRow >= 0 And nRow < dvFind.Count Then
                drv = dvFind.Item(nRow)
                drv.BeginEdit()
                drv.Item(sField) = bValue
                drv.EndEdit()
            End If
        Next


    End Sub


    ''' <summary>
    ''' Locks the split-0 column and greys its cells and heading.
    ''' </summary>
    Public Shared Sub DisableColumn(oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, sColumn As String)

        oGrid.Splits(0).DisplayColumns(sColumn).Locked = True
        oGrid.Splits(0).DisplayColumns(sColumn).Style.BackColor = System.Drawing.SystemColors.Control
        oGrid.Splits(0).DisplayColumns(sColumn).Style.ForeColor = System.Drawing.SystemColors.GrayText
        oGrid.Splits(0).DisplayColumns(sColumn).HeadingStyle.ForeColor = System.Drawing.SystemColors.GrayText

    End Sub

    ''' <summary>
    ''' Restores a white background and the grid's fore colour. When bEditable is False, the column
    ''' looks normal but stays locked.
    ''' </summary>
    Public Shared Sub EnableColumn(oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, sColumn As String, bEditable As Boolean)

        oGrid.Splits(0).DisplayColumns(sColumn).Locked = Not bEditable
        oGrid.Splits(0).DisplayColumns(sColumn).Style.BackColor = Color.White
        oGrid.Splits(0).DisplayColumns(sColumn).Style.ForeColor = oGrid.ForeColor
        oGrid.Splits(0).DisplayColumns(sColumn).HeadingStyle.ForeColor = oGrid.ForeColor

    End Sub

    ''' <summary>
    ''' Expands or collapses every non-data (group) row in split 0.
    ''' </summary>
    Public Shared Sub ExpandCollapseAll(ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal bExpand As Boolean)

        Dim nRow As Integer = 0

        ' Rows.Count is read again on each pass, so rows that appear while groups expand are still
        ' reached.
        While nRow < oGrid.Splits(0).Rows.Count
            If oGrid.Splits(0).Rows(nRow).RowType <> C1.Win.C1TrueDBGrid.RowTypeEnum.DataRow Then
                If bExpand Then
                    oGrid.ExpandGroupRow(nRow)
                Else
                    oGrid.CollapseGroupRow(nRow)
                End If
            End If
            nRow = nRow + 1
        End While

    End Sub

    ''' <summary>
    ''' Shows a DataView sort as the grid's column sort direction. For example, "[Name] DESC"
    ''' becomes Descending and, after " Desc" and the brackets are removed, the column "Name". The
    ''' whole remaining text is used as one column name.
    ''' </summary>
    Public Shared Sub SetSort(dvDataView As DataView, oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)
        Dim nDir As C1.Win.C1TrueDBGrid.SortDirEnum
        Dim sField As String

        ' An empty sort leaves the grid untouched.
        If dvDataView.Sort.Length = 0 Then Exit Sub

        If dvDataView.Sort.Trim.ToUpper.EndsWith(" DESC") Then
            nDir = C1.Win.C1TrueDBGrid.SortDirEnum.Descending
            sField = Replace(dvDataView.Sort, " Desc", "", , , vbTextCompare)
        Else
            nDir = C1.Win.C1TrueDBGrid.SortDirEnum.Ascending
            sField = Replace(dvDataView.Sort, " Asc", "", , , vbTextCompare)
        End If

        sField = Replace(sField, "[", "", , , vbTextCompare)
        sField = Replace(sField, "]", "", , , vbTextCompare)

        oGrid.Splits(0).DisplayColumns(sField).DataColumn.SortDirection = nDir

    End Sub
    ''' <summary>
    ''' Uses the same lock as the selection because MouseDown reads this list; a column already in
    ''' the list is not added twice.
    ''' </summary>
    Public Sub AddColToNoSelectList(nCol As Integer)

        SyncLock mcolSelection.SyncRoot

            If Not mcolNoSelectCols.Contains(nCol) Then
                mcolNoSelectCols.Add(nCol)
            End If

        End SyncLock

    End Sub

    Public Sub RemoveColToNoSelectList(nCol As Integer)

        SyncLock mcolSelection.SyncRoot

            If mcolNoSelectCols.Contains(nCol) Then
                mcolNoSelectCols.Remove(nCol)
            End If

        End SyncLock

    End Sub

    ''' <summary>
    ''' Replaces the selection with one row and moves the anchor and the grid's current row there.
    ''' An index out of range leaves the list empty, and the sync below then clears the grid's
    ''' selection.
    ''' </summary>
    Public Sub SelectRow(nRow As Integer)

        SyncLock mcolSelection.SyncRoot
            mcolSelection.Clear()
            If moGrid.Splits.Item(0).Rows.Count > nRow And nRow >= 0 Then
                mcolSelection.Add(nRow)
                mnLastRow = nRow
                mnShiftRow = nRow
                moGrid.Row = nRow
                moGrid.Bookmark = nRow
            End If
        End SyncLock

        UpdateRowSelections(False)

    End Sub

    ''' <summary>
    ''' Like SelectRow, but the anchor and the grid's current row are left alone, so a later Shift
    ''' extension still starts from the earlier anchor.
    ''' </summary>
    Public Sub SelectRowEx(nRow As Integer)

        SyncLock mcolSelection.SyncRoot
            mcolSelection.Clear()
            If moGrid.Splits.Item(0).Rows.Count > nRow And nRow >= 0 Then
                mcolSelection.Add(nRow)
                mnLastRow = nRow
            End If
        End SyncLock

        UpdateRowSelections(False)

    End Sub

    ''' <summary>
    ''' Each tick scrolls one row and extends the selection to the newly shown edge row. It stops
    ''' once the left button is up or there is no vertical scrollbar.
    ''' </summary>
    Private Sub moTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles moTimer.Elapsed

        If (Windows.Forms.Control.MouseButtons And System.Windows.Forms.MouseButtons.Left) <> MouseButtons.Left Then
            moTimer.Enabled = False
        ElseIf Not moGrid.VScrollBar.Visible Then
            moTimer.Enabled = False
        Else
            ' The first tick comes after the 10 ms that MouseMove sets; from then on it is 50 ms.
            moTimer.Interval = CType(1000 / mnRowsPerSecond, Integer)
            If mbScrollDown Then
                moGrid.ScrollGrid(0, 1)
                ' Range from the anchor to the last visible row; bForcePaint makes
                ' UpdateRowSelections invalidate the grid.
                SetMultiRowSelection(True, moGrid.FirstRow + moGrid.VisibleRows - 1, True)
            ElseIf mbScrollUp Then
                moGrid.ScrollGrid(0, -1)
                SetMultiRowSelection(True, moGrid.FirstRow, True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles a click on a cell: a plain click selects one row, Ctrl toggles a row, and Shift
    ''' selects from the anchor to the clicked row.
    ''' </summary>
    Public Sub MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        ' Modifier keys are read from the keyboard state at the time of the event.
        Dim bShift As Boolean = (Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift
        Dim bControl As Boolean = (Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control
        Dim nRow As Integer
        Dim nCol As Integer
        Dim v As Integer

        If moGrid.DataSource Is Nothing Then Exit Sub

        ' Clicks outside any cell, such as on headers or empty space, are ignored.
        If Not moGrid.CellContaining(e.X, e.Y, nRow, nCol) Then Exit Sub

        ' A right click on a row that is already selected keeps the whole selection.
        If RightClickOnSelectedRow(e) Then Exit Sub

        If mcolNoSelectCols.Contains(nCol) Then Exit Sub

        mbScrollEnabled = False

        ' Sorting stays off while the button is down; MouseUp puts back mbAllowSort.
        moGrid.AllowSort = False

        ' Simple mode ignores the modifiers, so every click selects exactly one row.
        If mnMultiSelect = enuMultiSelect.enuMultiSelectSimple Then
            bShift = False
            bControl = False
        End If

        SyncLock mcolSelection.SyncRoot

            ' Example: with the anchor at 3, a Shift-click on 6 selects 3, 4, 5, 6, and a
            ' Shift-click on 1 selects 3, 2, 1 with step -1. With Ctrl as well, the old rows stay,
            ' the range is added and the anchor moves.
            If bShift Then
                If Not bControl Then
                    mcolSelection.Clear()
                End If
                For v = mnShiftRow To nRow Step CType(IIf(nRow > mnShiftRow, 1, -1), Integer)
                    mcolSelection.Add(v)
                Next
                If bControl Then
                    mnShiftRow = nRow
                End If
            ElseIf bControl Then
                If mcolSelection.Contains(nRow) Then
                    mcolSelection.Remove(nRow)
                Else
                    mcolSelection.Add(nRow)
                End If
                mnShiftRow = nRow
            Else
                mcolSelection.Clear()
                mcolSelection.Add(nRow)
                mnShiftRow = nRow
            End If

        End SyncLock

        ' From here until MouseUp, dragging past an edge may start the scroll timer.
        mbScrollEnabled = True

        mnLastRow = nRow
        UpdateRowSelections(False)

    End Sub

    ''' <summary>
    ''' While a button is held: over a row in Extended mode, the selection is stretched from the
    ''' anchor to that row; off the rows, the pointer's height decides whether to scroll.
    ''' </summary>
    Private Sub MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        If moGrid.DataSource Is Nothing Then Exit Sub
        If RightClickOnSelectedRow(e) Then Exit Sub

        If (e.Button And MouseButtons.Left) = MouseButtons.Left Or _
            (e.Button And MouseButtons.Right) = MouseButtons.Right Then
            Dim nRow As Integer
            nRow = moGrid.RowContaining(e.Y)
            If nRow < 0 Then
                If moGrid.FilterBar Then
                    ' With a filter bar, the top zone covers the heading and the filter row: for
                    ' RowHeight 16, any y below 37.
                    mbScrollUp = e.Y < moGrid.RowHeight * 2 + 5
                Else
                    mbScrollUp = e.Y < 5
                End If
                mbScrollDown = e.Y > moGrid.Size.Height - 5
                If mbScrollEnabled And (mbScrollDown Or mbScrollUp) Then
                    ' Starts the timer only once; the tick handler stops it and also sets its
                    ' normal interval.
                    If Not moTimer.Enabled Then
                        moTimer.AutoReset = True
                        moTimer.Interval = 10
                        moTimer.Enabled = True
                    End If
                End If
            Else
                mbScrollUp = False
                mbScrollDown = False
                If mnMultiSelect = enuMultiSelect.enuMultiSelectExtended Then
                    SetMultiRowSelection(True, nRow, False)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Ends the drag scroll, restores sorting and brings the grid's selection into line, except for
    ''' a right click on a selected row.
    ''' </summary>
    Public Sub MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        If moGrid.DataSource Is Nothing Then Exit Sub
        mbScrollEnabled = False
        moGrid.AllowSort = mbAllowSort
        If RightClickOnSelectedRow(e) Then Exit Sub
        UpdateRowSelections(False)

    End Sub

    ''' <summary>
    ''' Acts on key release. Shift extends the selection except in Simple mode. KeyReleaseUp is
    ''' raised for every key, handled or not, but not when the grid has no rows or shows none.
    ''' </summary>
    Private Sub KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs)

        Dim bShift As Boolean = (Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift

        If moGrid.Splits.Item(0).Rows.Count = 0 Then Exit Sub
        If moGrid.VisibleRows = 0 Then Exit Sub

        If mnMultiSelect = enuMultiSelect.enuMultiSelectSimple Then bShift = False

        If e.KeyCode = System.Windows.Forms.Keys.Down Then
            MoveDownSingleRow(bShift)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Up Then
            MoveUpSingleRow(bShift)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.[End] Then
            ' End selects the last row, or the range from the anchor to it.
            SetMultiRowSelection(bShift, moGrid.Splits.Item(0).Rows.Count - 1, False)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Home Then
            SetMultiRowSelection(bShift, 0, False)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.PageDown Then
            If mbPageOneRow Then
                MoveDownSingleRow(bShift)
            Else
                MoveDownFullPage(bShift)
            End If
        ElseIf e.KeyCode = System.Windows.Forms.Keys.PageUp Then
            If mbPageOneRow Then
                MoveUpSingleRow(bShift)
            Else
                MoveUpFullPage(bShift)
            End If
        End If
        RaiseEvent KeyReleaseUp(sender, e)

    End Sub

    ''' <summary>
    ''' True only for a right button over a row in the selection; otherwise the function ends
    ''' without a Return and yields False.
    ''' </summary>
    Private Function RightClickOnSelectedRow(e As System.Windows.Forms.MouseEventArgs) As Boolean

        Dim nRow As Integer

        If (e.Button And MouseButtons.Right) = MouseButtons.Right Then
            nRow = moGrid.RowContaining(e.Y)
            SyncLock mcolSelection.SyncRoot
                Return mcolSelection.Contains(nRow)
            End SyncLock
        End If

    End Function


    ''' <summary>
    ''' With Shift, toggles one row next to the current row. Example: anchor 5, last 5 gives nDir 1,
    ''' so row 6 is added and last becomes 6; anchor 5, last 3 gives nDir 0, so row 3 is removed and
    ''' last becomes 4.
    ''' </summary>
    Private Sub MoveDownSingleRow(bShift As Boolean)
        Dim nDir As Integer

        ' On the last row nothing changes, but the view and the grid are still synced.
        If mnLastRow + 1 < moGrid.Splits.Item(0).Rows.Count Then
            nDir = CType(IIf(mnLastRow < mnShiftRow, 0, 1), Integer)        ' Dir = 0 is going up thru list, dir = 1 is going down thru list
            SyncLock mcolSelection.SyncRoot
                If bShift Then
                    If mcolSelection.Contains(mnLastRow + nDir) Then
                        mcolSelection.Remove(mnLastRow + nDir)
                    Else
                        mcolSelection.Add(mnLastRow + nDir)
                    End If
                Else
                    mcolSelection.Clear()
                    mcolSelection.Add(mnLastRow + 1)
                    mnShiftRow = mnLastRow + 1
                End If
            End SyncLock
            mnLastRow = mnLastRow + 1

        End If
        MoveSelectedRowIntoView(mnLastRow)
        UpdateRowSelections(False)
    End Sub

    ''' <summary>
    ''' Mirror of MoveDownSingleRow. Example: anchor 5, last 5 adds row 4; anchor 5, last 7 gives
    ''' nDir 0, so row 7 is removed and last becomes 6.
    ''' </summary>
    Private Sub MoveUpSingleRow(bShift As Boolean)
        Dim nDir As Integer

        If mnLastRow > 0 Then
            nDir = CType(IIf(mnLastRow <= mnShiftRow, 1, 0), Integer)
            SyncLock mcolSelection.SyncRoot
                If bShift Then
                    If mcolSelection.Contains(mnLastRow - nDir) Then
                        mcolSelection.Remove(mnLastRow - nDir)
                    Else
                        mcolSelection.Add(mnLastRow - nDir)
                    End If
                Else
                    mcolSelection.Clear()
                    mcolSelection.Add(mnLastRow - 1)
                    mnShiftRow = mnLastRow - 1
                End If
            End SyncLock
            mnLastRow = mnLastRow - 1
        End If
        MoveSelectedRowIntoView(mnLastRow)
        UpdateRowSelections(False)
    End Sub

    ''' <summary>
    ''' Moves to the last visible row, or a page further if it is already there. Example: FirstRow
    ''' 10 and VisibleRows 20 give row 29; with mnLastRow 29 the target is 49, clamped to Rows.Count
    ''' - 1.
    ''' </summary>
    Private Sub MoveDownFullPage(bShift As Boolean)

        Dim nRow As Integer

        nRow = moGrid.FirstRow + moGrid.VisibleRows - 1
        If nRow >= moGrid.Splits.Item(0).Rows.Count Then nRow = moGrid.Splits.Item(0).Rows.Count - 1

        If nRow = mnLastRow Then
            nRow = nRow + moGrid.VisibleRows
            If nRow >= moGrid.Splits.Item(0).Rows.Count Then nRow = moGrid.Splits.Item(0).Rows.Count - 1
        End If
        SetMultiRowSelection(bShift, nRow, False)

    End Sub

    ''' <summary>
    ''' Moves to the first visible row, or a page above; a negative result is clamped to 0 by
    ''' SetMultiRowSelection.
    ''' </summary>
    Private Sub MoveUpFullPage(bShift As Boolean)

        Dim nRow As Integer

        nRow = moGrid.FirstRow
        If nRow = mnLastRow Then
            nRow = nRow - moGrid.VisibleRows
        End If
        SetMultiRowSelection(bShift, nRow, False)

    End Sub

    ''' <summary>
    ''' Replaces the selection with either the anchor-to-nEnd range or the single row nEnd, then
    ''' makes nEnd the current row and scrolls to it. Only negative values are clamped here.
    ''' </summary>
    Private Sub SetMultiRowSelection(bShift As Boolean, nEnd As Integer, bForcePaint As Boolean)
        Dim v As Integer

        If nEnd < 0 Then nEnd = 0

        SyncLock mcolSelection.SyncRoot
            mcolSelection.Clear()
            If bShift Then
                ' Without Shift the anchor mnShiftRow moves to nEnd along with mnLastRow.
                For v = mnShiftRow To nEnd Step CType(IIf(nEnd > mnShiftRow, 1, -1), Integer)
                    mcolSelection.Add(v)
                Next
            Else
                mcolSelection.Add(nEnd)
                mnShiftRow = nEnd
            End If
        End SyncLock
        mnLastRow = nEnd
        MoveSelectedRowIntoView(mnLastRow)
        UpdateRowSelections(bForcePaint)
    End Sub

    ''' <summary>
    ''' Records sField for every selected row, taking the selection indexes as positions in
    ''' dvDataView. The locks are taken in the same order as in RestoreSelectionsByField.
    ''' </summary>
    Public Sub SaveSelectionsByField(dvDataView As DataView, sField As String)

        Dim nItem As Integer
        Dim nRow As Integer

        SyncLock mcolSelection.SyncRoot
            SyncLock mcolSavedValues.SyncRoot
                mcolSavedValues.Clear()
                While nItem < mcolSelection.Count
                    nRow = mcolSelection.Item(nItem)
                    mcolSavedValues.Add(dvDataView.Item(nRow).Item(sField))
                    nItem = nItem + 1
                End While
            End SyncLock
        End SyncLock

    End Sub

    ''' <summary>
    ''' After the view is rebuilt or re-sorted, selects every row whose field value was saved,
    ''' including repeats of that value. The anchor and current row are not moved, and with nothing
    ''' saved the selection stays as it is.
    ''' </summary>
    Public Sub RestoreSelectionsByField(dvDataView As DataView, sField As String)
        Dim nRow As Integer

        If mcolSavedValues.Count <= 0 Then Exit Sub

        SyncLock mcolSelection.SyncRoot
            mcolSelection.Clear()
            SyncLock mcolSavedValues.SyncRoot
                For nRow = 0 To dvDataView.Count - 1
                    ' IndexOf compares with Equals, so boxed values match by value, not by
                    ' reference.
                    If mcolSavedValues.IndexOf(dvDataView.Item(nRow).Item(sField)) >= 0 Then
                        mcolSelection.Add(nRow)
                    End If
                Next
            End SyncLock
        End SyncLock

        UpdateRowSelections(False)

    End Sub

    ''' <summary>
    ''' Resets the anchor and current row to 0 and empties the list. The grid's SelectedRows is not
    ''' touched until the next UpdateRowSelections.
    ''' </summary>
    Public Sub ClearRowSelections()

        mnShiftRow = 0
        mnLastRow = 0
        SyncLock mcolSelection.SyncRoot
            mcolSelection.Clear()
        End SyncLock

    End Sub

    ''' <summary>
    ''' Keeps one row of margin at the bottom. With FirstRow 10 and VisibleRows 20, row 29 gives
    ''' FirstRow 29 - 20 + 2 = 11, and a row at or above 10 becomes the first row.
    ''' </summary>
    Public Sub MoveSelectedRowIntoView(nSelectedRow As Integer)

        SyncLock mcolSelection.SyncRoot
            If nSelectedRow >= moGrid.FirstRow + moGrid.VisibleRows - 2 Then
                moGrid.FirstRow = nSelectedRow - moGrid.VisibleRows + 2
            ElseIf nSelectedRow <= moGrid.FirstRow Then
                moGrid.FirstRow = nSelectedRow
            End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' Makes the grid's SelectedRows equal the list in two passes and raises SelectionChanged only
    ''' if a row was added or removed, so repeated calls send no extra events.
    ''' </summary>
    Public Sub UpdateRowSelections(bForcePaint As Boolean)

        Dim nItem As Integer
        Dim nRow As Integer
        Dim bSelectionChanged As Boolean
        Dim nIndex As Integer

        ' First make sure the selected rows list contains
        ' all the current selected rows
        SyncLock mcolSelection.SyncRoot
            ' Goes backwards because rows are removed from the collection being walked.
            For nItem = moGrid.SelectedRows.Count - 1 To 0 Step -1
                nRow = moGrid.SelectedRows.Item(nItem)
                If Not mcolSelection.Contains(nRow) Then
                    nIndex = moGrid.SelectedRows.IndexOf(nRow)
                    moGrid.SelectedRows.RemoveAt(nIndex)
                    bSelectionChanged = True
                End If
            Next

            ' Make sure all rows in selection collection
            ' are in selected rows collection

            For nItem = 0 To mcolSelection.Count - 1
                nRow = mcolSelection.Item(nItem)
                If moGrid.SelectedRows.IndexOf(nRow) < 0 Then
                    moGrid.SelectedRows.Add(nRow)
                    bSelectionChanged = True
                End If
            Next
        End SyncLock

        If bSelectionChanged Then
            If bForcePaint Then moGrid.Invalidate()
            RaiseEvent SelectionChanged()
        End If

    End Sub

    ''' <summary>
    ''' When True, PageUp and PageDown move one row, as the arrow keys do.
    ''' </summary>
    Public Property PageOneRow As Boolean
        Get
            Return mbPageOneRow
        End Get
        Set(value As Boolean)
            mbPageOneRow = value
        End Set
    End Property

    ''' <summary>
    ''' Three modes plus aliases. NoModify attaches no handlers, Simple ignores Shift and Ctrl, and
    ''' Extended also stretches the selection while dragging.
    ''' </summary>
    <Runtime.InteropServices.Guid("85D1F93A-62A4-4EE6-B37C-59EDC50E516C")>
    Public Enum enuMultiSelect
        enuMultiSelectNoModify
        enuMultiSelectSimple
        enuMultiSelectExtended
        ' Other names (100's grids)
        RowSelect = enuMultiSelectNoModify
        Simple = enuMultiSelectSimple
        OneSimpleSelection = enuMultiSelectSimple
        flxMultiSelectSimple = enuMultiSelectSimple
        miSimple_MS = enuMultiSelectSimple
        Custom = enuMultiSelectExtended
        Extended = enuMultiSelectExtended
        RowSelectandCellRange = enuMultiSelectExtended
        NonContiguous = enuMultiSelectExtended
        ' Other names (080's and 096's grids: one row a click, the selection raised as SelectionChanged,
        ' which 080's ctlOpenOrders and 096's ctlTradePlanViewer handle for grids made with None)
        None = enuMultiSelectSimple
        SimpleSelect = enuMultiSelectSimple
        SingleRowOnly = enuMultiSelectSimple
        ExtendedSelect = enuMultiSelectExtended
        ' Other names (079's alerts grids; its flxMultiSelectSimple is 100's above)
        flxMultiSelectExtended = enuMultiSelectExtended
        ' 096's grids: one row a click (One, Single, SingleSelect), and the cell-edited
        ' grids of the plan editor, whose selection the grid does not change (SingleCell)
        One = enuMultiSelectSimple
        [Single] = enuMultiSelectSimple
        SingleSelect = enuMultiSelectSimple
        SingleCell = enuMultiSelectNoModify
    End Enum

End Class
#End Region
