// Replacement for the Janus GridEX control, which is not to be had here: the members that the
// plug-in uses, handed on to a WinForms DataGridView. Rows of the bound DataTable are shown in
// the order of RootTable.SortKeys; edits of the current row are held in the DataRow's proposed
// version until the row is left, the grid loses the focus or the row's EndEdit is called; then
// UpdatingRecord is raised and the row is written to the table.
namespace Janus.Windows.GridEX
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Linq;
    using System.Windows.Forms;

    public enum EditType
    {
        TextBox,
        NoEdit,
        Combo
    }

    public enum ButtonStyle
    {
        NoButton,
        AlwaysVisible
    }

    public enum CellButtonDisplayMode
    {
        PictureAndImage
    }

    public enum SortOrder
    {
        Ascending,
        Descending
    }

    public delegate void ColumnActionEventHandler(object sender, ColumnActionEventArgs e);

    public class ColumnActionEventArgs : EventArgs
    {
        public ColumnActionEventArgs(GridEXColumn column)
        {
            Column = column;
        }

        public GridEXColumn Column { get; private set; }
    }

    public class GridEXValueListItem
    {
        public GridEXValueListItem(object value, string text)
        {
            Value = value;
            Text = text;
        }

        public object Value { get; private set; }

        public string Text { get; private set; }
    }

    public class GridEXValueListItemCollection : List<GridEXValueListItem>
    {
        /// <summary>Sorts the items by their text.</summary>
        public new void Sort()
        {
            Sort((a, b) => string.Compare(a.Text, b.Text, StringComparison.CurrentCulture));
        }
    }

    public class GridEXColumn
    {
        private readonly GridEX grid;
        private string caption;
        private int width = 100;
        private bool visible = true;
        private EditType editType;
        private ButtonStyle buttonStyle;

        internal GridEXColumn(GridEX grid, int index, string caption)
        {
            this.grid = grid;
            Index = index;
            this.caption = caption;
        }

        public int Index { get; private set; }

        public GridEXValueListItemCollection ValueList { get; } = new GridEXValueListItemCollection();

        public bool HasValueList { get; set; }

        public bool LimitToList { get; set; }

        public CellButtonDisplayMode ButtonDisplayMode { get; set; }

        public string Caption
        {
            get { return caption; }
            set { caption = value; grid.Render(); }
        }

        public int Width
        {
            get { return width; }
            set { width = value; grid.Render(); }
        }

        public bool Visible
        {
            get { return visible; }
            set { visible = value; grid.Render(); }
        }

        public EditType EditType
        {
            get { return editType; }
            set { editType = value; grid.Render(); }
        }

        public ButtonStyle ButtonStyle
        {
            get { return buttonStyle; }
            set { buttonStyle = value; grid.Render(); }
        }

        internal string Display(object value)
        {
            if (value == null || value is DBNull)
            {
                return null;
            }
            GridEXValueListItem item = HasValueList ? ValueList.FirstOrDefault(i => Convert.ToString(i.Value) == Convert.ToString(value)) : null;
            return item != null ? item.Text : Convert.ToString(value);
        }
    }

    public class GridEXSortKey
    {
        public GridEXSortKey(GridEXColumn column, SortOrder sortOrder)
        {
            Column = column;
            SortOrder = sortOrder;
        }

        public GridEXColumn Column { get; private set; }

        public SortOrder SortOrder { get; private set; }
    }

    public class GridEXSortKeyCollection : List<GridEXSortKey>
    {
        private readonly GridEX grid;

        internal GridEXSortKeyCollection(GridEX grid)
        {
            this.grid = grid;
        }

        public new void Add(GridEXSortKey key)
        {
            base.Add(key);
            grid.Refill();
        }
    }

    public class GridEXTable
    {
        internal GridEXTable(GridEX grid, IEnumerable<GridEXColumn> columns)
        {
            Columns = columns.ToList();
            SortKeys = new GridEXSortKeyCollection(grid);
        }

        public List<GridEXColumn> Columns { get; private set; }

        public GridEXSortKeyCollection SortKeys { get; private set; }
    }

    public class GridEXCell
    {
        private readonly DataRow row;
        private readonly int index;

        internal GridEXCell(DataRow row, int index)
        {
            this.row = row;
            this.index = index;
        }

        public object Value
        {
            get { return row[index]; }
            set { GridEX.Write(row, index, value); }
        }
    }

    public class GridEXRow
    {
        private readonly GridEX grid;
        private readonly DataRow row;

        internal GridEXRow(GridEX grid, DataRow row)
        {
            this.grid = grid;
            this.row = row;
        }

        /// <summary>The place where the row is shown.</summary>
        public int Position
        {
            get { return grid.Shown.IndexOf(row); }
        }

        /// <summary>The index of the row's record in the data table.</summary>
        public int RowIndex
        {
            get { return row.Table.Rows.IndexOf(row); }
        }

        public GridEXCell[] Cells
        {
            get { return Enumerable.Range(0, row.Table.Columns.Count).Select(i => new GridEXCell(row, i)).ToArray(); }
        }

        public void BeginEdit()
        {
            row.BeginEdit();
        }

        public void EndEdit()
        {
            grid.Commit(row);
            grid.Refill();
        }
    }

    public class GridEX : UserControl, ISupportInitialize
    {
        internal List<DataRow> Shown = new List<DataRow>();
        private readonly DataGridView view = new DataGridView
        {
            Dock = DockStyle.Fill,
            AllowUserToAddRows = false,
            AllowUserToDeleteRows = false,
            RowHeadersVisible = false,
            MultiSelect = false
        };
        private DataTable table;
        private int current = -1;
        private bool rendering;

        public GridEX()
        {
            Controls.Add(view);
            view.DataError += (sender, e) => e.ThrowException = false;
            view.CurrentCellChanged += View_CurrentCellChanged;
            view.CellValueChanged += View_CellValueChanged;
            view.CellContentClick += View_CellContentClick;
        }

        public event ColumnActionEventHandler CellValueChanged;

        public event ColumnActionEventHandler ColumnButtonClick;

        public event CancelEventHandler UpdatingRecord;

        public object DataSource { get; set; }

        public string DataMember { get; set; }

        public GridEXTable RootTable { get; private set; }

        /// <summary>
        /// Only stored: headers never sort here, because Render makes every column NotSortable,
        /// whereas the Janus grid sorts by a column when its header is clicked while this is true.
        /// </summary>
        public bool AutomaticSort { get; set; }

        public bool ColumnAutoResize
        {
            get { return view.AutoSizeColumnsMode == DataGridViewAutoSizeColumnsMode.Fill; }
            set { view.AutoSizeColumnsMode = value ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None; }
        }

        public bool AllowCardSizing { get; set; }

        public bool AllowColumnDrag { get; set; }

        /// <summary>
        /// Only stored: this stub never shows a group-by box, whereas the Janus grid shows one
        /// above its rows when this is true.
        /// </summary>
        public bool GroupByBoxVisible { get; set; }

        public int RowCount
        {
            get { return Shown.Count; }
        }

        private DataRow CurrentRow
        {
            get { return current >= 0 && current < Shown.Count ? Shown[current] : null; }
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        /// <summary>Makes one column for each column of the bound table and shows its rows.</summary>
        public void RetrieveStructure()
        {
            table = DataSource as DataTable ?? ((DataSet)DataSource).Tables[DataMember];
            RootTable = new GridEXTable(this, table.Columns.Cast<DataColumn>().Select(c => new GridEXColumn(this, c.Ordinal, c.ColumnName)));
            current = -1;
            Refill();
        }

        public GridEXRow GetRow()
        {
            return CurrentRow == null ? null : new GridEXRow(this, CurrentRow);
        }

        public GridEXRow GetRow(int position)
        {
            return new GridEXRow(this, Shown[position]);
        }

        public GridEXRow[] GetRows()
        {
            return Shown.Select(r => new GridEXRow(this, r)).ToArray();
        }

        public object GetValue(int column)
        {
            return CurrentRow[column];
        }

        public void SetValue(int column, object value)
        {
            Write(CurrentRow, column, value);
            ShowRow(current);
            CellValueChanged?.Invoke(this, new ColumnActionEventArgs(RootTable.Columns[column]));
        }

        internal static void Write(DataRow row, int column, object value)
        {
            if (!row.HasVersion(DataRowVersion.Proposed))
            {
                row.BeginEdit();
            }
            row[column] = value ?? DBNull.Value;
        }

        /// <summary>Writes a row's edits to the table, after UpdatingRecord with the row current.</summary>
        internal void Commit(DataRow row)
        {
            if (row == null || !row.HasVersion(DataRowVersion.Proposed))
            {
                return;
            }
            int saved = current;
            current = Shown.IndexOf(row);
            CancelEventArgs e = new CancelEventArgs();
            UpdatingRecord?.Invoke(this, e);
            current = saved;
            if (e.Cancel)
            {
                row.CancelEdit();
            }
            else
            {
                row.EndEdit();
            }
            ShowRow(Shown.IndexOf(row));
        }

        /// <summary>Puts the rows in the order of the sort keys; the current row stays on its record.</summary>
        internal void Refill()
        {
            DataRow keep = CurrentRow;
            IEnumerable<DataRow> rows = table.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted);
            IOrderedEnumerable<DataRow> sorted = rows.OrderBy(r => 0);
            Comparer<object> comparer = Comparer<object>.Create((a, b) => a is DBNull ? (b is DBNull ? 0 : -1) : b is DBNull ? 1 : System.Collections.Comparer.Default.Compare(a, b));
            foreach (GridEXSortKey key in RootTable.SortKeys)
            {
                int index = key.Column.Index;
                sorted = key.SortOrder == SortOrder.Ascending ? sorted.ThenBy(r => r[index], comparer) : sorted.ThenByDescending(r => r[index], comparer);
            }
            Shown = sorted.ToList();
            current = keep != null ? Shown.IndexOf(keep) : Shown.Count > 0 ? 0 : -1;
            Render();
        }

        internal void Render()
        {
            if (RootTable == null)
            {
                return;
            }
            rendering = true;
            view.Columns.Clear();
            foreach (GridEXColumn column in RootTable.Columns)
            {
                DataGridViewColumn shownColumn = new DataGridViewTextBoxColumn();
                if (column.EditType == EditType.Combo && column.HasValueList)
                {
                    DataGridViewComboBoxColumn combo = new DataGridViewComboBoxColumn();
                    combo.Items.AddRange(column.ValueList.Select(i => i.Text).ToArray());
                    shownColumn = combo;
                }
                shownColumn.HeaderText = column.Caption;
                shownColumn.Width = column.Width;
                shownColumn.Visible = column.Visible;
                shownColumn.ReadOnly = column.EditType == EditType.NoEdit;
                shownColumn.SortMode = DataGridViewColumnSortMode.NotSortable;
                shownColumn.Tag = column;
                view.Columns.Add(shownColumn);
                if (column.ButtonStyle == ButtonStyle.AlwaysVisible)
                {
                    view.Columns.Add(new DataGridViewButtonColumn { Text = "...", UseColumnTextForButtonValue = true, Width = 30, Visible = column.Visible, Tag = column });
                }
            }
            for (int position = 0; position < Shown.Count; position++)
            {
                view.Rows.Add();
                ShowRow(position);
            }
            DataGridViewColumn first = view.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.Visible);
            if (current >= 0 && first != null)
            {
                view.CurrentCell = view[first.Index, current];
            }
            rendering = false;
        }

        private void ShowRow(int position)
        {
            bool wasRendering = rendering;
            rendering = true;
            foreach (DataGridViewColumn shownColumn in view.Columns)
            {
                if (position < 0 || position >= view.Rows.Count || shownColumn is DataGridViewButtonColumn)
                {
                    continue;
                }
                string text = ((GridEXColumn)shownColumn.Tag).Display(Shown[position][((GridEXColumn)shownColumn.Tag).Index]);
                DataGridViewCell cell = view[shownColumn.Index, position];
                DataGridViewComboBoxColumn combo = shownColumn as DataGridViewComboBoxColumn;
                bool asCombo = combo != null && (text == null || combo.Items.Contains(text));
                if (combo != null && asCombo != cell is DataGridViewComboBoxCell && cell != view.CurrentCell)
                {
                    cell = asCombo ? (DataGridViewCell)combo.CellTemplate.Clone() : new DataGridViewTextBoxCell();
                    view.Rows[position].Cells[shownColumn.Index] = cell;
                }
                cell.Value = text;
            }
            rendering = wasRendering;
        }

        private void View_CurrentCellChanged(object sender, EventArgs e)
        {
            if (!rendering && view.CurrentCell != null)
            {
                MoveTo(view.CurrentCell.RowIndex);
            }
        }

        private void MoveTo(int position)
        {
            if (position != current)
            {
                Commit(CurrentRow);
                current = position;
            }
        }

        private void View_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (rendering || e.RowIndex < 0 || view.Columns[e.ColumnIndex] is DataGridViewButtonColumn)
            {
                return;
            }
            GridEXColumn column = (GridEXColumn)view.Columns[e.ColumnIndex].Tag;
            string text = Convert.ToString(view[e.ColumnIndex, e.RowIndex].Value);
            object value = text;
            if (text == "")
            {
                value = DBNull.Value;
            }
            else if (column.HasValueList)
            {
                GridEXValueListItem item = column.ValueList.FirstOrDefault(i => i.Text == text);
                if (item == null && column.LimitToList)
                {
                    ShowRow(e.RowIndex);
                    return;
                }
                value = item != null ? item.Value : text;
            }
            current = e.RowIndex;
            SetValue(column.Index, value);
        }

        private void View_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && view.Columns[e.ColumnIndex] is DataGridViewButtonColumn)
            {
                MoveTo(e.RowIndex);
                ColumnButtonClick?.Invoke(this, new ColumnActionEventArgs((GridEXColumn)view.Columns[e.ColumnIndex].Tag));
            }
        }

        protected override void OnLeave(EventArgs e)
        {
            view.EndEdit();
            Commit(CurrentRow);
            base.OnLeave(e);
        }
    }
}
