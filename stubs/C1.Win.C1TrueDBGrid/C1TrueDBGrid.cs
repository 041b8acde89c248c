// Stand-in for ComponentOne's C1.Win.C1TrueDBGrid grid, written for this project. It holds only the
// members that the project's code calls (098 PelviLix CGrid.vb, 033's, 089's and 100's grids ...), under the names the callers spell,
// and does their work on WinForms' own DataGridView: the grid shows the rows of its DataSource, has one
// split, and keeps its selected rows in the DataGridView's row selection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1TrueDBGrid.BaseGrid
{
    /// <summary>The grid's base class; here a DataGridView.</summary>
    public class Frame : DataGridView
    {
    }
}

namespace C1.Win.C1TrueDBGrid
{
    public enum MultiSelectEnum { None, Simple, Extended, Custom }
    public enum MarqueeEnum { NoMarquee, HighlightRow, HighlightRowRaiseCell, FloatingEditor }
    public enum RowSizingEnum { None, NoneRowSizeMode = None }
    public enum FlatModeEnum { Standard, Off, System, Flat }
    public enum DirectionAfterEnterEnum { MoveNone, MoveRight, MoveDown }
    public enum CellTipEnum { NoCellTips, Anchored, Floating }
    public enum AlignHorzEnum { General, Near, Center, Far }
    public enum RowTypeEnum { DataRow }
    public enum SortDirEnum { None, Ascending, Descending }
    public enum ColumnMergeEnum { None, Free, Restricted }
    public enum ForeGroundPicturePositionEnum { LeftOfText, RightOfText }

    public class C1TrueDBGrid : BaseGrid.Frame
    {
        private bool allowSort = true;
        private bool extendRightColumn;
        private RowSizingEnum allowRowSizing = RowSizingEnum.None;
        private readonly SplitCollection splits;

        public C1TrueDBGrid()
        {
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            base.MultiSelect = true;          // SelectedRows can hold any rows; MultiSelect below is the grid's own setting
            AllowUserToAddRows = false;
            AllowUserToResizeRows = false;
            EnableHeadersVisualStyles = false; // so that HeadingStyle's colours show
            splits = new SplitCollection(new Split(this));
            Columns = new C1DataColumnCollection(this);
            SelectedRows = new SelectedRowCollection(this);
            // The grid's child controls are its vertical scroll bar, then its horizontal one (080's
            // grids take them so)
            if (Controls.Contains(VerticalScrollBar)) Controls.SetChildIndex(VerticalScrollBar, 0);
        }

        /// <summary>The grid's columns by data field or caption.</summary>
        public new C1DataColumnCollection Columns { get; }

        /// <summary>Indexes of the selected rows; adding or removing one selects or unselects that row.</summary>
        public new SelectedRowCollection SelectedRows { get; }

        /// <summary>The grid's one split.</summary>
        public SplitCollection Splits => splits;

        public new MultiSelectEnum MultiSelect { get; set; } = MultiSelectEnum.None;
        public MarqueeEnum MarqueeStyle { get; set; } = MarqueeEnum.NoMarquee;
        public FlatModeEnum FlatStyle { get; set; } = FlatModeEnum.Standard;
        public bool FilterBar { get; set; }

        public bool AllowSort
        {
            get => allowSort;
            set { allowSort = value; ApplyColumnModes(); }
        }

        public bool ExtendRightColumn
        {
            get => extendRightColumn;
            set { extendRightColumn = value; ApplyColumnModes(); }
        }

        public bool RecordSelectors
        {
            get => RowHeadersVisible;
            set => RowHeadersVisible = value;
        }

        public RowSizingEnum AllowRowSizing
        {
            get => allowRowSizing;
            set { allowRowSizing = value; AllowUserToResizeRows = value != RowSizingEnum.None; }
        }

        public int RowHeight
        {
            get => RowTemplate.Height;
            set => RowTemplate.Height = value;
        }

        /// <summary>The current row.</summary>
        public int Row
        {
            get => pendingRow >= 0 ? pendingRow : CurrentCell != null ? CurrentCell.RowIndex : 0;
            set
            {
                if (value < 0 || value >= Rows.Count) return;
                int col = CurrentCell != null ? CurrentCell.ColumnIndex : FirstVisibleColumn();
                // Where no whole row fits (a grid not yet laid out), Mono's DataGridView fails as it
                // scrolls a row past the first into view: that row is made current once the grid has its size
                pendingRow = col >= 0 && value > 0 && DisplayedRowCount(false) == 0 ? value : -1;
                if (col >= 0 && pendingRow < 0) CurrentCell = Rows[value].Cells[col];
            }
        }

        private int pendingRow = -1;

        /// <summary>The current row, as an index into the data source.</summary>
        public int Bookmark
        {
            get => Row;
            set => Row = value;
        }

        /// <summary>The row shown at the top.</summary>
        public int FirstRow
        {
            get => Math.Max(0, FirstDisplayedScrollingRowIndex);
            set
            {
                if (Rows.Count == 0) return;
                FirstDisplayedScrollingRowIndex = Math.Max(0, Math.Min(value, Rows.Count - 1));
            }
        }

        /// <summary>How many rows are shown, the last one perhaps in part.</summary>
        public int VisibleRows => DisplayedRowCount(true);

        public ScrollBar VScrollBar => VerticalScrollBar;

        public void ScrollGrid(int columns, int rows)
        {
            FirstRow += rows;
            if (columns != 0 && ColumnCount > 0)
                FirstDisplayedScrollingColumnIndex = Math.Max(0, Math.Min(FirstDisplayedScrollingColumnIndex + columns, ColumnCount - 1));
        }

        /// <summary>The cell under the point (client coordinates).</summary>
        public bool CellContaining(int x, int y, out int row, out int col)
        {
            HitTestInfo hit = HitTest(x, y);
            row = hit.RowIndex;
            col = hit.ColumnIndex;
            return hit.Type == DataGridViewHitTestType.Cell;
        }

