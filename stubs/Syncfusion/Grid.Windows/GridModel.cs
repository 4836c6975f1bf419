// Stand-in for Syncfusion.Windows.Forms.Grid.GridModel and its parts: the cell data, row and column operations,
// sizes, styles, options, selections, covered ranges and the clipboard. The grid controls show a model.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    /// <summary>The cell stores of a grid, row by row (row and column 0 are the headers).</summary>
    public class GridData
    {
        private readonly GridModel _model;
        internal readonly List<List<GridStyleInfoStore>> Cells = new List<List<GridStyleInfoStore>>();
        internal GridData(GridModel model) { _model = model; }

        public int RowCount { get => _model.RowCount; set => _model.RowCount = value; }
        public int ColCount { get => _model.ColCount; set => _model.ColCount = value; }

        internal GridStyleInfoStore GetStore(int row, int col, bool create)
        {
            if (row < 0 || col < 0) return null;
            if (row >= Cells.Count)
            {
                if (!create) return null;
                while (Cells.Count <= row) Cells.Add(new List<GridStyleInfoStore>());
            }
            var r = Cells[row];
            if (col >= r.Count)
            {
                if (!create) return null;
                while (r.Count <= col) r.Add(null);
            }
            if (r[col] == null && create) r[col] = new GridStyleInfoStore();
            return r[col];
        }

        internal void RemoveRows(int from, int to)
        {
            for (int i = Math.Min(to, Cells.Count - 1); i >= from; i--) Cells.RemoveAt(i);
        }
        internal void RemoveCols(int from, int to)
        {
            foreach (var r in Cells) for (int i = Math.Min(to, r.Count - 1); i >= from; i--) r.RemoveAt(i);
        }
    }

    /// <summary>Per-line settings: size, hidden flag and the row or column style.</summary>
    internal class GridLine
    {
        public int Size = -1;
        public bool Hidden;
        public GridStyleInfoStore Style = new GridStyleInfoStore();
    }

    /// <summary>Rows or columns of a model: counts, hidden lines, insert, remove and move.</summary>
    public class GridModelRowColOperations
    {
        internal readonly GridModel Model;
        internal readonly bool IsRows;
        internal readonly List<GridLine> Lines = new List<GridLine>();
        private int _headerCount;
        private int _frozenCount;

        internal GridModelRowColOperations(GridModel model, bool isRows) { Model = model; IsRows = isRows; }

        public int HeaderCount { get => _headerCount; set { _headerCount = value; if (IsRows) Model.OnHeaderCountChanged(); Model.OnLayoutChanged(); } }
        public int FrozenCount { get => Math.Max(_frozenCount, _headerCount); set { _frozenCount = value; Model.OnLayoutChanged(); } }
        public int Count => IsRows ? Model.RowCount : Model.ColCount;
        public int DefaultSize
        {
            get => IsRows ? Model.DefaultRowHeight : Model.DefaultColWidth;
            set { if (IsRows) Model.DefaultRowHeight = value; else Model.DefaultColWidth = value; }
        }

        internal GridLine Line(int i, bool create)
        {
            if (i < 0) return null;
            if (i >= Lines.Count)
            {
                if (!create) return null;
                while (Lines.Count <= i) Lines.Add(new GridLine());
            }
            return Lines[i];
        }

        public GridHiddenIndexer Hidden => new GridHiddenIndexer(this);

        internal bool IsHidden(int i)
        {
            var l = Line(i, false);
            return l != null && l.Hidden;
        }

        internal bool SetHidden(int from, int to, bool hide)
        {
            var e = new GridRowColHidingEventArgs(GridRangeInfo.Empty, new object[] { hide });
            // Only column hiding raises a hiding event in this stub, so hiding rows cannot be
            // cancelled; Syncfusion also has a RowsHiding event that it raises for rows.
            if (!IsRows) Model.RaiseColsHiding(e);
            if (e.Cancel) return false;
            for (int i = from; i <= to; i++) Line(i, true).Hidden = hide;
            Model.OnLayoutChanged();
            return true;
        }

        public bool RemoveRange(int from, int to)
        {
            if (from > to || from < 0) return false;
            to = Math.Min(to, Count);
            for (int i = Math.Min(to, Lines.Count - 1); i >= from; i--) Lines.RemoveAt(i);
            int n = to - from + 1;
            if (IsRows) { Model.Data.RemoveRows(from, to); Model.SetRowCountRaw(Math.Max(0, Model.RowCount - n)); }
            else { Model.Data.RemoveCols(from, to); Model.SetColCountRaw(Math.Max(0, Model.ColCount - n)); }
            Model.Selections.Clear();
            Model.OnLayoutChanged();
            return true;
        }

        /// <summary>Copies of the cell stores of rows <paramref name="from"/> to <paramref name="to"/>.</summary>
        public GridStyleInfoStoreTable GetCells(int from, int to)
        {
            var rows = new List<List<GridStyleInfoStore>>();
            for (int r = from; r <= to; r++)
            {
                var row = new List<GridStyleInfoStore>();
                for (int c = 0; c <= Model.ColCount; c++) row.Add(Model.Data.GetStore(r, c, false)?.Clone());
                rows.Add(row);
            }
            return new GridStyleInfoStoreTable(rows);
        }

        /// <summary>Writes a table taken with <see cref="GetCells"/> into the rows starting at <paramref name="at"/>.</summary>
        public void SetCells(int at, GridStyleInfoStoreTable table)
        {
            if (table == null) return;
            for (int i = 0; i < table.Rows.Count; i++)
            {
                var src = table.Rows[i];
                for (int c = 0; c < src.Count; c++)
                {
                    var s = src[c];
                    if (s == null) { var cur = Model.Data.GetStore(at + i, c, false); cur?.Values.Clear(); }
                    else
                    {
                        var dst = Model.Data.GetStore(at + i, c, true);
                        dst.Values.Clear();
                        foreach (var kv in s.Clone().Values) dst.Values[kv.Key] = kv.Value;
                    }
                }
            }
            Model.OnLayoutChanged();
        }
    }

    public class GridHiddenIndexer
    {
        private readonly GridModelRowColOperations _ops;
        internal GridHiddenIndexer(GridModelRowColOperations ops) { _ops = ops; }
        public void SetRange(int from, int to, bool hide) => _ops.SetHidden(from, to, hide);
        public bool this[int index]
        {
            get => _ops.IsHidden(index);
            set { if (_ops.IsHidden(index) != value) _ops.SetHidden(index, index, value); }
        }
    }

    /// <summary>Row heights or column widths.</summary>
    public class GridRowColSizeIndexer
    {
        private readonly GridModelRowColOperations _ops;
        internal GridRowColSizeIndexer(GridModelRowColOperations ops) { _ops = ops; }

        public int this[int index]
        {
            get
            {
                if (_ops.IsHidden(index)) return 0;
                var l = _ops.Line(index, false);
                return l != null && l.Size >= 0 ? l.Size : _ops.DefaultSize;
            }
            set
            {
                _ops.Line(index, true).Size = Math.Max(0, value);
                _ops.Model.OnSizeChanged(_ops.IsRows, index);
            }
        }

        public int GetSize(int index) => this[index];
        public void SetSize(int index, int size) => this[index] = size;

        public void SetRange(int from, int to, int size)
        {
            for (int i = from; i <= to; i++) _ops.Line(i, true).Size = Math.Max(0, size);
            _ops.Model.OnSizeChanged(_ops.IsRows, from);
        }

        public int GetTotal(int from, int to)
        {
            int t = 0;
            for (int i = from; i <= to; i++) t += this[i];
            return t;
        }

        public void ResizeToFit(GridRangeInfo range) => ResizeToFit(range, GridResizeToFitOptions.None);

        /// <summary>Sizes the lines of <paramref name="range"/> to the text of their cells.</summary>
        public void ResizeToFit(GridRangeInfo range, GridResizeToFitOptions options)
        {
            var m = _ops.Model;
            var r = range.ExpandRange(0, 0, m.RowCount, m.ColCount);
            if (r.IsEmpty) return;
            bool headers = (options & GridResizeToFitOptions.IncludeHeaders) != 0;
            using (var bmp = new Bitmap(1, 1))
            using (var g = Graphics.FromImage(bmp))
            {
                int from = _ops.IsRows ? r.Top : r.Left, to = _ops.IsRows ? r.Bottom : r.Right;
                for (int line = from; line <= to; line++)
                {
                    int best = 0;
                    int oFrom = _ops.IsRows ? r.Left : r.Top, oTo = _ops.IsRows ? r.Right : r.Bottom;
                    if (!headers) oFrom = Math.Max(oFrom, _ops.IsRows ? m.Cols.HeaderCount + 1 : m.Rows.HeaderCount + 1);
                    for (int o = oFrom; o <= oTo; o++)
                    {
                        int row = _ops.IsRows ? line : o, col = _ops.IsRows ? o : line;
                        var style = m.GetViewStyle(row, col);
                        var model = m.CellModels[style.CellType] ?? m.CellModels[GridCellTypeName.TextBox];
                        var size = model.QueryPreferredClientSize(g, row, col, style, _ops.IsRows ? GridQueryBounds.Height : GridQueryBounds.Width);
                        best = Math.Max(best, _ops.IsRows ? size.Height : size.Width);
                    }
                    if (best <= 0) continue;
                    if ((options & GridResizeToFitOptions.NoShrinkSize) != 0) best = Math.Max(best, this[line]);
                    _ops.Line(line, true).Size = best;
                }
                m.OnSizeChanged(_ops.IsRows, from);
            }
        }
    }

    /// <summary>Styles kept for whole rows or columns.</summary>
    public class GridModelRowColStyles
    {
        private readonly GridModelRowColOperations _ops;
        internal GridModelRowColStyles(GridModelRowColOperations ops) { _ops = ops; }
        public GridStyleInfo this[int index]
        {
            get
            {
                var s = new GridStyleInfo(_ops.Line(index, true).Style) { Model = _ops.Model, Changed = _ops.Model.OnStylesChanged };
                return s;
            }
        }
        internal GridStyleInfo Peek(int index)
        {
            var l = _ops.Line(index, false);
            return l == null || l.Style.IsEmpty ? null : new GridStyleInfo(l.Style) { Model = _ops.Model };
        }
    }

    public class GridModelOptions
    {
        private readonly GridModel _model;
        internal GridModelOptions(GridModel model) { _model = model; }
        public GridSelectionFlags AllowSelection { get; set; } = GridSelectionFlags.Any;
        public MouseButtons SelectCellsMouseButtonsMask { get; set; } = MouseButtons.Left;
        public GridWrapCellBehavior WrapCellBehavior { get; set; } = GridWrapCellBehavior.None;
        public GridCellActivateAction ActivateCurrentCellBehavior { get; set; } = GridCellActivateAction.DblClickOnCell;
        public GridDirectionType EnterKeyBehavior { get; set; } = GridDirectionType.None;
        public GridResizeCellsBehavior ResizeColsBehavior { get; set; } = GridResizeCellsBehavior.ResizeSingle;
        public GridResizeCellsBehavior ResizeRowsBehavior { get; set; } = GridResizeCellsBehavior.ResizeSingle;
        public GridControllerOptions ControllerOptions { get; set; } = GridControllerOptions.All;
        public bool ExcelLikeCurrentCell { get; set; }
        public bool ExcelLikeSelectionFrame { get; set; }
        public GridShowCurrentCellBorder ShowCurrentCellBorderBehavior { get; set; } = GridShowCurrentCellBorder.AlwaysVisible;
        public bool WantTabKey { get; set; } = true;
        public bool WantEnterKey { get; set; } = true;
        public GridRefreshCurrentCellBehavior RefreshCurrentCellBehavior { get; set; }
        public SelectionMode ListBoxSelectionMode { get; set; } = SelectionMode.None;
    }

    public class GridProperties
    {
        private readonly GridModel _model;
        private Color _back = SystemColors.Window;
        private bool _rowHeaders = true, _colHeaders = true;
        internal GridProperties(GridModel model) { _model = model; }
        public Color BackgroundColor { get => _back; set { _back = value; _model.OnStylesChanged(); } }
        public bool RowHeaders { get => _rowHeaders; set { _rowHeaders = value; _model.OnLayoutChanged(); } }
        public bool ColHeaders { get => _colHeaders; set { _colHeaders = value; _model.OnLayoutChanged(); } }
    }

    /// <summary>Cut, copy and paste of the selected cells as tab-separated text.</summary>
    public class GridModelCutPaste
    {
        private readonly GridModel _model;
        internal GridModelCutPaste(GridModel model) { _model = model; }
        /// <summary>
        /// This stub puts only tab-separated text on the clipboard and ignores the Styles flag,
        /// while Syncfusion can also copy cell styles when that flag is set.
        /// </summary>
        public GridDragDropFlags ClipboardFlags { get; set; } = GridDragDropFlags.Text | GridDragDropFlags.Styles;

        private GridRangeInfoList Selected()
        {
            _model.Selections.GetSelectedRanges(out var list, true);
            return list;
        }

        public bool Copy()
        {
            var list = Selected();
            var e = new GridCutPasteEventArgs(list, ClipboardFlags);
            _model.RaiseClipboardCopy(e);
            if (e.Handled) return e.Result;
            if (list.Count == 0) return false;
            Clipboard.SetDataObject(CopyTextToBuffer(list.ActiveRange), true);
            return true;
        }

        public bool Cut()
        {
            var list = Selected();
            var e = new GridCutPasteEventArgs(list, ClipboardFlags);
            _model.RaiseClipboardCut(e);
            if (e.Handled) return e.Result;
            if (list.Count == 0) return false;
            Clipboard.SetDataObject(CopyTextToBuffer(list.ActiveRange), true);
            return _model.ClearCells(list, false);
        }

        public bool Paste()
        {
            var list = Selected();
            var e = new GridCutPasteEventArgs(list, ClipboardFlags);
            _model.RaiseClipboardPaste(e);
            if (e.Handled) return e.Result;
            if (!Clipboard.ContainsText() || list.Count == 0) return false;
            return PasteTextFromBuffer(Clipboard.GetText(), list.ActiveRange);
        }

        /// <summary>Copies the text of the ranges to the clipboard.</summary>
        public bool CopyRange(GridRangeInfoList rangeList)
        {
            if (rangeList == null || rangeList.Count == 0) return false;
            var sb = new StringBuilder();
            foreach (GridRangeInfo r in rangeList) sb.Append(CopyTextToBuffer(r));
            Clipboard.SetDataObject(sb.ToString(), true);
            return true;
        }

        internal string CopyTextToBuffer(GridRangeInfo range)
        {
            var r = range.ExpandRange(1, 1, _model.RowCount, _model.ColCount);
            var sb = new StringBuilder();
            for (int row = r.Top; row <= r.Bottom; row++)
            {
                if (_model.Rows.IsHidden(row)) continue;
                for (int col = r.Left; col <= r.Right; col++)
                {
                    if (col > r.Left) sb.Append('\t');
                    sb.Append(_model[row, col].FormattedText);
                }
                sb.Append("\r\n");
            }
            return sb.ToString();
        }

        /// <summary>Pastes tab-separated text with its first cell at the top-left of <paramref name="range"/>.</summary>
        internal bool PasteTextFromBuffer(string text, GridRangeInfo range)
        {
            var r = range.ExpandRange(1, 1, _model.RowCount, _model.ColCount);
            if (r.IsEmpty) return false;
            var lines = text.Replace("\r\n", "\n").Split('\n');
            int n = lines.Length;
            if (n > 0 && lines[n - 1].Length == 0) n--;
            bool noAppendRows = (ClipboardFlags & GridDragDropFlags.NoAppendRows) != 0;
            bool noAppendCols = (ClipboardFlags & GridDragDropFlags.NoAppendCols) != 0;
            bool any = false;
            _model.BeginUpdate();
            try
            {
                for (int i = 0; i < n; i++)
                {
                    int row = r.Top + i;
                    if (row > _model.RowCount) { if (noAppendRows) break; _model.RowCount = row; }
                    var cells = lines[i].Split('\t');
                    for (int j = 0; j < cells.Length; j++)
                    {
                        int col = r.Left + j;
                        if (col > _model.ColCount) { if (noAppendCols) break; _model.ColCount = col; }
                        var style = _model.GetViewStyle(row, col);
                        if (style.ReadOnly || !style.Enabled) continue;
                        var pe = new GridPasteCellTextEventArgs(row, col, cells[j], style);
                        _model.RaisePasteCellText(pe);
                        if (pe.Abort) return any;
                        if (pe.Cancel) continue;
                        _model[row, col].Text = pe.Text;
                        any = true;
                    }
                }
            }
            finally { _model.EndUpdate(); }
            return any;
        }
    }

    public class GridModelCoveredRanges : IEnumerable
    {
        private readonly GridModel _model;
        private readonly List<GridRangeInfo> _ranges = new List<GridRangeInfo>();
        internal GridModelCoveredRanges(GridModel model) { _model = model; }
        public int Count => _ranges.Count;
        public void Add(GridRangeInfo range) { _ranges.Add(range); _model.OnLayoutChanged(); }
        public void Remove(GridRangeInfo range) { _ranges.Remove(range); _model.OnLayoutChanged(); }
        public void Clear() { _ranges.Clear(); _model.OnLayoutChanged(); }
        public bool Find(int row, int col, out GridRangeInfo range)
        {
            foreach (var r in _ranges) if (r.Contains(row, col)) { range = r; return true; }
            range = GridRangeInfo.Empty;
            return false;
        }
        public IEnumerator GetEnumerator() => _ranges.GetEnumerator();
    }

    /// <summary>The selected ranges of a model.</summary>
    public class GridModelSelections : IEnumerable
    {
        private readonly GridModel _model;
        internal GridModelSelections(GridModel model) { _model = model; }
        public GridRangeInfoList Ranges { get; } = new GridRangeInfoList();
        public int Count => Ranges.Count;

        public void Add(GridRangeInfo range) => SelectRange(range, true);
        public void Remove(GridRangeInfo range) => SelectRange(range, false);

        public void SelectRange(GridRangeInfo range, bool select)
        {
            if (range == null || range.IsEmpty) return;
            var e = new GridSelectionChangingEventArgs(range, select ? GridSelectionReason.SelectRange : GridSelectionReason.Remove);
            _model.RaiseSelectionChanging(e);
            if (e.Cancel) return;
            if (select) { if (!Ranges.Contains(range)) Ranges.Add(range); else Ranges.ActiveRange = range; }
            else Ranges.Remove(range);
            _model.RaiseSelectionChanged(new GridSelectionChangedEventArgs(range, e.Reason));
        }

        public void Clear() => Clear(true);
        public void Clear(bool notify)
        {
            if (Ranges.Count == 0) return;
            if (notify)
            {
                var e = new GridSelectionChangingEventArgs(GridRangeInfo.Table(), GridSelectionReason.Clear);
                _model.RaiseSelectionChanging(e);
                if (e.Cancel) return;
            }
            Ranges.Clear();
            if (notify) _model.RaiseSelectionChanged(new GridSelectionChangedEventArgs(GridRangeInfo.Table(), GridSelectionReason.Clear));
        }

        /// <summary>The selected ranges; with no selection and <paramref name="considerCurrentCell"/> the current cell.</summary>
        public bool GetSelectedRanges(out GridRangeInfoList list, bool considerCurrentCell)
        {
            list = new GridRangeInfoList(Ranges.Items);
            if (list.Count > 0) list.ActiveRange = Ranges.ActiveRange;
            if (list.Count == 0 && considerCurrentCell)
            {
                var cc = _model.CurrentCellOwner?.CurrentCell;
                if (cc != null && cc.HasCurrentCell) list.Add(GridRangeInfo.Cell(cc.RowIndex, cc.ColIndex));
            }
            return list.Count > 0;
        }

        /// <summary>The selected rows: whole-row and table selections, and with <paramref name="considerPartialSelection"/> the rows of cell ranges.</summary>
        public GridRangeInfoList GetSelectedRows(bool includeCurrentCell, bool considerPartialSelection)
        {
            var res = new GridRangeInfoList();
            GetSelectedRanges(out var list, includeCurrentCell);
            foreach (GridRangeInfo r in list)
                if (r.IsTable) res.Add(GridRangeInfo.Rows(1, _model.RowCount));
                else if (r.IsRows || considerPartialSelection && r.IsCells) res.Add(GridRangeInfo.Rows(r.Top, r.Bottom));
            return res;
        }

        public IEnumerator GetEnumerator() => Ranges.GetEnumerator();
    }

    /// <summary>Cell models by cell type name.</summary>
    public class GridCellModelCollection
    {
        private readonly Dictionary<string, GridCellModelBase> _models = new Dictionary<string, GridCellModelBase>(StringComparer.OrdinalIgnoreCase);
        private readonly GridModel _model;
        internal GridCellModelCollection(GridModel model) { _model = model; }
        public GridCellModelBase this[string name] => name != null && _models.TryGetValue(name, out var m) ? m : null;
        public void Add(string name, GridCellModelBase model) { _models[name] = model; _model.OnStylesChanged(); }
        public void Remove(string name) { _models.Remove(name); _model.OnStylesChanged(); }
        public bool ContainsKey(string name) => _models.ContainsKey(name);
        internal GridCellModelBase For(string name) => this[name] ?? this[GridCellTypeName.TextBox];
    }

    public class GridModel : Component
    {
        public GridData Data { get; }
        private int _rowCount = 10, _colCount = 10;
        private int _updateCount;
        private int _defaultRowHeight = 17, _defaultColWidth = 64;
        private readonly GridStyleInfoStore _tableStore = new GridStyleInfoStore();
        internal readonly List<GridControlBase> Views = new List<GridControlBase>();

        public GridModel()
        {
            Data = new GridData(this);
            Rows = new GridModelRowColOperations(this, true);
            Cols = new GridModelRowColOperations(this, false);
            RowHeights = new GridRowColSizeIndexer(Rows);
            ColWidths = new GridRowColSizeIndexer(Cols);
            RowStyles = new GridModelRowColStyles(Rows);
            ColStyles = new GridModelRowColStyles(Cols);
            Options = new GridModelOptions(this);
            Properties = new GridProperties(this);
            CutPaste = new GridModelCutPaste(this);
            CoveredRanges = new GridModelCoveredRanges(this);
            Selections = new GridModelSelections(this);
            CellModels = new GridCellModelCollection(this);
            BaseStylesMap = new GridBaseStylesMap(this);
            InitBaseStyles();
            InitCellModels();
        }

        private void InitBaseStyles()
        {
            var std = new GridBaseStyle("Standard", true);
            std.StyleInfo.Interior = new Syncfusion.Drawing.BrushInfo(SystemColors.Window);
            var header = new GridBaseStyle("Header", true);
            header.StyleInfo.CellType = GridCellTypeName.Header;
            header.StyleInfo.Interior = new Syncfusion.Drawing.BrushInfo(SystemColors.Control);
            header.StyleInfo.VerticalAlignment = GridVerticalAlignment.Middle;
            var rowHeader = new GridBaseStyle("Row Header", true);
            rowHeader.StyleInfo.BaseStyle = "Header";
            var colHeader = new GridBaseStyle("Column Header", true);
            colHeader.StyleInfo.BaseStyle = "Header";
            colHeader.StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Center;
            BaseStylesMap.AddRange(new[] { std, header, rowHeader, colHeader });
        }

        private void InitCellModels()
        {
            CellModels.Add(GridCellTypeName.TextBox, new GridTextBoxCellModel(this));
            CellModels.Add(GridCellTypeName.OriginalTextBox, new GridTextBoxCellModel(this));
            CellModels.Add(GridCellTypeName.Static, new GridStaticCellModel(this));
            CellModels.Add(GridCellTypeName.Header, new GridHeaderCellModel(this));
            CellModels.Add(GridCellTypeName.CheckBox, new GridCheckBoxCellModel(this));
            CellModels.Add(GridCellTypeName.ComboBox, new GridComboBoxCellModel(this));
        }

        // ---- size and layout ----------------------------------------------------------------------------------------
        public virtual int RowCount { get => _rowCount; set { if (value != _rowCount) { SetRowCountRaw(value); OnLayoutChanged(); } } }
        public virtual int ColCount { get => _colCount; set { if (value != _colCount) { SetColCountRaw(value); OnLayoutChanged(); } } }
        internal void SetRowCountRaw(int n)
        {
            _rowCount = Math.Max(0, n);
            if (Data.Cells.Count > _rowCount + 1) Data.RemoveRows(_rowCount + 1, Data.Cells.Count - 1);
        }
        internal void SetColCountRaw(int n)
        {
            _colCount = Math.Max(0, n);
            Data.RemoveCols(_colCount + 1, int.MaxValue - 1);
        }

        public int DefaultRowHeight { get => _defaultRowHeight; set { _defaultRowHeight = value; OnLayoutChanged(); } }
        public int DefaultColWidth { get => _defaultColWidth; set { _defaultColWidth = value; OnLayoutChanged(); } }
        internal Font DefaultFont => Views.Count > 0 ? Views[0].Font : Control.DefaultFont;

        public GridModelRowColOperations Rows { get; }
        public GridModelRowColOperations Cols { get; }
        public GridRowColSizeIndexer RowHeights { get; }
        public GridRowColSizeIndexer ColWidths { get; }
        public GridModelRowColStyles RowStyles { get; }
        public GridModelRowColStyles ColStyles { get; }
        public GridModelOptions Options { get; }
        public GridProperties Properties { get; }
        public GridModelCutPaste CutPaste { get; }
        public GridModelCoveredRanges CoveredRanges { get; }
        public GridModelSelections Selections { get; }
        public GridCellModelCollection CellModels { get; }
        public GridBaseStylesMap BaseStylesMap { get; }

        public GridStyleInfo TableStyle => new GridStyleInfo(_tableStore) { Model = this, Changed = OnStylesChanged };

        /// <summary>The style of a cell; values set on it are kept in the cell.</summary>
        public GridStyleInfo this[int rowIndex, int colIndex] => new GridStyleInfo((GridStyleInfoStore)null) { Model = this, Row = rowIndex, Col = colIndex, IsCell = true };

        /// <summary>The styles a cell falls back to, nearest first.</summary>
        internal IEnumerable<GridStyleInfo> GetParentStyles(int row, int col, GridStyleInfo cell)
        {
            var own = Data.GetStore(row, col, false);
            if (own != null && own.Values.TryGetValue("BaseStyle", out var bs) && bs is string n && BaseStylesMap.Contains(n))
                yield return BaseStylesMap[n].StyleInfo;
            var rs = RowStyles.Peek(row);
            if (rs != null) yield return rs;
            var cs = ColStyles.Peek(col);
            if (cs != null) yield return cs;
            var bc = BoundColumnStyle(col);
            if (bc != null) yield return bc;
            bool rowHeader = col <= Cols.HeaderCount, colHeader = row <= Rows.HeaderCount;
            if (colHeader) yield return BaseStylesMap["Column Header"]?.StyleInfo;
            else if (rowHeader) yield return BaseStylesMap["Row Header"]?.StyleInfo;
            yield return new GridStyleInfo(_tableStore) { Model = this };
            yield return BaseStylesMap["Standard"]?.StyleInfo;
        }

        /// <summary>A detached style with every value of a cell resolved, as used for drawing.</summary>
        internal GridStyleInfo GetViewStyle(int row, int col) => this[row, col].Compose();

        internal virtual GridStyleInfo BoundColumnStyle(int col) => null;
        internal virtual void OnHeaderCountChanged() { }
        public GridCommandStack CommandStack { get; } = new GridCommandStack();

        internal virtual bool TryGetBoundValue(int row, int col, out object value) { value = null; return false; }
        internal virtual bool TrySetBoundValue(int row, int col, object value) => false;

        // ---- changes ------------------------------------------------------------------------------------------------
        public void BeginUpdate() { _updateCount++; }
        public void EndUpdate() { if (_updateCount > 0) _updateCount--; if (_updateCount == 0) RefreshViews(); }
        internal bool IsUpdating => _updateCount > 0;

        internal void OnCellChanged(int row, int col)
        {
            if (_updateCount > 0) return;
            foreach (var v in Views) v.InvalidateCell(row, col);
        }
        internal void OnStylesChanged() { if (_updateCount == 0) RefreshViews(); }
        internal void OnLayoutChanged() { if (_updateCount == 0) foreach (var v in Views) v.OnModelLayoutChanged(); }
        internal void OnSizeChanged(bool rows, int index)
        {
            OnLayoutChanged();
            RaiseSizeChanged(rows, new GridRowColSizeChangedEventArgs(rows ? GridRangeInfo.Row(index) : GridRangeInfo.Col(index)));
        }
        private void RefreshViews() { foreach (var v in Views) v.OnModelLayoutChanged(); }
        public void ResetVolatileData() => OnLayoutChanged();

        internal GridControlBase CurrentCellOwner => Views.Count > 0 ? Views[0] : null;

        // ---- clearing -----------------------------------------------------------------------------------------------
        public bool ClearCells(GridRangeInfo range, bool clearStyle) => ClearCells(new GridRangeInfoList(new[] { range }), clearStyle);

        /// <summary>Clears values (and with <paramref name="clearStyle"/> all other settings) of the cells in the ranges.</summary>
        public bool ClearCells(GridRangeInfoList list, bool clearStyle)
        {
            if (list == null) return false;
            var e = new GridClearingCellsEventArgs(list, clearStyle);
            RaiseClearingCells(e);
            if (e.Handled) return e.Result;
            BeginUpdate();
            try
            {
                foreach (GridRangeInfo range in list)
                {
                    var r = range.ExpandRange(0, 0, RowCount, ColCount);
                    if (r.IsEmpty) continue;
                    for (int row = r.Top; row <= r.Bottom; row++)
                        for (int col = r.Left; col <= r.Right; col++)
                        {
                            if (clearStyle) Data.GetStore(row, col, false)?.Values.Clear();
                            else if (GetViewStyle(row, col).ReadOnly) continue;
                            this[row, col].Reset("CellValue");
                            TrySetBoundValue(row, col, null);
                        }
                }
            }
            finally { EndUpdate(); }
            RaiseCellsChanged(new GridCellsChangedEventArgs(list.ActiveRange));
            return true;
        }

        /// <summary>Applies the values set on <paramref name="style"/> to every cell of the range.</summary>
        internal void ChangeCells(GridRangeInfo range, GridStyleInfo style)
        {
            var r = range.ExpandRange(0, 0, RowCount, ColCount);
            if (r.IsEmpty) return;
            BeginUpdate();
            for (int row = r.Top; row <= r.Bottom; row++)
                for (int col = r.Left; col <= r.Right; col++) this[row, col].ModifyStyle(style, StyleModifyType.Override);
            EndUpdate();
            RaiseCellsChanged(new GridCellsChangedEventArgs(r));
        }

        // ---- events -------------------------------------------------------------------------------------------------
        public event GridClearingCellsEventHandler ClearingCells;
        public event GridCutPasteEventHandler ClipboardCanPaste;
        public event GridCutPasteEventHandler ClipboardPaste;
        public event GridCutPasteEventHandler ClipboardCopy;
        public event GridCutPasteEventHandler ClipboardCut;
        public event GridPasteCellTextEventHandler PasteCellText;
        public event GridCellsChangedEventHandler CellsChanged;
        public event GridCellTextEventHandler SaveCellText;
        public event GridCellTextEventHandler SaveCellFormattedText;
        public event GridRowColHidingEventHandler ColsHiding;
        public event GridRowColSizeChangedEventHandler ColWidthsChanged;
        public event GridSelectionChangingEventHandler SelectionChanging;
        public event GridSelectionChangedEventHandler SelectionChanged;

        internal void RaiseClearingCells(GridClearingCellsEventArgs e) { ClearingCells?.Invoke(this, e); Forward(v => v.OnClearingCells(e)); }
        internal void RaiseClipboardCanPaste(GridCutPasteEventArgs e) { ClipboardCanPaste?.Invoke(this, e); Forward(v => v.OnClipboardCanPaste(e)); }
        internal void RaiseClipboardPaste(GridCutPasteEventArgs e) { ClipboardPaste?.Invoke(this, e); Forward(v => v.OnClipboardPaste(e)); }
        internal void RaiseClipboardCopy(GridCutPasteEventArgs e) { ClipboardCopy?.Invoke(this, e); Forward(v => v.OnClipboardCopy(e)); }
        internal void RaiseClipboardCut(GridCutPasteEventArgs e) { ClipboardCut?.Invoke(this, e); Forward(v => v.OnClipboardCut(e)); }
        internal void RaisePasteCellText(GridPasteCellTextEventArgs e) { PasteCellText?.Invoke(this, e); Forward(v => v.OnPasteCellText(e)); }
        internal void RaiseColsHiding(GridRowColHidingEventArgs e) { ColsHiding?.Invoke(this, e); Forward(v => v.OnColsHiding(e)); }
        internal void RaiseSelectionChanging(GridSelectionChangingEventArgs e) { SelectionChanging?.Invoke(this, e); Forward(v => v.OnSelectionChanging(e)); }
        internal void RaiseSelectionChanged(GridSelectionChangedEventArgs e)
        {
            SelectionChanged?.Invoke(this, e);
            Forward(v => { v.OnSelectionChanged(e); v.Invalidate(); });
        }
        internal void RaiseSaveCellText(GridCellTextEventArgs e) { SaveCellText?.Invoke(this, e); Forward(v => v.OnSaveCellText(e)); }
        internal void RaiseSaveCellFormattedText(GridCellTextEventArgs e) { SaveCellFormattedText?.Invoke(this, e); Forward(v => v.OnSaveCellFormattedText(e)); }
        internal void RaiseCellsChanged(GridCellsChangedEventArgs e) { CellsChanged?.Invoke(this, e); Forward(v => v.OnCellsChanged(e)); }
        internal void RaiseSizeChanged(bool rows, GridRowColSizeChangedEventArgs e)
        {
            // Changed row heights raise no event in this stub; only column widths reach
            // ColWidthsChanged, while Syncfusion also has a RowHeightsChanged event for rows.
            if (!rows) { ColWidthsChanged?.Invoke(this, e); Forward(v => v.OnColWidthsChanged(e)); }
        }
        private void Forward(Action<GridControlBase> a) { foreach (var v in Views.ToArray()) a(v); }
    }
}
