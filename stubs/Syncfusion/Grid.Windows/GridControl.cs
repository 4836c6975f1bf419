// Stand-in for Syncfusion.Windows.Forms.Grid.GridControl (a grid holding its own cells) and
// GridDataBoundGrid (a grid showing a list such as a DataView), with the data binder, bound columns,
// the filter bar and the row filter parser.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Text;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridControl : GridControlBase
    {
        public GridControl() : base(new GridModel()) { }
    }

    /// <summary>A column of a bound grid: the list property it shows, its header text and style.</summary>
    public class GridBoundColumn
    {
        public GridBoundColumn() { }
        public GridBoundColumn(string mappingName) { MappingName = mappingName; HeaderText = mappingName; }
        public string MappingName { get; set; }
        public string HeaderText { get; set; }
        public GridStyleInfo StyleInfo { get; } = new GridStyleInfo();
        internal PropertyDescriptor Property;
    }

    public class GridBoundColumnsCollection : IEnumerable
    {
        private readonly List<GridBoundColumn> _columns = new List<GridBoundColumn>();
        public int Count => _columns.Count;
        public GridBoundColumn this[int index] => _columns[index];
        public GridBoundColumn this[string mappingName]
        {
            get
            {
                foreach (var c in _columns) if (string.Equals(c.MappingName, mappingName, StringComparison.OrdinalIgnoreCase)) return c;
                return null;
            }
        }
        internal void Add(GridBoundColumn c) => _columns.Add(c);
        internal void Clear() => _columns.Clear();
        internal int IndexOf(GridBoundColumn c) => _columns.IndexOf(c);
        public IEnumerator GetEnumerator() => _columns.GetEnumerator();
    }

    /// <summary>Connects a bound grid model with its list: columns, rows and editing.</summary>
    public class GridModelDataBinder
    {
        private readonly GridDataBoundGridModel _model;
        internal GridModelDataBinder(GridDataBoundGridModel model) { _model = model; }

        public GridBoundColumnsCollection InternalColumns { get; } = new GridBoundColumnsCollection();
        public IList List { get; internal set; }
        /// <summary>
        /// EnableAddNew is only stored in this stub: SyncCounts never adds a row for new records,
        /// so the grid has exactly one row per list item. In the library, setting it shows an extra
        /// row at the bottom for adding records.
        /// </summary>
        public bool EnableAddNew { get; set; }
        public bool EnableEdit { get; set; } = true;
        public bool OptimizeListChangedEvent { get; set; }

        /// <summary>The index in <see cref="InternalColumns"/> of a grid column (column 1 is field 0).</summary>
        public int ColIndexToField(int colIndex) => colIndex - _model.Cols.HeaderCount - 1;
        public int FieldToColIndex(int field) => field + _model.Cols.HeaderCount + 1;
        internal int RowIndexToPosition(int rowIndex) => rowIndex - _model.Rows.HeaderCount - 1;

        public void EndEdit()
        {
            if (List == null) return;
            foreach (var item in List) if (item is IEditableObject eo) eo.EndEdit();
        }

        internal void Bind(object dataSource, string dataMember)
        {
            if (List is IBindingList old) old.ListChanged -= OnListChanged;
            List = dataSource == null ? null : ListBindingHelper.GetList(dataSource, dataMember ?? "") as IList;
            InternalColumns.Clear();
            if (List != null)
            {
                foreach (PropertyDescriptor p in ListBindingHelper.GetListItemProperties(List))
                {
                    var c = new GridBoundColumn(p.Name) { Property = p };
                    c.StyleInfo.CellValueType = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
                    if (p.IsReadOnly) c.StyleInfo.ReadOnly = true;
                    c.StyleInfo.Model = _model;
                    c.StyleInfo.Changed = _model.OnStylesChanged;
                    InternalColumns.Add(c);
                }
                if (List is IBindingList bl) bl.ListChanged += OnListChanged;
            }
            _model.SyncCounts();
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.PropertyDescriptorAdded || e.ListChangedType == ListChangedType.PropertyDescriptorDeleted || e.ListChangedType == ListChangedType.PropertyDescriptorChanged)
            {
                Bind(_model.DataSource, _model.DataMember);
                return;
            }
            _model.SyncCounts();
        }
    }

    public class GridDataBoundGridModel : GridModel
    {
        private int _extraHeaderRows;
        internal object DataSource;
        internal string DataMember = "";

        public GridDataBoundGridModel()
        {
            Binder = new GridModelDataBinder(this);
            SyncCounts();
        }

        public GridModelDataBinder Binder { get; }
        /// <summary>The current cell of the grid showing this model.</summary>
        public GridCurrentCell CurrentCellInfo => CurrentCellOwner?.CurrentCell;

        private int FirstDataRow => Rows.HeaderCount + 1;

        internal void SyncCounts()
        {
            // The row count is the header rows plus the list count, with no extra row for adding
            // records, whatever Binder.EnableAddNew says.
            int n = Binder.List?.Count ?? 0;
            SetRowCountRaw(Rows.HeaderCount + n);
            SetColCountRaw(Cols.HeaderCount + Binder.InternalColumns.Count);
            OnLayoutChanged();
        }

        public override int RowCount { get => base.RowCount; set { } }
        public override int ColCount { get => base.ColCount; set { } }

        internal override void OnHeaderCountChanged()
        {
            if (_extraHeaderRows == Rows.HeaderCount) return;
            _extraHeaderRows = Rows.HeaderCount;
            SyncCounts();
        }

        private GridBoundColumn Column(int col)
        {
            int f = Binder.ColIndexToField(col);
            return f >= 0 && f < Binder.InternalColumns.Count ? Binder.InternalColumns[f] : null;
        }

        private object Item(int row)
        {
            int p = Binder.RowIndexToPosition(row);
            return Binder.List != null && p >= 0 && p < Binder.List.Count ? Binder.List[p] : null;
        }

        internal override GridStyleInfo BoundColumnStyle(int col) => Column(col)?.StyleInfo;

        internal override bool TryGetBoundValue(int row, int col, out object value)
        {
            value = null;
            var c = Column(col);
            if (c == null) return false;
            if (row == 0)
            {
                var st = Data.GetStore(row, col, false);
                if (st != null && st.Values.ContainsKey("CellValue")) return false;
                value = c.HeaderText;
                return true;
            }
            if (row < FirstDataRow) return false;
            var item = Item(row);
            if (item == null || c.Property == null) return false;
            value = c.Property.GetValue(item);
            return true;
        }

        internal override bool TrySetBoundValue(int row, int col, object value)
        {
            if (row < FirstDataRow) return false;
            var c = Column(col);
            var item = Item(row);
            if (c?.Property == null || item == null) return false;
            if (!Binder.EnableEdit || c.Property.IsReadOnly) return true;
            var t = Nullable.GetUnderlyingType(c.Property.PropertyType) ?? c.Property.PropertyType;
            object v = value;
            if (v == null || v is string s && s.Length == 0 && t != typeof(string)) v = DBNull.Value;
            else if (!(v is DBNull) && !t.IsInstanceOfType(v))
            {
                try { v = Convert.ChangeType(v, t, CultureInfo.CurrentCulture); }
                catch (Exception) { return true; }
            }
            var eo = item as IEditableObject;
            eo?.BeginEdit();
            c.Property.SetValue(item, v is DBNull && t == typeof(string) ? (object)DBNull.Value : v);
            eo?.EndEdit();
            return true;
        }
    }

    public class GridDataBoundGrid : GridControlBase
    {
        private object _dataSource;
        private string _dataMember = "";
        private ListSortDirection _sortDirection;
        private string _sortColumn;

        public GridDataBoundGrid() : base(new GridDataBoundGridModel()) { }

        public new GridDataBoundGridModel Model => (GridDataBoundGridModel)base.Model;
        public GridModelDataBinder Binder => Model.Binder;
        public GridSortBehavior SortBehavior { get; set; } = GridSortBehavior.DoubleClick;

        [AttributeProvider(typeof(IListSource)), DefaultValue(null)]
        public object DataSource { get => _dataSource; set { _dataSource = value; Rebind(); } }
        [DefaultValue("")]
        public string DataMember { get => _dataMember; set { _dataMember = value ?? ""; Rebind(); } }

        private void Rebind()
        {
            CurrentCell.Deactivate(true);
            Selections.Clear(false);
            Model.DataSource = _dataSource;
            Model.DataMember = _dataMember;
            Model.Binder.Bind(_dataSource, _dataMember);
        }

        /// <summary>Sorts the list by a grid column; sorting the same column again reverses the order.</summary>
        public void SortColumn(int colIndex)
        {
            int f = Binder.ColIndexToField(colIndex);
            if (f < 0 || f >= Binder.InternalColumns.Count) return;
            string name = Binder.InternalColumns[f].MappingName;
            _sortDirection = name == _sortColumn && _sortDirection == ListSortDirection.Ascending ? ListSortDirection.Descending : ListSortDirection.Ascending;
            _sortColumn = name;
            if (Binder.List is IBindingList bl && bl.SupportsSorting)
            {
                CurrentCell.Deactivate(false);
                bl.ApplySort(Binder.InternalColumns[f].Property, _sortDirection);
            }
            Model.SyncCounts();
        }

        protected override void OnCellClick(GridCellClickEventArgs e)
        {
            base.OnCellClick(e);
            if (!e.Cancel && SortBehavior == GridSortBehavior.SingleClick && e.RowIndex == 0 && e.ColIndex > Cols.HeaderCount) SortColumn(e.ColIndex);
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            if (SortBehavior == GridSortBehavior.DoubleClick && PointToRowCol(e.Location, out int row, out int col) && row == 0 && col > Cols.HeaderCount) SortColumn(col);
        }
    }

    public class GridFilterBarTextChangedEventArgs : EventArgs
    {
        public GridFilterBarTextChangedEventArgs(int colIndex, string text) { ColIndex = colIndex; Text = text; }
        public int ColIndex { get; }
        public string Text { get; }
    }

    public delegate void GridFilterBarTextChangedEventHandler(object sender, GridFilterBarTextChangedEventArgs e);

    /// <summary>Turns the row below the column headers of a bound grid into drop-down lists that filter the rows.</summary>
    public class GridFilterBar
    {
        private GridDataBoundGrid _grid;
        private bool _applying;

        /// <summary>Texts shown in the lists: (0) the entry that shows all rows, (1) the entry for empty values.</summary>
        public string[] GridFilterBarStrings { get; } = { "(All)", "(Empty)", "(Custom)" };
        public bool Wired => _grid != null;
        public event GridFilterBarTextChangedEventHandler FilterBarTextChanged;

        private int FilterRow => _grid.Model.Rows.HeaderCount;
        private DataView View => _grid?.Binder.List as DataView;

        public string RowFilter
        {
            get => View?.RowFilter ?? "";
            set { if (View != null) { _applying = true; View.RowFilter = value ?? ""; _applying = false; FillChoices(); } }
        }

        public void WireGrid(GridDataBoundGrid grid)
        {
            if (_grid != null) UnwireGrid();
            _grid = grid;
            if (grid.Model.Rows.HeaderCount < 1) grid.Model.Rows.HeaderCount = 1;
            grid.Model.OnHeaderCountChanged();
            grid.Model.SaveCellText += OnSaveCellText;
            grid.Model.SaveCellFormattedText += OnSaveCellText;
            FillChoices();
        }

        public void UnwireGrid()
        {
            if (_grid == null) return;
            _grid.Model.SaveCellText -= OnSaveCellText;
            _grid.Model.SaveCellFormattedText -= OnSaveCellText;
            for (int c = 1; c <= _grid.Model.ColCount; c++) _grid.Model.Data.GetStore(FilterRow, c, false)?.Values.Clear();
            _grid.Model.OnLayoutChanged();
            _grid = null;
        }

        /// <summary>Makes every filter cell a list of (All), the distinct values of its column and (Empty).</summary>
        private void FillChoices()
        {
            if (_grid == null) return;
            var m = _grid.Model;
            var table = View?.Table;
            for (int c = m.Cols.HeaderCount + 1; c <= m.ColCount; c++)
            {
                var store = m.Data.GetStore(FilterRow, c, true);
                store.Values["CellType"] = GridCellTypeName.ComboBox;
                store.Values["ExclusiveChoiceList"] = true;
                store.Values["CellValueType"] = typeof(string);
                // The third string, "(Custom)", is never put into a choice list in this stub, so
                // the drop-down offers only (All), the values and (Empty). The library's filter
                // bar also lists a custom entry for comparisons other than equality.
                var list = new System.Collections.Specialized.StringCollection { GridFilterBarStrings[0] };
                int f = _grid.Binder.ColIndexToField(c);
                if (table != null && f >= 0 && f < _grid.Binder.InternalColumns.Count)
                {
                    var col = table.Columns[_grid.Binder.InternalColumns[f].MappingName];
                    var values = new SortedSet<string>(StringComparer.CurrentCulture);
                    bool empty = false;
                    if (col != null)
                        foreach (DataRow r in table.Rows)
                        {
                            if (r.RowState == DataRowState.Deleted) continue;
                            var v = r[col];
                            if (v == null || v is DBNull || v.ToString().Length == 0) empty = true; else values.Add(Convert.ToString(v, CultureInfo.CurrentCulture));
                        }
                    foreach (var v in values) list.Add(v);
                    if (empty && GridFilterBarStrings[1].Length > 0) list.Add(GridFilterBarStrings[1]);
                }
                store.Values["ChoiceList"] = list;
            }
            m.OnLayoutChanged();
        }

        private void OnSaveCellText(object sender, GridCellTextEventArgs e)
        {
            if (_grid == null || _applying || e.Style.CellIdentity.RowIndex != FilterRow) return;
            int col = e.Style.CellIdentity.ColIndex;
            int f = _grid.Binder.ColIndexToField(col);
            if (f < 0 || f >= _grid.Binder.InternalColumns.Count) return;
            string text = e.Text ?? "";
            var store = _grid.Model.Data.GetStore(FilterRow, col, true);
            store.Values["CellValue"] = text;
            if (text.Length == 0 || text == GridFilterBarStrings[0]) store.Values.Remove("Tag");
            else
            {
                string value = text == GridFilterBarStrings[1] ? "" : text;
                store.Values["Tag"] = GridFilterParser.CreateRowFilter(_grid.Binder.InternalColumns[f].MappingName, value);
            }
            e.Handled = true;
            var parts = new List<string>();
            for (int c = _grid.Model.Cols.HeaderCount + 1; c <= _grid.Model.ColCount; c++)
                if (_grid.Model.Data.GetStore(FilterRow, c, false)?.Values.TryGetValue("Tag", out var tag) == true && tag is string s && s.Length > 0) parts.Add(s);
            if (View != null) { _applying = true; View.RowFilter = string.Join(" and ", parts); _applying = false; }
            _grid.Model.OnLayoutChanged();
            FilterBarTextChanged?.Invoke(this, new GridFilterBarTextChangedEventArgs(col, text));
        }
    }

    /// <summary>Builds and reads DataView row filters of the form <c>[Column] = 'value' and ...</c>.</summary>
    public static class GridFilterParser
    {
        public static string CreateRowFilter(string columnName, string value) =>
            "[" + columnName.Replace("]", "\\]") + "] = '" + (value ?? "").Replace("'", "''") + "'";

        /// <summary>The column / value pairs of a filter made of <see cref="CreateRowFilter"/> terms joined with " and ".</summary>
        public static List<KeyValuePair<string, string>> ParseRowFilter(string filter)
        {
            var result = new List<KeyValuePair<string, string>>();
            if (string.IsNullOrEmpty(filter)) return result;
            int i = 0;
            while (i < filter.Length)
            {
                while (i < filter.Length && char.IsWhiteSpace(filter[i])) i++;
                if (i >= filter.Length) break;
                string name;
                if (filter[i] == '[')
                {
                    var sb = new StringBuilder();
                    i++;
                    while (i < filter.Length && filter[i] != ']') { if (filter[i] == '\\' && i + 1 < filter.Length) i++; sb.Append(filter[i]); i++; }
                    i++;
                    name = sb.ToString();
                }
                else
                {
                    int s = i;
                    while (i < filter.Length && filter[i] != '=' && !char.IsWhiteSpace(filter[i])) i++;
                    name = filter.Substring(s, i - s);
                }
                while (i < filter.Length && (char.IsWhiteSpace(filter[i]) || filter[i] == '=')) i++;
                var val = new StringBuilder();
                if (i < filter.Length && filter[i] == '\'')
                {
                    i++;
                    while (i < filter.Length)
                    {
                        if (filter[i] == '\'') { if (i + 1 < filter.Length && filter[i + 1] == '\'') { val.Append('\''); i += 2; continue; } i++; break; }
                        val.Append(filter[i++]);
                    }
                }
                else
                {
                    int s = i;
                    while (i < filter.Length && !char.IsWhiteSpace(filter[i])) i++;
                    val.Append(filter.Substring(s, i - s));
                }
                result.Add(new KeyValuePair<string, string>(name, val.ToString()));
                while (i < filter.Length && char.IsWhiteSpace(filter[i])) i++;
                if (i + 3 <= filter.Length && string.Compare(filter, i, "and", 0, 3, StringComparison.OrdinalIgnoreCase) == 0) i += 3;
                else break;
            }
            return result;
        }
    }
}