        /// <summary>The row under the y coordinate, or -1.</summary>
        public int RowContaining(int y)
        {
            int first = FirstDisplayedScrollingRowIndex;
            if (first < 0) return -1;
            for (int i = first; i < first + DisplayedRowCount(true) && i < Rows.Count; i++)
            {
                Rectangle r = GetRowDisplayRectangle(i, false);
                if (y >= r.Top && y < r.Bottom) return i;
            }
            return -1;
        }

        /// <summary>Binds the grid to a data source (a DataView, DataTable ...) and one of its lists.</summary>
        public void SetDataBinding(object dataSource, string dataMember) => SetDataBinding(dataSource, dataMember, false);

        public void SetDataBinding(object dataSource, string dataMember, bool holdFields)
        {
            // The grid's columns are made here, one a field of the source, and kept from then on
            // (DataGridView's own would be made again on a new filter or binding context, losing
            // the widths and settings given meanwhile)
            AutoGenerateColumns = false;
            if (BindingContext == null) BindingContext = new BindingContext();   // a grid on no form shows its rows too
            base.Columns.Clear();
            object list = dataSource is System.ComponentModel.IListSource ? ((System.ComponentModel.IListSource)dataSource).GetList() : dataSource;
            System.ComponentModel.PropertyDescriptorCollection fields = list is System.ComponentModel.ITypedList
                ? ((System.ComponentModel.ITypedList)list).GetItemProperties(null)
                : System.ComponentModel.TypeDescriptor.GetProperties(list is IList && ((IList)list).Count > 0 ? ((IList)list)[0] : list);
            // Holding its fields, a grid whose designer's layout (PropBag) lists its columns shows those alone
            if (holdFields && laidOut.Count > 0)
            {
                foreach (KeyValuePair<string, string> d in laidOut)
                {
                    DataGridViewColumn c = designed.FirstOrDefault(n => string.Equals(n.Name, d.Key, StringComparison.OrdinalIgnoreCase))
                        ?? (fields.Find(d.Value, true)?.PropertyType == typeof(bool) ? new DataGridViewCheckBoxColumn() : (DataGridViewColumn)new DataGridViewTextBoxColumn());
                    c.Name = c.HeaderText = d.Key;
                    c.DataPropertyName = d.Value;
                    base.Columns.Add(c);
                }
                fields = new System.ComponentModel.PropertyDescriptorCollection(null);
            }
            foreach (System.ComponentModel.PropertyDescriptor p in fields)
            {
                DataGridViewColumn c = designed.FirstOrDefault(d => string.Equals(d.Name, p.Name, StringComparison.OrdinalIgnoreCase))
                    ?? (p.PropertyType == typeof(bool) ? new DataGridViewCheckBoxColumn() : (DataGridViewColumn)new DataGridViewTextBoxColumn());
                c.Name = c.DataPropertyName = c.HeaderText = p.Name;
                base.Columns.Add(c);
            }
            designed.Clear();
            DataSource = dataSource;
            DataMember = dataMember ?? "";
        }

        /// <summary>The current column.</summary>
        public int Col
        {
            get => CurrentCell != null ? CurrentCell.ColumnIndex : 0;
            set
            {
                if (value < 0 || value >= ColumnCount || Rows.Count == 0) return;
                CurrentCell = Rows[CurrentCell != null ? CurrentCell.RowIndex : 0].Cells[value];
            }
        }

        /// <summary>The value in the cell of that row and column.</summary>
        public new object this[int row, int col]
        {
            get => Rows[row].Cells[col].Value;
            set => Rows[row].Cells[col].Value = value;
        }

        /// <summary>The value in the cell of that row and the column of that name.</summary>
        public object this[int row, string col]
        {
            get => Rows[row].Cells[FindColumn(col).Index].Value;
            set => Rows[row].Cells[FindColumn(col).Index].Value = value;
        }

        /// <summary>Whether the user may add rows (the new row at the end) and delete them (Delete key).</summary>
        public bool AllowAddNew
        {
            get => AllowUserToAddRows;
            set => AllowUserToAddRows = value;
        }

        public bool AllowDelete
        {
            get => AllowUserToDeleteRows;
            set => AllowUserToDeleteRows = value;
        }

        /// <summary>The width of the record selectors (the row headers).</summary>
        public int RecordSelectorWidth
        {
            get => RowHeadersWidth;
            set => RowHeadersWidth = Math.Max(4, value);
        }

        /// <summary>Whether rows may be dragged out of the grid (kept; the caller starts the drag from its mouse events).</summary>
        public bool AllowDrag { get; set; }

        /// <summary>The data source's row shown in the grid's row (the grid keeps the source's order).</summary>
        public int RowBookmark(int row) => row;

        /// <summary>Whether a cell is being edited; False ends the edit, keeping what was typed.</summary>
        public bool EditActive
        {
            get => IsCurrentCellInEditMode;
            set
            {
                if (value) BeginEdit(true);
                else if (IsCurrentCellInEditMode) EndEdit();
            }
        }

        /// <summary>Writes the edited cell's value to the data source.</summary>
        public void UpdateData()
        {
            if (IsCurrentCellInEditMode) EndEdit();
            BindingContext?[DataSource, DataMember]?.EndCurrentEdit();
            RaiseAfterUpdate();
        }

        // A cell's value was changed since the row was last written: AfterUpdate is raised when it
        // is (UpdateData, or leaving the row).
        private bool rowChanged;

        private void RaiseAfterUpdate()
        {
            if (!rowChanged) return;
            rowChanged = false;
            AfterUpdate?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnRowValidated(DataGridViewCellEventArgs e)
        {
            base.OnRowValidated(e);
            RaiseAfterUpdate();
        }

        /// <summary>Deletes the current row (or the row given) from the data source.</summary>
        public void Delete() => Delete(CurrentCell != null ? CurrentCell.RowIndex : -1);

        public void Delete(int row)
        {
            if (row < 0 || row >= DataRowCount) return;
            DataGridViewRow r = Rows[row];
            if (r.DataBoundItem is System.Data.DataRowView) ((System.Data.DataRowView)r.DataBoundItem).Delete();
            else Rows.Remove(r);
        }

        /// <summary>Where the cursor goes after Enter; and whether it wraps to the next row at the last column.</summary>
        public DirectionAfterEnterEnum DirectionAfterEnter { get; set; } = DirectionAfterEnterEnum.MoveRight;
        public bool WrapCellPointer { get; set; }
        public bool AllowVerticalSplit { get; set; }

        /// <summary>Tips over cells: FetchCellTips gives their text.</summary>
        public CellTipEnum CellTips
        {
            get => cellTips;
            set { cellTips = value; ShowCellToolTips = value != CellTipEnum.NoCellTips; }
        }
        private CellTipEnum cellTips = CellTipEnum.NoCellTips;

        /// <summary>A column's value is about to be written (Cancel keeps the old), and has been.</summary>
        public event EventHandler<BeforeColUpdateEventArgs> BeforeColUpdate;
        public event EventHandler<ColEventArgs> AfterColUpdate;
        public event EventHandler AfterUpdate;

        /// <summary>A column's heading was clicked; a cell of an owner-drawn column is to be drawn; a cell's tip is wanted; the edited text changed.</summary>
        public event EventHandler<ColEventArgs> HeadClick;
        public event EventHandler<OwnerDrawCellEventArgs> OwnerDrawCell;
        public event EventHandler<FetchCellTipsEventArgs> FetchCellTips;
        public event EventHandler Change;

        internal readonly HashSet<DataGridViewColumn> ownerDrawn = new HashSet<DataGridViewColumn>();

        protected override void OnCellValidating(DataGridViewCellValidatingEventArgs e)
        {
            base.OnCellValidating(e);
            if (e.RowIndex < 0 || e.ColumnIndex < 0 || !IsCurrentCellInEditMode) return;
            object oldValue = Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
            if (Equals(Convert.ToString(oldValue), Convert.ToString(e.FormattedValue))) return;
            BeforeColUpdateEventArgs args = new BeforeColUpdateEventArgs(new C1DisplayColumn(this, base.Columns[e.ColumnIndex]), e.ColumnIndex, oldValue);
            BeforeColUpdate?.Invoke(this, args);
            if (args.Cancel)
            {
                e.Cancel = true;
                CancelEdit();
                EndEdit();
            }
        }

        /// <summary>Whether a cell's drop-down opens as it is edited: the designer's setting, kept.</summary>
        public bool EditDropDown { get; set; }

        /// <summary>A cell's edit has ended (079's frmEliteSettings).</summary>
        public event EventHandler<ColEventArgs> AfterColEdit;

        protected override void OnCellEndEdit(DataGridViewCellEventArgs e)
        {
            base.OnCellEndEdit(e);
            if (e.ColumnIndex >= 0) AfterColEdit?.Invoke(this, new ColEventArgs(new C1DisplayColumn(this, base.Columns[e.ColumnIndex]), e.ColumnIndex));
        }

        protected override void OnCellValueChanged(DataGridViewCellEventArgs e)
        {
            base.OnCellValueChanged(e);
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0) rowChanged = true;
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0)
                AfterColUpdate?.Invoke(this, new ColEventArgs(new C1DisplayColumn(this, base.Columns[e.ColumnIndex]), e.ColumnIndex));
        }

        protected override void OnCurrentCellDirtyStateChanged(EventArgs e)
        {
            base.OnCurrentCellDirtyStateChanged(e);
            if (IsCurrentCellDirty) Change?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnColumnHeaderMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnColumnHeaderMouseClick(e);
            if (e.ColumnIndex >= 0) HeadClick?.Invoke(this, new ColEventArgs(new C1DisplayColumn(this, base.Columns[e.ColumnIndex]), e.ColumnIndex));
        }

        /// <summary>A row's style is wanted (with FetchRowStyles), a cell's (its column's FetchStyle), a cell's text (its column's NumberFormat "FormatText Event").</summary>
        public event EventHandler<FetchRowStyleEventArgs> FetchRowStyle;
        public event EventHandler<FetchCellStyleEventArgs> FetchCellStyle;
        public event EventHandler<FormatTextEventArgs> FormatText;

        internal readonly HashSet<DataGridViewColumn> fetchStyle = new HashSet<DataGridViewColumn>();

        /// <summary>A grid shown beneath the current row when it is expanded (a click on a row expands it, a second click collapses it).</summary>
        public C1TrueDBGrid ChildGrid
        {
            get => childGrid;
            set
            {
                childGrid = value;
                if (value != null) value.Visible = false;
            }
        }
        private C1TrueDBGrid childGrid;

        public void ExpandChild()
        {
            if (childGrid == null || CurrentCell == null) return;
            Rectangle r = GetRowDisplayRectangle(CurrentCell.RowIndex, false);
            childGrid.Location = new Point(Left + 12, Top + r.Bottom);
            childGrid.Visible = true;
            childGrid.BringToFront();
        }

        public void CollapseChild()
        {
            if (childGrid != null) childGrid.Visible = false;
        }

        protected override void OnCellMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnCellMouseClick(e);
            if (childGrid == null || e.RowIndex < 0 || e.Button != MouseButtons.Left) return;
            if (childGrid.Visible && e.RowIndex == childRow) CollapseChild();
            else { ExpandChild(); childRow = e.RowIndex; }
        }
        private int childRow = -1;

        // The grid's selected rows are those the user picks (mouse, keys) or the code chooses; the
        // current row is not selected with it, as DataGridView does when it binds or moves it, unless
        // it was chosen
        internal bool userSelect;
        private readonly HashSet<int> chosen = new HashSet<int>();

        protected override void SetSelectedRowCore(int rowIndex, bool selected)
        {
            if (!selected || userSelect || chosen.Contains(rowIndex)) base.SetSelectedRowCore(rowIndex, selected);
        }

        /// <summary>Runs a selection by the user or the code, and keeps the rows it leaves selected as chosen.</summary>
        internal void Choose(Action select)
        {
            bool was = userSelect;
            userSelect = true;
            try { select(); }
            finally
            {
                userSelect = was;
                chosen.Clear();
                foreach (DataGridViewRow r in base.SelectedRows) chosen.Add(r.Index);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e) => Choose(() => base.OnMouseDown(e));

        protected override void OnKeyDown(KeyEventArgs e) => Choose(() => base.OnKeyDown(e));

        /// <summary>The height of the caption bar (the grid has none).</summary>
        public int CaptionHeight => 0;

        internal ScrollBar HorizontalBar => HorizontalScrollBar;
        internal readonly HashSet<DataGridViewColumn> formatText = new HashSet<DataGridViewColumn>();

        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            base.OnCellPainting(e);
            if (e.Handled || e.RowIndex < 0 || e.ColumnIndex < 0 || OwnerDrawCell == null || !ownerDrawn.Contains(base.Columns[e.ColumnIndex])) return;
            OwnerDrawCellEventArgs args = new OwnerDrawCellEventArgs(e.Graphics, e.CellBounds, e.RowIndex, e.ColumnIndex,
                new C1DisplayColumn(this, base.Columns[e.ColumnIndex]), Convert.ToString(e.FormattedValue), new Style(e.CellStyle));
            OwnerDrawCell(this, args);
            e.Handled = args.Handled;
        }

        protected override void OnCellToolTipTextNeeded(DataGridViewCellToolTipTextNeededEventArgs e)
        {
            base.OnCellToolTipTextNeeded(e);
            if (cellTips == CellTipEnum.NoCellTips || e.RowIndex < 0 || e.ColumnIndex < 0 || FetchCellTips == null) return;
            FetchCellTipsEventArgs args = new FetchCellTipsEventArgs(new C1DisplayColumn(this, base.Columns[e.ColumnIndex]), e.RowIndex, e.ColumnIndex);
            FetchCellTips(this, args);
            if (args.CellTip != null) e.ToolTipText = Convert.ToString(args.CellTip);
        }

        // Settings of the designer that this grid keeps but does not act on: it prints nothing,
        // shows no images, group-by area or filter bar.
        public string PropBag
        {
            get => propBag;
            set
            {
                // Of the layout, its data columns are read (caption and data field of each C1DataColumn)
                propBag = value;
                laidOut.Clear();
                if (string.IsNullOrEmpty(value)) return;
                foreach (System.Xml.Linq.XElement c in System.Xml.Linq.XElement.Parse(value).Descendants("C1DataColumn"))
                    laidOut.Add(new KeyValuePair<string, string>((string)c.Attribute("Caption"), (string)c.Attribute("DataField")));
            }
        }
        private string propBag;
        private readonly List<KeyValuePair<string, string>> laidOut = new List<KeyValuePair<string, string>>();
        public PrintInfo PrintInfo { get; } = new PrintInfo();
        public PrintInfo PreviewInfo { get; } = new PrintInfo();
        public List<Image> Images { get; } = new List<Image>();
        public string GroupByCaption { get; set; }
        public bool FetchRowStyles { get; set; }
        public bool AllowColSelect { get; set; }
        public bool AllowArrows { get; set; } = true;
        public bool AllowRowSelect { get; set; } = true;
        public bool AllowFilter { get; set; }
        public bool AllowUpdateOnBlur { get; set; }

        public bool AllowUpdate
        {
            get => !ReadOnly;
            set => ReadOnly = !value;
        }

        public bool AllowColMove
        {
            get => AllowUserToOrderColumns;
            set => AllowUserToOrderColumns = value;
        }

        /// <summary>Value items of the columns that translate their values for display.</summary>
        internal readonly Dictionary<DataGridViewColumn, ValueItems> valueItems = new Dictionary<DataGridViewColumn, ValueItems>();

        protected override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
        {
            base.OnCellFormatting(e);
            ValueItems items;
            if (e.ColumnIndex >= 0 && valueItems.TryGetValue(base.Columns[e.ColumnIndex], out items) && items.Translate && e.Value != null)
                foreach (ValueItem item in items.Values)
                    if (string.Equals(Convert.ToString(e.Value), item.Value, StringComparison.OrdinalIgnoreCase))
                    {
                        e.Value = item.DisplayValue;
                        e.FormattingApplied = true;
                    }
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            DataGridViewColumn column = base.Columns[e.ColumnIndex];
            if (FetchRowStyles) FetchRowStyle?.Invoke(this, new FetchRowStyleEventArgs(e.RowIndex, new Style(e.CellStyle)));
            if (fetchStyle.Contains(column)) FetchCellStyle?.Invoke(this, new FetchCellStyleEventArgs(new C1DisplayColumn(this, column), e.ColumnIndex, e.RowIndex, new Style(e.CellStyle)));
            if (formatText.Contains(column) && FormatText != null)
            {
                FormatTextEventArgs args = new FormatTextEventArgs(new C1DataColumn(this, column), e.ColumnIndex, e.RowIndex, Convert.ToString(e.Value));
                FormatText(this, args);
                e.Value = args.Value;
                e.FormattingApplied = true;
            }
        }

        /// <summary>The selected rows changed (raised after the change; Cancel is not read).</summary>
        public event EventHandler<CancelEventArgs> SelChange;

        /// <summary>The current cell moved to another row or column.</summary>
        public event EventHandler<RowColChangeEventArgs> RowColChange;

        private int lastRow = -1, lastCol = -1;

        protected override void OnSelectionChanged(EventArgs e)
        {
            base.OnSelectionChanged(e);
            SelChange?.Invoke(this, new CancelEventArgs());
        }

        protected override void OnCurrentCellChanged(EventArgs e)
        {
            base.OnCurrentCellChanged(e);
            RowColChange?.Invoke(this, new RowColChangeEventArgs(lastRow, lastCol));
            lastRow = CurrentCell != null ? CurrentCell.RowIndex : -1;
            lastCol = CurrentCell != null ? CurrentCell.ColumnIndex : -1;
        }

        // The grid does not group rows, so every row is a data row and there is nothing to expand.
        public void ExpandGroupRow(int row) { }
        public void CollapseGroupRow(int row) { }

        protected override void OnColumnAdded(DataGridViewColumnEventArgs e)
        {
            base.OnColumnAdded(e);
            e.Column.SortMode = allowSort ? DataGridViewColumnSortMode.Automatic : DataGridViewColumnSortMode.Programmatic;
        }

        protected override void OnDataBindingComplete(DataGridViewBindingCompleteEventArgs e)
        {
            base.OnDataBindingComplete(e);
            FitLastColumn();
        }

        protected override void OnColumnWidthChanged(DataGridViewColumnEventArgs e)
        {
            base.OnColumnWidthChanged(e);
            FitLastColumn();
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            FitLastColumn();
            if (pendingRow >= 0 && DisplayedRowCount(false) > 0) Row = Math.Min(pendingRow, Rows.Count - 1);
        }

        private void ApplyColumnModes()
        {
            foreach (DataGridViewColumn c in base.Columns)
                c.SortMode = allowSort ? DataGridViewColumnSortMode.Automatic : DataGridViewColumnSortMode.Programmatic;
            FitLastColumn();
        }

        private bool fitting;

        /// <summary>ExtendRightColumn: the last column takes the width that the others leave.</summary>
        private void FitLastColumn()
        {
            if (!extendRightColumn || fitting) return;
            List<DataGridViewColumn> visible = GridColumns.Where(c => c.Visible).OrderBy(c => c.DisplayIndex).ToList();
            if (visible.Count == 0) return;
            DataGridViewColumn last = visible[visible.Count - 1];
            // room is kept for the vertical scroll bar, so that the columns never need a horizontal one
            int width = ClientSize.Width
                - (BorderStyle == BorderStyle.Fixed3D ? 4 : BorderStyle == BorderStyle.FixedSingle ? 2 : 0)
                - (RowHeadersVisible ? RowHeadersWidth : 0)
                - SystemInformation.VerticalScrollBarWidth
                - visible.Take(visible.Count - 1).Sum(c => c.Width);
            if (width <= last.MinimumWidth || width == last.Width) return;
            fitting = true;
            try { last.Width = width; }
            finally { fitting = false; }
        }

        private int FirstVisibleColumn()
        {
            DataGridViewColumn c = GridColumns.Where(col => col.Visible).OrderBy(col => col.DisplayIndex).FirstOrDefault();
            return c != null ? c.Index : -1;
        }

        /// <summary>The grid's column with that data field, name or caption (letter case ignored).</summary>
        internal DataGridViewColumn FindColumn(string name)
        {
            foreach (DataGridViewColumn c in base.Columns)
                if (string.Equals(c.DataPropertyName, name, StringComparison.OrdinalIgnoreCase)
                    || string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase)
                    || string.Equals(c.HeaderText, name, StringComparison.OrdinalIgnoreCase))
                    return c;
            // Before the grid is first bound, a column named is one of the designer's (its layout, the
            // PropBag, is not to be had): it is kept with its settings for the field of that name
            if (DataSource == null)
            {
                DataGridViewColumn c = designed.FirstOrDefault(d => string.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase));
                if (c == null) designed.Add(c = new DataGridViewTextBoxColumn { Name = name });
                return c;
            }
            throw new ArgumentException("No column named '" + name + "'.", nameof(name));
        }

        private readonly List<DataGridViewColumn> designed = new List<DataGridViewColumn>();

        internal IEnumerable<DataGridViewColumn> GridColumns => base.Columns.Cast<DataGridViewColumn>();

        internal int DataRowCount => Rows.Count - (NewRowIndex >= 0 ? 1 : 0);

        internal readonly Dictionary<DataGridViewColumn, string> filterText = new Dictionary<DataGridViewColumn, string>();

        /// <summary>With the split's filter on, the bound DataView shows the rows whose columns start with their filter text.</summary>
        internal void ApplyFilter()
        {
            System.Data.DataView view = DataSource as System.Data.DataView ?? (DataSource as System.Data.DataTable)?.DefaultView;
            if (view == null) return;
            List<string> parts = new List<string>();
            if (splits[0].FilterActive)
                foreach (KeyValuePair<DataGridViewColumn, string> f in filterText)
                    if (!string.IsNullOrEmpty(f.Value))
                        parts.Add("Convert([" + f.Key.DataPropertyName + "], 'System.String') LIKE '" + f.Value.Replace("'", "''") + "*'");
            view.RowFilter = string.Join(" AND ", parts);
        }
    }

    public class SplitCollection : IEnumerable
    {
        private readonly Split split;
        internal SplitCollection(Split split) { this.split = split; }

        public int Count => 1;

        public Split this[int index]
        {
            get
            {
                if (index != 0) throw new ArgumentOutOfRangeException(nameof(index));
                return split;
            }
        }

        public IEnumerator GetEnumerator() { yield return split; }
    }

    /// <summary>A view of the grid's columns and rows; the grid has this one.</summary>
    public class Split
    {
        private readonly C1TrueDBGrid grid;

        internal Split(C1TrueDBGrid grid)
        {
            this.grid = grid;
            DisplayColumns = new C1DisplayColumnCollection(grid);
            Rows = new ViewRowCollection(grid);
        }

        public string Name { get; set; } = "Split0";

        /// <summary>The split's caption (079's alerts grids), kept.</summary>
        public string Caption { get; set; }

        /// <summary>The split's size; the one split fills the grid whatever it holds.</summary>
        public int SplitSize { get; set; }

        public C1DisplayColumnCollection DisplayColumns { get; }

        public ViewRowCollection Rows { get; }

        /// <summary>Rows are filtered by the columns' FilterText (on the bound DataView).</summary>
        public bool FilterActive
        {
            get => filterActive;
            set { filterActive = value; grid.ApplyFilter(); }
        }
        private bool filterActive;
        public bool AllowRowSelect { get; set; } = true;

        public bool AllowColMove
        {
            get => grid.AllowColMove;
            set => grid.AllowColMove = value;
        }

        public ScrollBar HScrollBar => grid.HorizontalBar;

        /// <summary>The split's cells' style (the grid's default cell style).</summary>
        public Style Style => new Style(grid.DefaultCellStyle);
    }

    public class C1DisplayColumnCollection : IEnumerable
    {
        private readonly C1TrueDBGrid grid;
        internal C1DisplayColumnCollection(C1TrueDBGrid grid) { this.grid = grid; }

        public int Count => grid.ColumnCount;

        public C1DisplayColumn this[int index] => new C1DisplayColumn(grid, grid.GridColumns.ElementAt(index));

        public C1DisplayColumn this[string name] => new C1DisplayColumn(grid, grid.FindColumn(name));

        public IEnumerator GetEnumerator() => grid.GridColumns.Select(c => new C1DisplayColumn(grid, c)).ToList().GetEnumerator();
    }

    /// <summary>How a column is shown: a view of one DataGridView column.</summary>
    public class C1DisplayColumn
    {
        private readonly C1TrueDBGrid grid;
        private readonly DataGridViewColumn column;

        internal C1DisplayColumn(C1TrueDBGrid grid, DataGridViewColumn column)
        {
            this.grid = grid;
            this.column = column;
            DataColumn = new C1DataColumn(grid, column);
        }

        public string Name => column.HeaderText;

        /// <summary>The column's width; one narrower than DataGridView allows (0) gets its narrowest, 2.</summary>
        public int Width
        {
            get => column.Width;
            set
            {
                if (value < column.MinimumWidth) column.MinimumWidth = Math.Max(2, value);
                column.Width = Math.Max(2, value);
            }
        }

        public bool Locked
        {
            get => column.ReadOnly;
            set => column.ReadOnly = value;
        }

        public bool Visible
        {
            get => column.Visible;
            set => column.Visible = value;
        }

        public Style Style => new Style(column.DefaultCellStyle);

        public Style HeadingStyle => new Style(column.HeaderCell.Style);

        public C1DataColumn DataColumn { get; }

        /// <summary>Whether the column's cells show a drop-down button (079's frmEliteSettings), kept.</summary>
        public bool Button { get; set; }

        /// <summary>The grid's FetchCellStyle gives this column's cells their style.</summary>
        public bool FetchStyle
        {
            get => grid.fetchStyle.Contains(column);
            set { if (value) grid.fetchStyle.Add(column); else grid.fetchStyle.Remove(column); }
        }

        /// <summary>The grid's OwnerDrawCell draws this column's cells.</summary>
        public bool OwnerDraw
        {
            get => grid.ownerDrawn.Contains(column);
            set { if (value) grid.ownerDrawn.Add(column); else grid.ownerDrawn.Remove(column); }
        }

        /// <summary>Whether equal neighbouring values show as one cell (kept; each cell is drawn).</summary>
        public ColumnMergeEnum Merge { get; set; }

        public override string ToString() => Name;
    }

    /// <summary>A column's data: a view of one DataGridView column.</summary>
    public class C1DataColumn
    {
        private readonly C1TrueDBGrid grid;
        private readonly DataGridViewColumn column;

        internal C1DataColumn(C1TrueDBGrid grid, DataGridViewColumn column)
        {
            this.grid = grid;
            this.column = column;
        }

        public object CellValue(int row) => grid.Rows[row].Cells[column.Index].Value;

        /// <summary>The cell's value in that row as the grid shows it.</summary>
        public string CellText(int row) => Convert.ToString(grid.Rows[row].Cells[column.Index].FormattedValue);

        /// <summary>The data source's field the column shows.</summary>
        public string DataField
        {
            get => column.DataPropertyName;
            set => column.DataPropertyName = value;
        }

        /// <summary>The column's heading.</summary>
        public string Caption
        {
            get => column.HeaderText;
            set => column.HeaderText = value;
        }

        /// <summary>The column's value in the current row: while its cell is edited, the edited value
        /// (which BeforeColUpdate may replace before it is written); else the cell's.</summary>
        public object Value
        {
            get
            {
                DataGridViewCell cell = grid.CurrentCell;
                if (grid.IsCurrentCellInEditMode && cell != null && cell.ColumnIndex == column.Index)
                    return cell.EditedFormattedValue;
                return CellValue(grid.Row);
            }
            set
            {
                DataGridViewCell cell = grid.CurrentCell;
                if (grid.IsCurrentCellInEditMode && cell != null && cell.ColumnIndex == column.Index)
                {
                    if (grid.EditingControl != null) { grid.EditingControl.Text = Convert.ToString(value); return; }
                    if (cell is IDataGridViewEditingCell) { ((IDataGridViewEditingCell)cell).EditingCellFormattedValue = value; return; }
                }
                grid.Rows[grid.Row].Cells[column.Index].Value = value;
            }
        }

        /// <summary>A value the caller keeps with the column.</summary>
        public object Tag
        {
            get => column.Tag;
            set => column.Tag = value;
        }

        /// <summary>The text the split's filter matches this column's values against.</summary>
        public string FilterText
        {
            get { string s; return grid.filterText.TryGetValue(column, out s) ? s : ""; }
            set { grid.filterText[column] = value; grid.ApplyFilter(); }
        }

        /// <summary>The column's value in the current row, as text; set, it is the text being edited (or the cell's value).</summary>
        public string Text
        {
            get => grid.IsCurrentCellInEditMode && grid.CurrentCell.ColumnIndex == column.Index && grid.EditingControl != null
                ? grid.EditingControl.Text : Convert.ToString(CellValue(grid.Row));
            set
            {
                if (grid.IsCurrentCellInEditMode && grid.CurrentCell.ColumnIndex == column.Index && grid.EditingControl != null)
                    grid.EditingControl.Text = value;
                else
                    grid.Rows[grid.Row].Cells[column.Index].Value = value;
            }
        }

        /// <summary>How values are shown: a .NET format, or VB's named ones ("Short Time" ...).</summary>
        public string NumberFormat
        {
            get => grid.formatText.Contains(column) ? "FormatText Event" : column.DefaultCellStyle.Format;
            set
            {
                if (value == "FormatText Event") grid.formatText.Add(column); else grid.formatText.Remove(column);
                switch (value)
                {
                    case "FormatText Event": break;
                    case "Short Time": column.DefaultCellStyle.Format = "t"; break;
                    case "Long Time": column.DefaultCellStyle.Format = "T"; break;
                    case "Short Date": column.DefaultCellStyle.Format = "d"; break;
                    case "General Date": column.DefaultCellStyle.Format = "G"; break;
                    case "Currency": column.DefaultCellStyle.Format = "C"; break;
                    case "Percent": column.DefaultCellStyle.Format = "P"; break;
                    default: column.DefaultCellStyle.Format = value; break;
                }
            }
        }

        /// <summary>The values that the column shows as other text (with Translate).</summary>
        public ValueItems ValueItems
        {
            get
            {
                ValueItems items;
                if (!grid.valueItems.TryGetValue(column, out items)) grid.valueItems[column] = items = new ValueItems();
                return items;
            }
        }

        /// <summary>The sort mark shown in the column's heading (the data is sorted by its source).</summary>
        public SortDirEnum SortDirection
        {
            get
            {
                switch (column.HeaderCell.SortGlyphDirection)
                {
                    case SortOrder.Ascending: return SortDirEnum.Ascending;
                    case SortOrder.Descending: return SortDirEnum.Descending;
                    default: return SortDirEnum.None;
                }
            }
            set
            {
                foreach (DataGridViewColumn c in grid.GridColumns)
                    c.HeaderCell.SortGlyphDirection = SortOrder.None;
                column.HeaderCell.SortGlyphDirection =
                    value == SortDirEnum.Ascending ? SortOrder.Ascending :
                    value == SortDirEnum.Descending ? SortOrder.Descending : SortOrder.None;
            }
        }
    }

    public class C1DataColumnCollection
    {
        private readonly C1TrueDBGrid grid;
        internal C1DataColumnCollection(C1TrueDBGrid grid) { this.grid = grid; }

        public C1DataColumn this[string name] => new C1DataColumn(grid, grid.FindColumn(name));

        public C1DataColumn this[int index] => new C1DataColumn(grid, grid.GridColumns.ElementAt(index));

        public int Count => grid.ColumnCount;
    }

    /// <summary>Colours of a column's cells or heading.</summary>
    public class Style
    {
        private readonly DataGridViewCellStyle style;
        internal Style(DataGridViewCellStyle style) { this.style = style; }

        public Color BackColor
        {
            get => style.BackColor;
            set => style.BackColor = value;
        }

        public Color ForeColor
        {
            get => style.ForeColor;
            set => style.ForeColor = value;
        }

        /// <summary>A picture shown beside the text (kept with the cell style; the DataGridView draws none).</summary>
        public Image ForegroundImage
        {
            get => (style.Tag as Picture)?.Image;
            set => Pic().Image = value;
        }

        public ForeGroundPicturePositionEnum ForeGroundPicturePosition
        {
            get => (style.Tag as Picture)?.Position ?? ForeGroundPicturePositionEnum.LeftOfText;
            set => Pic().Position = value;
        }

        private Picture Pic() => (Picture)(style.Tag = style.Tag as Picture ?? new Picture());

        private class Picture
        {
            public Image Image;
            public ForeGroundPicturePositionEnum Position;
        }

        public Font Font
        {
            get => style.Font ?? Control.DefaultFont;
            set => style.Font = value;
        }

        public AlignHorzEnum HorizontalAlignment
        {
            get => style.Alignment == DataGridViewContentAlignment.MiddleCenter ? AlignHorzEnum.Center :
                   style.Alignment == DataGridViewContentAlignment.MiddleRight ? AlignHorzEnum.Far :
                   style.Alignment == DataGridViewContentAlignment.MiddleLeft ? AlignHorzEnum.Near : AlignHorzEnum.General;
            set => style.Alignment = value == AlignHorzEnum.Center ? DataGridViewContentAlignment.MiddleCenter :
                   value == AlignHorzEnum.Far ? DataGridViewContentAlignment.MiddleRight :
                   value == AlignHorzEnum.Near ? DataGridViewContentAlignment.MiddleLeft : DataGridViewContentAlignment.NotSet;
        }
    }

    public class ViewRowCollection
    {
        private readonly C1TrueDBGrid grid;
        internal ViewRowCollection(C1TrueDBGrid grid) { this.grid = grid; }

        public int Count => grid.DataRowCount;

        public ViewRow this[int index]
        {
            get
            {
                if (index < 0 || index >= Count) throw new ArgumentOutOfRangeException(nameof(index));
                return new ViewRow(grid.Rows[index]);
            }
        }
    }

    public class ViewRow
    {
        private readonly DataGridViewRow row;
        internal ViewRow(DataGridViewRow row) { this.row = row; }

        public RowTypeEnum RowType => RowTypeEnum.DataRow;

        public bool Visible => row.Visible;
    }

    /// <summary>The selected rows' indexes, lowest first, read from and written to the DataGridView's selection.</summary>
    public class SelectedRowCollection
    {
        private readonly C1TrueDBGrid grid;
        internal SelectedRowCollection(C1TrueDBGrid grid) { this.grid = grid; }

        private List<int> Indexes()
        {
            List<int> rows = new List<int>();
            foreach (DataGridViewRow r in ((DataGridView)grid).SelectedRows)
                rows.Add(r.Index);
            rows.Sort();
            return rows;
        }

        public int Count => ((DataGridView)grid).SelectedRows.Count;

        public int this[int index] => Indexes()[index];

        public int IndexOf(int row) => Indexes().IndexOf(row);

        public int Add(int row)
        {
            // A row no longer in the grid (deleted meanwhile) is not selected
            if (row < 0 || row >= grid.Rows.Count) return -1;
            grid.Choose(() => grid.Rows[row].Selected = true);
            return IndexOf(row);
        }

        public void RemoveAt(int index) => grid.Choose(() => grid.Rows[Indexes()[index]].Selected = false);

        public void Clear() => grid.Choose(() => ((DataGridView)grid).ClearSelection());
    }

    public class BeforeColUpdateEventArgs : EventArgs
    {
        public BeforeColUpdateEventArgs(C1DisplayColumn column) { Column = column; }

        public BeforeColUpdateEventArgs(C1DisplayColumn column, int colIndex, object oldValue) { Column = column; ColIndex = colIndex; OldValue = oldValue; }

        public C1DisplayColumn Column { get; }

        public int ColIndex { get; }

        /// <summary>The column's value before the edit.</summary>
        public object OldValue { get; }

        public bool Cancel { get; set; }
    }

    public class ColEventArgs : EventArgs
    {
        public ColEventArgs(C1DisplayColumn column, int colIndex) { Column = column; ColIndex = colIndex; }

        public C1DisplayColumn Column { get; }

        public int ColIndex { get; }
    }

    /// <summary>A row's style: the row (of the grid) and the style its cells are drawn with.</summary>
    public class FetchRowStyleEventArgs : EventArgs
    {
        public FetchRowStyleEventArgs(int row, Style cellStyle) { Row = row; CellStyle = cellStyle; }

        public int Row { get; }

        public Style CellStyle { get; }
    }

    /// <summary>A cell's style: its column, row and the style it is drawn with.</summary>
    public class FetchCellStyleEventArgs : EventArgs
    {
        public FetchCellStyleEventArgs(C1DisplayColumn column, int col, int row, Style cellStyle) { Column = column; Col = col; Row = row; CellStyle = cellStyle; }

        public C1DisplayColumn Column { get; }

        public int Col { get; }

        public int Row { get; }

        public Style CellStyle { get; }
    }

    /// <summary>A cell's text: its column, row and value, which the handler may replace.</summary>
    public class FormatTextEventArgs : EventArgs
    {
        public FormatTextEventArgs(C1DataColumn column, int colIndex, int row, string value) { Column = column; ColIndex = colIndex; Row = row; Value = value; }

        public C1DataColumn Column { get; }

        public int ColIndex { get; }

        public int Row { get; }

        public string Value { get; set; }
    }

    /// <summary>A cell to draw: its place, row, column, text and style; Handled when the handler drew it.</summary>
    public class OwnerDrawCellEventArgs : EventArgs
    {
        public OwnerDrawCellEventArgs(Graphics graphics, RectangleF cellRect, int row, int col, C1DisplayColumn column, string text, Style style)
        {
            Graphics = graphics; CellRect = cellRect; Row = row; Col = col; Column = column; Text = text; Style = style;
        }

        public Graphics Graphics { get; }
        public RectangleF CellRect { get; }
        public int Row { get; }
        public int Col { get; }
        public C1DisplayColumn Column { get; }
        public string Text { get; set; }
        public Style Style { get; }
        public bool Handled { get; set; }
    }

    /// <summary>The tip wanted for a cell.</summary>
    public class FetchCellTipsEventArgs : EventArgs
    {
        public FetchCellTipsEventArgs(C1DisplayColumn column, int row, int colIndex) { Column = column; Row = row; ColIndex = colIndex; }

        public C1DisplayColumn Column { get; }
        public int Row { get; }
        public int ColIndex { get; }
        public object CellTip { get; set; }
    }

    public class CancelEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
    }

    public class RowColChangeEventArgs : EventArgs
    {
        public RowColChangeEventArgs(int lastRow, int lastCol) { LastRow = lastRow; LastCol = lastCol; }

        public int LastRow { get; }

        public int LastCol { get; }
    }

    /// <summary>The print and preview settings the designer sets (the grid prints nothing).</summary>
    public class PrintInfo
    {
        public System.Drawing.Printing.PageSettings PageSettings { get; set; }
        public Point Location { get; set; }
        public Size Size { get; set; }
        public double ZoomFactor { get; set; }
    }

    /// <summary>A value of a column and the text shown for it.</summary>
    public class ValueItem
    {
        public ValueItem() { }

        public ValueItem(string value, object displayValue) { Value = value; DisplayValue = displayValue; }

        public string Value { get; set; }

        public object DisplayValue { get; set; }
    }

    public class ValueItems
    {
        public bool Translate { get; set; }

        public List<ValueItem> Values { get; } = new List<ValueItem>();

        /// <summary>How the values are offered (a combo box ...), kept.</summary>
        public PresentationEnum Presentation { get; set; }
    }

    public enum PresentationEnum { Normal, RadioButton, ComboBox, SortedComboBox, CheckBox }
}
