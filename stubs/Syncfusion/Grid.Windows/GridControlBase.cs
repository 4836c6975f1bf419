// Stand-in for Syncfusion.Windows.Forms.Grid.GridControlBase and GridCurrentCell: the control that shows a
// GridModel. It draws the cells, scrolls, selects with mouse and keyboard, edits the current cell, resizes
// columns and raises the grid events.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridControlBase : Control, ISupportInitialize
    {
        private GridModel _model;
        private readonly VScrollBar _vScroll = new VScrollBar { Visible = false };
        private readonly HScrollBar _hScroll = new HScrollBar { Visible = false };
        private int _topRowIndex = -1, _leftColIndex = -1;
        private Rectangle? _gridBounds;
        private int _updateCount;
        private bool _readOnly;
        private BorderStyle _borderStyle = BorderStyle.Fixed3D;
        private GridScrollbarMode _hScrollBehavior = GridScrollbarMode.Automatic, _vScrollBehavior = GridScrollbarMode.Automatic;
        private bool _inScrollUpdate;

        public GridControlBase() : this(new GridModel()) { }

        protected GridControlBase(GridModel model)
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            CurrentCell = new GridCurrentCell(this);
            _vScroll.Scroll += (s, e) => { if (!_inScrollUpdate) TopRowIndex = FirstScrollRow + _vScroll.Value; };
            _hScroll.Scroll += (s, e) => { if (!_inScrollUpdate) LeftColIndex = FirstScrollCol + _hScroll.Value; };
            Controls.Add(_vScroll);
            Controls.Add(_hScroll);
            AttachModel(model);
            TabStop = true;
        }

        internal void AttachModel(GridModel model)
        {
            _model?.Views.Remove(this);
            _model = model;
            _model.Views.Add(this);
            OnModelLayoutChanged();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) _model?.Views.Remove(this);
            base.Dispose(disposing);
        }

        public void BeginInit() { }
        public void EndInit() { OnModelLayoutChanged(); }

        // ---- model shortcuts ----------------------------------------------------------------------------------------
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual GridModel Model { get => _model; set { if (value != null) AttachModel(value); } }
        public GridStyleInfo this[int rowIndex, int colIndex] => Model[rowIndex, colIndex];
        public virtual int RowCount { get => Model.RowCount; set => Model.RowCount = value; }
        public virtual int ColCount { get => Model.ColCount; set => Model.ColCount = value; }
        public GridModelRowColOperations Rows => Model.Rows;
        public GridModelRowColOperations Cols => Model.Cols;
        public GridHiddenIndexer HideRows => Model.Rows.Hidden;
        public GridHiddenIndexer HideCols => Model.Cols.Hidden;
        public GridRowColSizeIndexer RowHeights => Model.RowHeights;
        public GridRowColSizeIndexer ColWidths => Model.ColWidths;
        public GridModelRowColStyles RowStyles => Model.RowStyles;
        public GridModelRowColStyles ColStyles => Model.ColStyles;
        public GridStyleInfo TableStyle => Model.TableStyle;
        public GridBaseStylesMap BaseStylesMap => Model.BaseStylesMap;
        public GridProperties Properties => Model.Properties;
        public GridModelCutPaste CutPaste => Model.CutPaste;
        public GridModelCoveredRanges CoveredRanges => Model.CoveredRanges;
        public GridModelSelections Selections => Model.Selections;
        public GridCellModelCollection CellModels => Model.CellModels;
        public GridCurrentCell CurrentCell { get; }
        public int DefaultRowHeight { get => Model.DefaultRowHeight; set => Model.DefaultRowHeight = value; }
        public int DefaultColWidth { get => Model.DefaultColWidth; set => Model.DefaultColWidth = value; }
        public GridRangeInfo GridCellsRange => GridRangeInfo.Cells(Rows.HeaderCount + 1, Cols.HeaderCount + 1, RowCount, ColCount);

        public GridSelectionFlags AllowSelection { get => Model.Options.AllowSelection; set => Model.Options.AllowSelection = value; }
        public GridCellActivateAction ActivateCurrentCellBehavior { get => Model.Options.ActivateCurrentCellBehavior; set => Model.Options.ActivateCurrentCellBehavior = value; }
        public GridResizeCellsBehavior ResizeColsBehavior { get => Model.Options.ResizeColsBehavior; set => Model.Options.ResizeColsBehavior = value; }
        public GridResizeCellsBehavior ResizeRowsBehavior { get => Model.Options.ResizeRowsBehavior; set => Model.Options.ResizeRowsBehavior = value; }
        public GridControllerOptions ControllerOptions { get => Model.Options.ControllerOptions; set => Model.Options.ControllerOptions = value; }
        public GridDirectionType EnterKeyBehavior { get => Model.Options.EnterKeyBehavior; set => Model.Options.EnterKeyBehavior = value; }
        public bool ExcelLikeCurrentCell { get => Model.Options.ExcelLikeCurrentCell; set => Model.Options.ExcelLikeCurrentCell = value; }
        public bool ExcelLikeSelectionFrame { get => Model.Options.ExcelLikeSelectionFrame; set => Model.Options.ExcelLikeSelectionFrame = value; }
        public GridShowCurrentCellBorder ShowCurrentCellBorderBehavior { get => Model.Options.ShowCurrentCellBorderBehavior; set { Model.Options.ShowCurrentCellBorderBehavior = value; Invalidate(); } }
        public bool WantTabKey { get => Model.Options.WantTabKey; set => Model.Options.WantTabKey = value; }
        public MouseButtons SelectCellsMouseButtonsMask { get => Model.Options.SelectCellsMouseButtonsMask; set => Model.Options.SelectCellsMouseButtonsMask = value; }
        /// <summary>
        /// In this stub ListBoxSelectionMode is only stored, and the mouse and keyboard handlers
        /// never read it. In Syncfusion it makes the grid select whole rows the way a list box
        /// does.
        /// </summary>
        public SelectionMode ListBoxSelectionMode { get => Model.Options.ListBoxSelectionMode; set => Model.Options.ListBoxSelectionMode = value; }
        public GridRefreshCurrentCellBehavior RefreshCurrentCellBehavior { get => Model.Options.RefreshCurrentCellBehavior; set => Model.Options.RefreshCurrentCellBehavior = value; }

        // ---- view settings ------------------------------------------------------------------------------------------
        public bool ReadOnly { get => _readOnly; set { _readOnly = value; if (value) CurrentCell.CancelEdit(); } }
        public BorderStyle BorderStyle { get => _borderStyle; set { _borderStyle = value; UpdateScrollBars(); Invalidate(); } }
        public GridScrollbarMode HScrollBehavior { get => _hScrollBehavior; set { _hScrollBehavior = value; UpdateScrollBars(); } }
        public GridScrollbarMode VScrollBehavior { get => _vScrollBehavior; set { _vScrollBehavior = value; UpdateScrollBars(); } }
        /// <summary>
        /// HorizontalThumbTrack, VerticalThumbTrack, SmartSizeBox, ThemesEnabled,
        /// OptimizeInsertRemoveCells, UseListChangedEvent and AllowDragSelectedCols are only stored
        /// in this stub. Nothing reads them, so the grid always scrolls while a thumb is dragged,
        /// never draws with visual styles and never lets selected columns be dragged to a new
        /// place. Syncfusion honours these flags, for example scrolling only when the thumb is
        /// released if thumb tracking is off.
        /// </summary>
        public bool HorizontalThumbTrack { get; set; }
        public bool VerticalThumbTrack { get; set; }
        public bool SmartSizeBox { get; set; }
        public bool ThemesEnabled { get; set; }
        public GridSerializeCellsBehavior SerializeCellsBehavior { get; set; }
        public bool OptimizeInsertRemoveCells { get; set; }
        public bool UseListChangedEvent { get; set; }
        public bool AllowDragSelectedCols { get; set; }
        public bool AllowResizeToFit { get; set; } = true;

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new bool HScroll { get => _hScroll.Visible; set { HScrollBehavior = value ? GridScrollbarMode.Automatic : GridScrollbarMode.Disabled; } }
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new bool VScroll { get => _vScroll.Visible; set { VScrollBehavior = value ? GridScrollbarMode.Automatic : GridScrollbarMode.Disabled; } }

        public GridColWidthCollection ColWidthEntries => new GridColWidthCollection(this);
        public GridRowHeightCollection RowHeightEntries => new GridRowHeightCollection(this);
        public GridCellInfoCollection GridCells => new GridCellInfoCollection(this);
        public GridCommandStack CommandStack => Model.CommandStack;
        public GridScrollBar VScrollBar => new GridScrollBar(this, _vScroll);
        public GridScrollBar HScrollBar => new GridScrollBar(this, _hScroll);
        public int MinResizeColSize { get; set; }
        public int MinResizeRowSize { get; set; }
        public Color AlphaBlendSelectionColor { get; set; } = Color.FromArgb(64, SystemColors.Highlight);
        public bool WantEnterKey { get => Model.Options.WantEnterKey; set => Model.Options.WantEnterKey = value; }
        public bool WantEscapeKey { get; set; } = true;
        public GridCellRendererBase CurrentCellRenderer => CurrentCell.Renderer;

        protected override Size DefaultSize => new Size(240, 150);

        // ---- update -------------------------------------------------------------------------------------------------
        public void BeginUpdate() { _updateCount++; Model.BeginUpdate(); }
        public void EndUpdate() { if (_updateCount > 0) _updateCount--; Model.EndUpdate(); if (_updateCount == 0) OnModelLayoutChanged(); }
        public void EndUpdate(bool update) => EndUpdate();
        public void ResetVolatileData() => Model.ResetVolatileData();
        /// <summary>Holds back repainting for cell changes until <see cref="ResumeChangeEvents"/>.</summary>
        public void SuspendChangeEvents() => Model.BeginUpdate();
        public void ResumeChangeEvents() => Model.EndUpdate();
        public bool EndEdit() => CurrentCell.EndEdit();
        public void ChangeCells(GridRangeInfo range, GridStyleInfo style) => Model.ChangeCells(range, style);
        public void SetColWidth(int from, int to, int width) => ColWidths.SetRange(from, to, width);
        public void SetColWidth(int from, int to, int[] widths) { for (int i = from; i <= to && i - from < widths.Length; i++) ColWidths[i] = widths[i - from]; }
        public void SetTopRow(int rowIndex) => TopRowIndex = rowIndex;
        public bool IsVisibleCell(int rowIndex, int colIndex) => !RangeInfoToRectangle(GridRangeInfo.Cell(rowIndex, colIndex)).IsEmpty;
        public GridRangeInfo PointToRangeInfo(Point pt) => PointToRowCol(pt, out int r, out int c) ? GridRangeInfo.Cell(r, c) : GridRangeInfo.Empty;

        internal void OnModelLayoutChanged()
        {
            if (_updateCount > 0 || IsDisposed) return;
            // No current cell stays in rows or columns the grid no longer has.
            if (CurrentCell.RowIndex > RowCount || CurrentCell.ColIndex > ColCount) CurrentCell.Deactivate(true);
            CurrentCell.RefreshRenderer();
            UpdateScrollBars();
            CurrentCell.RepositionEditor();
            Invalidate();
        }

        internal void InvalidateCell(int row, int col)
        {
            if (_updateCount > 0) return;
            if (row == CurrentCell.RowIndex && col == CurrentCell.ColIndex) CurrentCell.RefreshRenderer();
            var r = RangeInfoToRectangle(GridRangeInfo.Cell(row, col));
            if (r.IsEmpty) return;
            r.Inflate(2, 2);
            Invalidate(r);
        }

        public void InvalidateRange(GridRangeInfo range) => InvalidateRange(range, GridRangeOptions.None);
        public void InvalidateRange(GridRangeInfo range, GridRangeOptions options)
        {
            var r = RangeInfoToRectangle(range);
            if (!r.IsEmpty) { r.Inflate(2, 2); Invalidate(r); }
        }
        public void RefreshRange(GridRangeInfo range) { InvalidateRange(range); Update(); }
        /// <summary>
        /// Here invalidateOnly is ignored and this overload only invalidates, so unlike the
        /// one-argument overload it never repaints at once. In Syncfusion, passing false also
        /// forces the immediate update.
        /// </summary>
        public void RefreshRange(GridRangeInfo range, bool invalidateOnly) => InvalidateRange(range);

        // ---- layout -------------------------------------------------------------------------------------------------
        internal struct Span { public int Index, Pos, Size; }

        private int BorderWidth => _borderStyle == BorderStyle.None ? 0 : _borderStyle == BorderStyle.FixedSingle ? 1 : 2;

        /// <summary>The area the cells are drawn in, inside the border and the scroll bars.</summary>
        public Rectangle GridBounds
        {
            get
            {
                if (_gridBounds.HasValue) return _gridBounds.Value;
                int b = BorderWidth;
                return new Rectangle(b, b, Math.Max(0, ClientSize.Width - 2 * b - (_vScroll.Visible ? _vScroll.Width : 0)),
                    Math.Max(0, ClientSize.Height - 2 * b - (_hScroll.Visible ? _hScroll.Height : 0)));
            }
            set => _gridBounds = value;
        }
        public void ResetGridBounds() { _gridBounds = null; Invalidate(); }

        private bool RowVisible(int r) => !(r == 0 && !Properties.ColHeaders) && !Rows.IsHidden(r) && RowHeights[r] > 0;
        private bool ColVisible(int c) => !(c == 0 && !Properties.RowHeaders) && !Cols.IsHidden(c) && ColWidths[c] > 0;
        private int FirstScrollRow => Math.Min(Rows.FrozenCount + 1, Math.Max(RowCount, 0) + 1);
        private int FirstScrollCol => Math.Min(Cols.FrozenCount + 1, Math.Max(ColCount, 0) + 1);

        public int TopRowIndex
        {
            get => Math.Max(FirstScrollRow, Math.Min(_topRowIndex < 0 ? FirstScrollRow : _topRowIndex, Math.Max(FirstScrollRow, RowCount)));
            set { if (value != _topRowIndex) { _topRowIndex = value; UpdateScrollBars(); CurrentCell.RepositionEditor(); Invalidate(); } }
        }
        public int LeftColIndex
        {
            get => Math.Max(FirstScrollCol, Math.Min(_leftColIndex < 0 ? FirstScrollCol : _leftColIndex, Math.Max(FirstScrollCol, ColCount)));
            set { if (value != _leftColIndex) { _leftColIndex = value; UpdateScrollBars(); CurrentCell.RepositionEditor(); Invalidate(); } }
        }

        internal List<Span> RowSpans(int origin, int extent, int top) => Spans(true, origin, extent, top);
        internal List<Span> ColSpans(int origin, int extent, int left) => Spans(false, origin, extent, left);

        private List<Span> Spans(bool rows, int origin, int extent, int first)
        {
            var list = new List<Span>();
            int pos = origin, end = origin + extent;
            int frozen = rows ? Rows.FrozenCount : Cols.FrozenCount, count = rows ? RowCount : ColCount;
            var sizes = rows ? RowHeights : ColWidths;
            for (int i = 0; i <= Math.Min(frozen, count) && pos < end; i++)
                if (rows ? RowVisible(i) : ColVisible(i)) { list.Add(new Span { Index = i, Pos = pos, Size = sizes[i] }); pos += sizes[i]; }
            for (int i = Math.Max(first, frozen + 1); i <= count && pos < end; i++)
                if (rows ? RowVisible(i) : ColVisible(i)) { list.Add(new Span { Index = i, Pos = pos, Size = sizes[i] }); pos += sizes[i]; }
            return list;
        }

        private void UpdateScrollBars()
        {
            if (_model == null || IsDisposed) return;
            _inScrollUpdate = true;
            try
            {
                for (int pass = 0; pass < 2; pass++)
                {
                    var gb = GridBounds;
                    int rows = RowCount - FirstScrollRow + 1, cols = ColCount - FirstScrollCol + 1;
                    int frozenH = Model.RowHeights.GetTotal(0, Math.Min(Rows.FrozenCount, RowCount)), frozenW = Model.ColWidths.GetTotal(0, Math.Min(Cols.FrozenCount, ColCount));
                    int totalH = frozenH + (rows > 0 ? Model.RowHeights.GetTotal(FirstScrollRow, RowCount) : 0);
                    int totalW = frozenW + (cols > 0 ? Model.ColWidths.GetTotal(FirstScrollCol, ColCount) : 0);
                    bool v = (_vScrollBehavior & (GridScrollbarMode.Enabled | GridScrollbarMode.Automatic)) != 0 && rows > 0 && (totalH > gb.Height + (_vScroll.Visible ? 0 : 0) || _topRowIndex > FirstScrollRow);
                    bool h = (_hScrollBehavior & (GridScrollbarMode.Enabled | GridScrollbarMode.Automatic)) != 0 && cols > 0 && (totalW > gb.Width || _leftColIndex > FirstScrollCol);
                    _vScroll.Visible = v;
                    _hScroll.Visible = h;
                }
                int b = BorderWidth;
                _vScroll.SetBounds(ClientSize.Width - b - _vScroll.Width, b, _vScroll.Width, Math.Max(0, ClientSize.Height - 2 * b - (_hScroll.Visible ? _hScroll.Height : 0)));
                _hScroll.SetBounds(b, ClientSize.Height - b - _hScroll.Height, Math.Max(0, ClientSize.Width - 2 * b - (_vScroll.Visible ? _vScroll.Width : 0)), _hScroll.Height);
                if (_vScroll.Visible)
                {
                    // LargeChange is 1 here, so a click in the scroll bar track moves a single
                    // row. In Syncfusion a track click scrolls by a page of visible rows.
                    _vScroll.Minimum = 0; _vScroll.Maximum = Math.Max(0, RowCount - FirstScrollRow); _vScroll.LargeChange = 1; _vScroll.SmallChange = 1;
                    _vScroll.Value = Math.Max(0, Math.Min(_vScroll.Maximum, TopRowIndex - FirstScrollRow));
                }
                if (_hScroll.Visible)
                {
                    // As with the vertical bar, a track click moves one column here rather than a
                    // visible page as in Syncfusion.
                    _hScroll.Minimum = 0; _hScroll.Maximum = Math.Max(0, ColCount - FirstScrollCol); _hScroll.LargeChange = 1; _hScroll.SmallChange = 1;
                    _hScroll.Value = Math.Max(0, Math.Min(_hScroll.Maximum, LeftColIndex - FirstScrollCol));
                }
            }
            finally { _inScrollUpdate = false; }
        }

        protected override void OnLayout(LayoutEventArgs levent) { base.OnLayout(levent); UpdateScrollBars(); }
        protected override void OnResize(EventArgs e) { base.OnResize(e); UpdateScrollBars(); CurrentCell.RepositionEditor(); Invalidate(); }
        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); Invalidate(); }

        /// <summary>The cell under a point of the control; False when the point is outside the cells.</summary>
        public bool PointToRowCol(Point pt, out int rowIndex, out int colIndex) => PointToRowCol(pt, out rowIndex, out colIndex, -1);

        public bool PointToRowCol(Point pt, out int rowIndex, out int colIndex, int allowOutside)
        {
            rowIndex = colIndex = -1;
            var gb = GridBounds;
            foreach (var s in RowSpans(gb.Top, gb.Height, TopRowIndex)) if (pt.Y >= s.Pos && pt.Y < s.Pos + s.Size) rowIndex = s.Index;
            foreach (var s in ColSpans(gb.Left, gb.Width, LeftColIndex)) if (pt.X >= s.Pos && pt.X < s.Pos + s.Size) colIndex = s.Index;
            if (rowIndex >= 0 && colIndex >= 0 && CoveredRanges.Find(rowIndex, colIndex, out var cr)) { rowIndex = cr.Top; colIndex = cr.Left; }
            return rowIndex >= 0 && colIndex >= 0;
        }

        /// <summary>The client rectangle of the visible part of a range (empty when none of it is visible).</summary>
        internal Rectangle RangeInfoToRectangle(GridRangeInfo range)
        {
            var r = range.ExpandRange(0, 0, RowCount, ColCount);
            if (r.IsEmpty) return Rectangle.Empty;
            if (r.Height == 1 && r.Width == 1 && CoveredRanges.Find(r.Top, r.Left, out var cr)) r = cr;
            var gb = GridBounds;
            int top = int.MaxValue, bottom = int.MinValue, left = int.MaxValue, right = int.MinValue;
            foreach (var s in RowSpans(gb.Top, gb.Height, TopRowIndex))
                if (s.Index >= r.Top && s.Index <= r.Bottom) { top = Math.Min(top, s.Pos); bottom = Math.Max(bottom, s.Pos + s.Size); }
            foreach (var s in ColSpans(gb.Left, gb.Width, LeftColIndex))
                if (s.Index >= r.Left && s.Index <= r.Right) { left = Math.Min(left, s.Pos); right = Math.Max(right, s.Pos + s.Size); }
            if (top == int.MaxValue || left == int.MaxValue) return Rectangle.Empty;
            return Rectangle.FromLTRB(left, top, right, bottom);
        }

        /// <summary>Scrolls so that the cell is visible.</summary>
        public void ScrollCellInView(int rowIndex, int colIndex)
        {
            var gb = GridBounds;
            if (rowIndex > Rows.FrozenCount && rowIndex <= RowCount)
            {
                if (rowIndex < TopRowIndex) TopRowIndex = rowIndex;
                else
                {
                    for (int guard = 0; guard < RowCount; guard++)
                    {
                        var spans = RowSpans(gb.Top, gb.Height, TopRowIndex);
                        var last = spans.Count > 0 ? spans[spans.Count - 1] : default(Span);
                        bool fully = spans.Exists(s => s.Index == rowIndex && s.Pos + s.Size <= gb.Bottom);
                        if (fully || TopRowIndex >= rowIndex || spans.Count == 0 || last.Index < rowIndex && last.Pos + last.Size < gb.Bottom) break;
                        TopRowIndex = TopRowIndex + 1;
                    }
                }
            }
            if (colIndex > Cols.FrozenCount && colIndex <= ColCount)
            {
                if (colIndex < LeftColIndex) LeftColIndex = colIndex;
                else
                {
                    for (int guard = 0; guard < ColCount; guard++)
                    {
                        var spans = ColSpans(gb.Left, gb.Width, LeftColIndex);
                        var last = spans.Count > 0 ? spans[spans.Count - 1] : default(Span);
                        bool fully = spans.Exists(s => s.Index == colIndex && s.Pos + s.Size <= gb.Right);
                        if (fully || LeftColIndex >= colIndex || spans.Count == 0 || last.Index < colIndex && last.Pos + last.Size < gb.Right) break;
                        LeftColIndex = LeftColIndex + 1;
                    }
                }
            }
        }

        // ---- drawing ------------------------------------------------------------------------------------------------
        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            using (var b = new SolidBrush(Properties.BackgroundColor)) g.FillRectangle(b, ClientRectangle);
            var gb = GridBounds;
            var state = g.Save();
            g.SetClip(gb, System.Drawing.Drawing2D.CombineMode.Intersect);
            PaintCells(g, gb, TopRowIndex, LeftColIndex, true);
            g.Restore(state);
            if (_vScroll.Visible && _hScroll.Visible)
                g.FillRectangle(SystemBrushes.Control, _vScroll.Left, _hScroll.Top, _vScroll.Width, _hScroll.Height);
            if (_borderStyle == BorderStyle.Fixed3D) ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Sunken);
            else if (_borderStyle == BorderStyle.FixedSingle) ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.WindowFrame, ButtonBorderStyle.Solid);
            base.OnPaint(e);
        }

        /// <summary>Draws the grid (headers and the cells from TopRowIndex / LeftColIndex on) into a rectangle of <paramref name="g"/>.</summary>
        public void DrawGrid(Graphics g, Rectangle bounds, bool useGridBounds)
        {
            var state = g.Save();
            g.SetClip(bounds);
            using (var b = new SolidBrush(Properties.BackgroundColor)) g.FillRectangle(b, bounds);
            PaintCells(g, bounds, TopRowIndex, LeftColIndex, false);
            g.Restore(state);
        }
        public void DrawGrid(Graphics g, Rectangle bounds) => DrawGrid(g, bounds, false);

        private void PaintCells(Graphics g, Rectangle area, int topRow, int leftCol, bool interactive)
        {
            var rows = RowSpans(area.Top, area.Height, topRow);
            var cols = ColSpans(area.Left, area.Width, leftCol);
            var rowPos = new Dictionary<int, Span>();
            var colPos = new Dictionary<int, Span>();
            foreach (var r in rows) rowPos[r.Index] = r;
            foreach (var c in cols) colPos[c.Index] = c;
            var drawnCovered = new HashSet<GridRangeInfo>();
            using (var linePen = new Pen(SystemColors.ControlDark))
            {
                foreach (var r in rows)
                    foreach (var c in cols)
                    {
                        int row = r.Index, col = c.Index;
                        var rect = new Rectangle(c.Pos, r.Pos, c.Size, r.Size);
                        if (CoveredRanges.Find(row, col, out var cr))
                        {
                            if (drawnCovered.Contains(cr)) continue;
                            drawnCovered.Add(cr);
                            rect = CoveredRect(cr, rowPos, colPos);
                            row = cr.Top; col = cr.Left;
                        }
                        DrawCell(g, rect, row, col, linePen, interactive);
                    }
            }
            if (!interactive) return;
            // selection and current cell
            foreach (GridRangeInfo range in Selections.Ranges)
            {
                var rr = range.ExpandRange(Rows.HeaderCount + 1, Cols.HeaderCount + 1, RowCount, ColCount);
                if (rr.IsEmpty) continue;
                var sel = SpanRect(rr, rows, cols);
                if (sel.IsEmpty) continue;
                using (var b = new SolidBrush(AlphaBlendSelectionColor)) g.FillRectangle(b, sel);
                if (ExcelLikeSelectionFrame) using (var p = new Pen(SystemColors.Highlight, 2)) g.DrawRectangle(p, sel.X + 1, sel.Y + 1, sel.Width - 2, sel.Height - 2);
            }
            var cc = CurrentCell;
            var behavior = ShowCurrentCellBorderBehavior;
            if (cc.HasCurrentCell && behavior != GridShowCurrentCellBorder.HideAlways && (behavior != GridShowCurrentCellBorder.WhenGridActive || ContainsFocus))
            {
                var cur = SpanRect(CoveredRanges.Find(cc.RowIndex, cc.ColIndex, out var ccr) ? ccr : GridRangeInfo.Cell(cc.RowIndex, cc.ColIndex), rows, cols);
                if (!cur.IsEmpty)
                {
                    var color = behavior == GridShowCurrentCellBorder.GrayWhenLostFocus && !ContainsFocus ? SystemColors.GrayText : SystemColors.WindowText;
                    using (var p = new Pen(color, 2)) g.DrawRectangle(p, cur.X + 1, cur.Y + 1, cur.Width - 2, cur.Height - 2);
                }
            }
        }

        private static Rectangle SpanRect(GridRangeInfo r, List<Span> rows, List<Span> cols)
        {
            int top = int.MaxValue, bottom = int.MinValue, left = int.MaxValue, right = int.MinValue;
            foreach (var s in rows) if (s.Index >= r.Top && s.Index <= r.Bottom) { top = Math.Min(top, s.Pos); bottom = Math.Max(bottom, s.Pos + s.Size); }
            foreach (var s in cols) if (s.Index >= r.Left && s.Index <= r.Right) { left = Math.Min(left, s.Pos); right = Math.Max(right, s.Pos + s.Size); }
            return top == int.MaxValue || left == int.MaxValue ? Rectangle.Empty : Rectangle.FromLTRB(left, top, right, bottom);
        }

        private Rectangle CoveredRect(GridRangeInfo cr, Dictionary<int, Span> rowPos, Dictionary<int, Span> colPos)
        {
            int top = int.MaxValue, bottom = int.MinValue, left = int.MaxValue, right = int.MinValue;
            for (int r = cr.Top; r <= cr.Bottom; r++) if (rowPos.TryGetValue(r, out var s)) { top = Math.Min(top, s.Pos); bottom = Math.Max(bottom, s.Pos + s.Size); }
            for (int c = cr.Left; c <= cr.Right; c++) if (colPos.TryGetValue(c, out var s)) { left = Math.Min(left, s.Pos); right = Math.Max(right, s.Pos + s.Size); }
            return Rectangle.FromLTRB(left, top, right, bottom);
        }

        /// <summary>The style a cell is drawn with: its resolved style after PrepareViewStyleInfo handlers.</summary>
        internal GridStyleInfo GetViewStyleInfo(int row, int col)
        {
            var style = Model.GetViewStyle(row, col);
            OnPrepareViewStyleInfo(new GridPrepareViewStyleInfoEventArgs(row, col, style));
            return style;
        }

        protected virtual void OnPrepareViewStyleInfo(GridPrepareViewStyleInfoEventArgs e) => PrepareViewStyleInfo?.Invoke(this, e);

        internal GridCellRendererBase GetCellRenderer(string cellType) => Model.CellModels.For(cellType).GetRenderer(this);
        internal GridCellRendererBase GetCellRenderer(int rowIndex, int colIndex) => GetCellRenderer(Model.GetViewStyle(rowIndex, colIndex).CellType);

        private void DrawCell(Graphics g, Rectangle rect, int row, int col, Pen linePen, bool interactive)
        {
            var style = GetViewStyleInfo(row, col);
            var renderer = GetCellRenderer(style.CellType);
            var de = new GridDrawCellEventArgs(g, renderer, rect, row, col, style);
            {
                bool editing = interactive && CurrentCell.IsEditing && CurrentCell.RowIndex == row && CurrentCell.ColIndex == col;
                if (!editing || renderer.Editor == null)
                {
                    int rr = renderer.RowIndex, rc = renderer.ColIndex;
                    if (CurrentCell.Renderer != renderer) { renderer.RowIndex = row; renderer.ColIndex = col; }
                    renderer.Draw(g, rect, row, col, style);
                    if (CurrentCell.Renderer != renderer) { renderer.RowIndex = rr; renderer.ColIndex = rc; }
                }
                else style.Interior.Fill(g, rect);
            }
            g.DrawLine(linePen, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1);
            g.DrawLine(linePen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1);
            DrawBorders(g, rect, style);
            CellDrawn?.Invoke(this, de);
        }

        private static void DrawBorders(Graphics g, Rectangle r, GridStyleInfo style)
        {
            var b = style.Borders;
            DrawBorder(g, b.Top, r.Left, r.Top, r.Right - 1, r.Top);
            DrawBorder(g, b.Bottom, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1);
            DrawBorder(g, b.Left, r.Left, r.Top, r.Left, r.Bottom - 1);
            DrawBorder(g, b.Right, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1);
        }

        private static void DrawBorder(Graphics g, GridBorder border, int x1, int y1, int x2, int y2)
        {
            if (border == null || border.IsEmpty) return;
            var color = border.Color.IsEmpty ? SystemColors.WindowText : border.Color;
            if (border.Style == GridBorderStyle.SolidDarkBorder) color = SystemColors.ControlDark;
            else if (border.Style == GridBorderStyle.SolidLightBorder) color = SystemColors.ControlLight;
            using (var p = new Pen(color, Math.Max(1, border.Width)))
            {
                switch (border.Style)
                {
                    case GridBorderStyle.Dotted: p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot; break;
                    case GridBorderStyle.Dashed: p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash; break;
                    case GridBorderStyle.DashDot: p.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot; break;
                    case GridBorderStyle.DashDotDot: p.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDotDot; break;
                }
                g.DrawLine(p, x1, y1, x2, y2);
            }
        }

        // ---- mouse --------------------------------------------------------------------------------------------------
        private int _resizeCol = -1, _resizeStartX, _resizeStartWidth;
        private int _downRow = -1, _downCol = -1;
        private GridRangeInfo _anchor;
        private bool _selecting;

        /// <summary>
        /// This stub finds only column borders, and only within the header rows, so rows can never
        /// be resized with the mouse, ResizeRowsBehavior and MinResizeRowSize are never read, and
        /// ResizingRows is never raised. Syncfusion also resizes rows by dragging row header
        /// borders.
        /// </summary>
        private int ColumnBorderAt(Point p)
        {
            var gb = GridBounds;
            var rowSpans = RowSpans(gb.Top, gb.Height, TopRowIndex);
            if (rowSpans.Count == 0 || rowSpans[0].Index > Rows.HeaderCount || p.Y >= rowSpans[0].Pos + HeaderHeight(rowSpans)) return -1;
            foreach (var s in ColSpans(gb.Left, gb.Width, LeftColIndex))
                if (Math.Abs(p.X - (s.Pos + s.Size)) <= 3) return s.Index;
            return -1;
        }

        private int HeaderHeight(List<Span> rowSpans)
        {
            int h = 0;
            foreach (var s in rowSpans) if (s.Index <= Rows.HeaderCount) h += s.Size;
            return h;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (!Focused && !ContainsFocus) Focus();
            var cme = new CancelMouseEventArgs(e);
            GridControlMouseDown?.Invoke(this, cme);
            if (cme.Cancel) { base.OnMouseDown(e); return; }
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left && (e.Button & SelectCellsMouseButtonsMask) == 0) return;
            int border = ColumnBorderAt(e.Location);
            // Any ResizeColsBehavior other than None allows a drag here; the finer options
            // Syncfusion's resize flags carry are not told apart.
            if (border >= 0 && e.Button == MouseButtons.Left && ResizeColsBehavior != GridResizeCellsBehavior.None)
            {
                _resizeCol = border; _resizeStartX = e.X; _resizeStartWidth = ColWidths[border];
                Capture = true;
                return;
            }
            if (!PointToRowCol(e.Location, out int row, out int col)) return;
            _downRow = row; _downCol = col;
            bool rowHeader = col <= Cols.HeaderCount, colHeader = row <= Rows.HeaderCount;
            var flags = AllowSelection;
            bool ctrl = (ModifierKeys & Keys.Control) != 0 && (flags & GridSelectionFlags.Multiple) != 0;
            bool shift = (ModifierKeys & Keys.Shift) != 0 && (flags & GridSelectionFlags.Shift) != 0 && _anchor != null;
            GridRangeInfo range = null;
            if (rowHeader && colHeader) { if ((flags & GridSelectionFlags.Table) != 0) range = GridRangeInfo.Table(); }
            else if (colHeader) { if ((flags & GridSelectionFlags.Column) != 0) range = GridRangeInfo.Col(col); }
            else if (rowHeader) { if ((flags & GridSelectionFlags.Row) != 0) range = GridRangeInfo.Row(row); }
            else
            {
                if (!CurrentCell.MoveTo(row, col, GridSetCurrentCellOptions.SetFocus | GridSetCurrentCellOptions.ScrollInView)) return;
                if ((flags & GridSelectionFlags.Cell) != 0) range = GridRangeInfo.Cell(row, col);
            }
            if (range == null) { if (!ctrl) Selections.Clear(); return; }
            if (shift) range = Union(_anchor, range);
            else _anchor = range;
            if (!ctrl) Selections.Clear();
            if (!(range.IsCells && range.Height == 1 && range.Width == 1 && !ctrl && !shift)) Selections.SelectRange(range, true);
            _selecting = true;
            Capture = true;
        }

        private static GridRangeInfo Union(GridRangeInfo a, GridRangeInfo b)
        {
            if (a.IsRows && b.IsRows) return GridRangeInfo.Rows(Math.Min(a.Top, b.Top), Math.Max(a.Bottom, b.Bottom));
            if (a.IsCols && b.IsCols) return GridRangeInfo.Cols(Math.Min(a.Left, b.Left), Math.Max(a.Right, b.Right));
            if (a.IsTable || b.IsTable) return GridRangeInfo.Table();
            return GridRangeInfo.Cells(Math.Min(a.Top, b.Top), Math.Min(a.Left, b.Left), Math.Max(a.Bottom, b.Bottom), Math.Max(a.Right, b.Right));
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_resizeCol >= 0)
            {
                int w = Math.Max(MinResizeColSize, _resizeStartWidth + e.X - _resizeStartX);
                var re = new GridResizingColumnsEventArgs(GridRangeInfo.Col(_resizeCol), w, GridResizeCellsReason.MouseMove);
                OnResizingColumns(re);
                if (!re.Cancel) ColWidths[_resizeCol] = re.Width;
                return;
            }
            Cursor = ColumnBorderAt(e.Location) >= 0 && ResizeColsBehavior != GridResizeCellsBehavior.None ? Cursors.VSplit : Cursors.Default;
            if (_selecting && e.Button == MouseButtons.Left && _anchor != null && PointToRowCol(e.Location, out int row, out int col))
            {
                GridRangeInfo target = _anchor.IsRows ? GridRangeInfo.Row(row) : _anchor.IsCols ? GridRangeInfo.Col(col) : _anchor.IsCells ? GridRangeInfo.Cell(row, col) : null;
                if (target == null) return;
                var range = Union(_anchor, target);
                if (Selections.Ranges.Count == 1 && Equals(Selections.Ranges.ActiveRange, range)) return;
                if (range.IsCells && range.Height == 1 && range.Width == 1 && Selections.Ranges.Count == 0) return;
                if ((AllowSelection & GridSelectionFlags.Multiple) == 0 || (ModifierKeys & Keys.Control) == 0) Selections.Ranges.Clear();
                else Selections.Ranges.Remove(Selections.Ranges.ActiveRange);
                Selections.SelectRange(range, true);
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            Capture = false;
            _selecting = false;
            if (_resizeCol >= 0)
            {
                var re = new GridResizingColumnsEventArgs(GridRangeInfo.Col(_resizeCol), ColWidths[_resizeCol], GridResizeCellsReason.MouseUp);
                OnResizingColumns(re);
                if (!re.Cancel) ColWidths[_resizeCol] = re.Width;
                _resizeCol = -1;
                return;
            }
            if (!PointToRowCol(e.Location, out int row, out int col) || row != _downRow || col != _downCol) return;
            var ce = new GridCellClickEventArgs(row, col, e);
            OnCellClick(ce);
            if (ce.Cancel) return;
            if (row > Rows.HeaderCount && col > Cols.HeaderCount && CurrentCell.RowIndex == row && CurrentCell.ColIndex == col)
            {
                var style = GetViewStyleInfo(row, col);
                var renderer = CurrentCell.Renderer;
                var rect = RangeInfoToRectangle(GridRangeInfo.Cell(row, col));
                renderer?.OnMouseClick(e, rect, style);
                var a = ActivateCurrentCellBehavior;
                if (!CurrentCell.IsEditing && (a == GridCellActivateAction.ClickOnCell || a == GridCellActivateAction.SelectAll || a == GridCellActivateAction.PositionCaret || a == GridCellActivateAction.ClickOnTextEdit))
                    CurrentCell.BeginEdit(a == GridCellActivateAction.SelectAll);
            }
        }

        protected virtual void OnCellClick(GridCellClickEventArgs e) => CellClick?.Invoke(this, e);

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            int border = ColumnBorderAt(e.Location);
            if (border >= 0)
            {
                var re = new GridResizingColumnsEventArgs(GridRangeInfo.Col(border), ColWidths[border], GridResizeCellsReason.DoubleClick);
                OnResizingColumns(re);
                if (!re.Cancel && AllowResizeToFit) ColWidths.ResizeToFit(GridRangeInfo.Col(border), GridResizeToFitOptions.IncludeHeaders);
                return;
            }
            if (!PointToRowCol(e.Location, out int row, out int col)) return;
            CellDoubleClick?.Invoke(this, new GridCellClickEventArgs(row, col, e));
            if (ActivateCurrentCellBehavior == GridCellActivateAction.DblClickOnCell && CurrentCell.RowIndex == row && CurrentCell.ColIndex == col)
                CurrentCell.BeginEdit();
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (!_vScroll.Visible) return;
            int step = e.Delta > 0 ? -3 : 3;
            TopRowIndex = Math.Max(FirstScrollRow, Math.Min(RowCount, TopRowIndex + step));
        }

        protected virtual void OnResizingColumns(GridResizingColumnsEventArgs e) => ResizingColumns?.Invoke(this, e);

        // ---- keyboard -----------------------------------------------------------------------------------------------
        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                // Home and End are taken as input keys, but HandleNavigationKey has no case for
                // them, so in this stub they do nothing. In Syncfusion they move the current cell
                // along the row.
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.Home: case Keys.End: case Keys.PageUp: case Keys.PageDown: return true;
                case Keys.Enter: return Model.Options.WantEnterKey;
                case Keys.Tab: return WantTabKey;
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            if (CurrentCell.HasCurrentCell)
            {
                CurrentCellKeyDown?.Invoke(this, e);
                if (e.Handled) return;
            }
            HandleNavigationKey(e, false);
        }

        /// <summary>Moves the current cell, starts editing or runs clipboard commands for a key.</summary>
        internal void HandleNavigationKey(KeyEventArgs e, bool fromEditor)
        {
            var cc = CurrentCell;
            int row = cc.RowIndex, col = cc.ColIndex;
            switch (e.KeyCode)
            {
                case Keys.Up: Move(row - 1, col); e.Handled = true; break;
                case Keys.Down: Move(row + 1, col); e.Handled = true; break;
                case Keys.Left: if (!fromEditor) { Move(row, col - 1); e.Handled = true; } break;
                case Keys.Right: if (!fromEditor) { Move(row, col + 1); e.Handled = true; } break;
                // PageDown and PageUp move a fixed 10 rows in this stub, whatever the row heights.
                // Syncfusion moves by the rows that fit in the visible area.
                case Keys.PageDown: Move(row + 10, col); e.Handled = true; break;
                case Keys.PageUp: Move(row - 10, col); e.Handled = true; break;
                case Keys.Enter:
                    if (fromEditor) cc.EndEdit();
                    var d = EnterKeyBehavior;
                    if (d == GridDirectionType.Down) Move(row + 1, col);
                    else if (d == GridDirectionType.Right) Move(row, col + 1);
                    else if (d == GridDirectionType.Up) Move(row - 1, col);
                    else if (d == GridDirectionType.Left) Move(row, col - 1);
                    e.Handled = true;
                    break;
                case Keys.Tab:
                    if (!WantTabKey) break;
                    if (fromEditor) cc.EndEdit();
                    // Shift only reverses the Tab direction here. Shift with an arrow key moves
                    // the current cell like a plain arrow, because Move clears the selection
                    // instead of extending it, unlike Syncfusion, where Shift plus an arrow
                    // extends the selected range.
                    Move(row, col + (e.Shift ? -1 : 1));
                    e.Handled = true;
                    break;
                case Keys.Escape:
                    if (fromEditor) { cc.CancelEdit(); e.Handled = true; }
                    break;
                case Keys.F2:
                    if (!fromEditor) { cc.BeginEdit(); e.Handled = true; }
                    break;
                case Keys.Delete:
                    if (fromEditor) break;
                    var de = new CancelEventArgs();
                    CurrentCellDeleting?.Invoke(this, de);
                    if (!de.Cancel) { Selections.GetSelectedRanges(out var list, true); Model.ClearCells(list, false); }
                    e.Handled = true;
                    break;
                case Keys.C: if (e.Control && !fromEditor) { CutPaste.Copy(); e.Handled = true; } break;
                case Keys.X: if (e.Control && !fromEditor) { CutPaste.Cut(); e.Handled = true; } break;
                case Keys.V: if (e.Control && !fromEditor) { CutPaste.Paste(); e.Handled = true; } break;
            }
        }

        /// <summary>Moves the current cell, wrapping to the next row as WrapCellBehavior says.</summary>
        private void Move(int row, int col)
        {
            int firstRow = Rows.HeaderCount + 1, firstCol = Cols.HeaderCount + 1;
            if (col > ColCount && Model.Options.WrapCellBehavior != GridWrapCellBehavior.None && row < RowCount) { row++; col = firstCol; }
            else if (col < firstCol && Model.Options.WrapCellBehavior != GridWrapCellBehavior.None && row > firstRow) { row--; col = ColCount; }
            else if (row > RowCount && Model.Options.WrapCellBehavior == GridWrapCellBehavior.WrapGrid) row = firstRow;
            while (row >= firstRow && row <= RowCount && Rows.IsHidden(row)) row += row > CurrentCell.RowIndex ? 1 : -1;
            while (col >= firstCol && col <= ColCount && Cols.IsHidden(col)) col += col > CurrentCell.ColIndex ? 1 : -1;
            row = Math.Max(firstRow, Math.Min(RowCount, row));
            col = Math.Max(firstCol, Math.Min(ColCount, col));
            if (!CurrentCell.HasCurrentCell && RowCount >= firstRow && ColCount >= firstCol) { CurrentCell.MoveTo(firstRow, firstCol); return; }
            if (row != CurrentCell.RowIndex || col != CurrentCell.ColIndex)
            {
                // Each keyboard move here throws away the whole selection, including ranges made
                // with the mouse, before the current cell moves.
                Selections.Clear();
                CurrentCell.MoveTo(row, col, GridSetCurrentCellOptions.ScrollInView);
            }
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || !CurrentCell.HasCurrentCell) return;
            CurrentCellKeyPress?.Invoke(this, e);
            if (e.Handled || char.IsControl(e.KeyChar)) return;
            if (!CurrentCell.IsEditing && CurrentCell.BeginEdit(false, e.KeyChar.ToString())) e.Handled = true;
        }

        internal void HookEditor(Control editor)
        {
            editor.KeyDown += (s, e) =>
            {
                CurrentCellKeyDown?.Invoke(this, e);
                if (!e.Handled) HandleNavigationKey(e, true);
                if (e.Handled) e.SuppressKeyPress = e.KeyCode == Keys.Enter || e.KeyCode == Keys.Escape || e.KeyCode == Keys.Tab;
            };
            editor.KeyPress += (s, e) => CurrentCellKeyPress?.Invoke(this, e);
            editor.PreviewKeyDown += (s, e) => { if (e.KeyCode == Keys.Tab && WantTabKey || e.KeyCode == Keys.Enter || e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) e.IsInputKey = true; };
            editor.LostFocus += (s, e) =>
            {
                CurrentCellControlLostFocus?.Invoke(this, new ControlEventArgs(editor));
                if (CurrentCell.IsEditing && !ContainsFocus && !CurrentCell.IsDroppedDown) CurrentCell.EndEdit();
            };
        }

        internal void OnEditorTextChanged() => CurrentCell.OnEditorTextChanged();

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }
        protected override void OnLeave(EventArgs e)
        {
            base.OnLeave(e);
            if (CurrentCell.IsEditing && !CurrentCell.IsDroppedDown) CurrentCell.EndEdit();
            Deactivated?.Invoke(this, EventArgs.Empty);
        }

        // ---- events -------------------------------------------------------------------------------------------------
        public event GridPrepareViewStyleInfoEventHandler PrepareViewStyleInfo;
        public event GridDrawCellEventHandler CellDrawn;
        public event GridCellClickEventHandler CellClick;
        public event GridCellClickEventHandler CellDoubleClick;
        public event GridCellClickEventHandler CheckBoxClick;
        public event CancelMouseEventHandler GridControlMouseDown;
        public event GridResizingColumnsEventHandler ResizingColumns;
        public event GridResizingRowsEventHandler ResizingRows;
        public event EventHandler Deactivated;
        public event GridCurrentCellMovingEventHandler CurrentCellMoving;
        public event GridCurrentCellMovedEventHandler CurrentCellMoved;
        public event GridCurrentCellActivatingEventHandler CurrentCellActivating;
        public event EventHandler CurrentCellActivated;
        public event CancelEventHandler CurrentCellStartEditing;
        public event CancelEventHandler CurrentCellChanging;
        public event EventHandler CurrentCellChanged;
        public event GridCurrentCellValidateStringEventHandler CurrentCellValidateString;
        public event CancelEventHandler CurrentCellAcceptedChanges;
        public event EventHandler CurrentCellEditingComplete;
        public event KeyEventHandler CurrentCellKeyDown;
        public event KeyPressEventHandler CurrentCellKeyPress;
        public event ControlEventHandler CurrentCellControlLostFocus;
        public event CancelEventHandler CurrentCellDeleting;
        public event PopupClosedEventHandler CurrentCellCloseDropDown;

        // Model events, raised again by every control showing the model, with the control as sender.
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
        internal void OnClearingCells(GridClearingCellsEventArgs e) => ClearingCells?.Invoke(this, e);
        internal void OnClipboardCanPaste(GridCutPasteEventArgs e) => ClipboardCanPaste?.Invoke(this, e);
        internal void OnClipboardPaste(GridCutPasteEventArgs e) => ClipboardPaste?.Invoke(this, e);
        internal void OnClipboardCopy(GridCutPasteEventArgs e) => ClipboardCopy?.Invoke(this, e);
        internal void OnClipboardCut(GridCutPasteEventArgs e) => ClipboardCut?.Invoke(this, e);
        internal void OnPasteCellText(GridPasteCellTextEventArgs e) => PasteCellText?.Invoke(this, e);
        internal void OnCellsChanged(GridCellsChangedEventArgs e) => CellsChanged?.Invoke(this, e);
        internal void OnSaveCellText(GridCellTextEventArgs e) => SaveCellText?.Invoke(this, e);
        internal void OnSaveCellFormattedText(GridCellTextEventArgs e) => SaveCellFormattedText?.Invoke(this, e);
        internal void OnColsHiding(GridRowColHidingEventArgs e) => ColsHiding?.Invoke(this, e);
        internal void OnColWidthsChanged(GridRowColSizeChangedEventArgs e) => ColWidthsChanged?.Invoke(this, e);
        internal void OnSelectionChanging(GridSelectionChangingEventArgs e) => SelectionChanging?.Invoke(this, e);
        internal void OnSelectionChanged(GridSelectionChangedEventArgs e) => SelectionChanged?.Invoke(this, e);

        internal bool RaiseCurrentCellMoving(GridCurrentCellMovingEventArgs e) { CurrentCellMoving?.Invoke(this, e); return !e.Cancel; }
        internal void RaiseCurrentCellMoved(GridCurrentCellMovedEventArgs e) => CurrentCellMoved?.Invoke(this, e);
        internal bool RaiseCurrentCellActivating(GridCurrentCellActivatingEventArgs e) { CurrentCellActivating?.Invoke(this, e); return !e.Cancel; }
        internal void RaiseCurrentCellActivated() => CurrentCellActivated?.Invoke(this, EventArgs.Empty);
        internal bool RaiseCurrentCellStartEditing() { var e = new CancelEventArgs(); CurrentCellStartEditing?.Invoke(this, e); return !e.Cancel; }
        internal void RaiseCurrentCellChanging(CancelEventArgs e) => CurrentCellChanging?.Invoke(this, e);
        internal void RaiseCurrentCellChanged(EventArgs e) => CurrentCellChanged?.Invoke(this, e);
        internal bool RaiseCurrentCellValidateString(string text) { var e = new GridCurrentCellValidateStringEventArgs(text); CurrentCellValidateString?.Invoke(this, e); return !e.Cancel; }
        internal bool RaiseCurrentCellAcceptedChanges() { var e = new CancelEventArgs(); CurrentCellAcceptedChanges?.Invoke(this, e); return !e.Cancel; }
        internal void RaiseCurrentCellEditingComplete() => CurrentCellEditingComplete?.Invoke(this, EventArgs.Empty);
        internal void RaiseCurrentCellCloseDropDown(PopupClosedEventArgs e) => CurrentCellCloseDropDown?.Invoke(this, e);
        internal void RaiseCheckBoxClick(GridCellClickEventArgs e) => CheckBoxClick?.Invoke(this, e);
        internal void RaiseCellsChanged(GridRangeInfo range) => Model.RaiseCellsChanged(new GridCellsChangedEventArgs(range));
        internal void RaiseSaveCellText(GridCellTextEventArgs e) => Model.RaiseSaveCellText(e);
        internal void RaiseSaveCellFormattedText(GridCellTextEventArgs e) => Model.RaiseSaveCellFormattedText(e);

        public bool ClearCells(GridRangeInfo range, bool clearStyle) => Model.ClearCells(range, clearStyle);
        public bool ClearCells(GridRangeInfoList list, bool clearStyle) => Model.ClearCells(list, clearStyle);
    }

    /// <summary>The current cell of a grid control: moving, activating and editing it.</summary>
    public class GridCurrentCell
    {
        private readonly GridControlBase _grid;
        private bool _validating;
        internal GridCurrentCell(GridControlBase grid) { _grid = grid; }

        public int RowIndex { get; private set; } = -1;
        public int ColIndex { get; private set; } = -1;
        public bool HasCurrentCell => RowIndex >= 0 && ColIndex >= 0;
        public bool IsEditing { get; private set; }
        internal bool IsModified { get; set; }
        public bool ActivateOnGotFocus { get; set; } = true;
        public GridRangeInfo RangeInfo => HasCurrentCell ? GridRangeInfo.Cell(RowIndex, ColIndex) : GridRangeInfo.Empty;
        public GridCellRendererBase Renderer { get; private set; }
        public GridCellModelBase Model => Renderer?.Model;
        internal bool IsDroppedDown => Renderer != null && Renderer.IsDroppedDown;

        public bool MoveTo(int rowIndex, int colIndex) => MoveTo(rowIndex, colIndex, GridSetCurrentCellOptions.None);
        public bool MoveTo(int rowIndex, int colIndex, GridSetCurrentCellOptions options) => MoveTo(rowIndex, colIndex, options, true);

        public bool MoveTo(int rowIndex, int colIndex, GridSetCurrentCellOptions options, bool scrollInView)
        {
            if (rowIndex < 0 || colIndex < 0 || rowIndex > _grid.RowCount || colIndex > _grid.ColCount) return false;
            if (rowIndex == RowIndex && colIndex == ColIndex) return true;
            if (!_grid.RaiseCurrentCellMoving(new GridCurrentCellMovingEventArgs(rowIndex, colIndex, options))) return false;
            if (IsEditing && !EndEdit()) return false;
            // A cancelled activation leaves the old cell current.
            var ae = new GridCurrentCellActivatingEventArgs(rowIndex, colIndex, options);
            if (!_grid.RaiseCurrentCellActivating(ae)) return false;
            if (HasCurrentCell && !Deactivate(false)) return false;
            Activate(ae.RowIndex, ae.ColIndex);
            if (scrollInView) _grid.ScrollCellInView(RowIndex, ColIndex);
            if ((options & GridSetCurrentCellOptions.SetFocus) != 0 && !_grid.Focused) _grid.Focus();
            _grid.RaiseCurrentCellMoved(new GridCurrentCellMovedEventArgs(options));
            return true;
        }

        /// <summary>Makes a cell current without raising the activation events.</summary>
        public void SetCurrentCellNoActivate(int rowIndex, int colIndex)
        {
            if (IsEditing) EndEdit();
            RowIndex = rowIndex; ColIndex = colIndex;
            Renderer = _grid.GetCellRenderer(rowIndex, colIndex);
            Renderer.RowIndex = rowIndex; Renderer.ColIndex = colIndex;
            _grid.Invalidate();
        }

        /// <summary>Takes the renderer of the current cell's cell type again after its style changed (not while editing).</summary>
        internal void RefreshRenderer()
        {
            if (!HasCurrentCell || IsEditing || Renderer == null) return;
            var renderer = _grid.GetCellRenderer(RowIndex, ColIndex);
            if (renderer == Renderer) return;
            Renderer = renderer;
            Renderer.RowIndex = RowIndex; Renderer.ColIndex = ColIndex;
            Renderer.ResetControlValue();
        }

        private void Activate(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex; ColIndex = colIndex;
            Renderer = _grid.GetCellRenderer(rowIndex, colIndex);
            Renderer.RowIndex = rowIndex; Renderer.ColIndex = colIndex;
            Renderer.ResetControlValue();
            IsModified = false;
            _grid.RaiseCurrentCellActivated();
            _grid.Invalidate();
        }

        /// <summary>Leaves the current cell, saving (or with <paramref name="discardChanges"/> dropping) its edits.</summary>
        public bool Deactivate(bool discardChanges)
        {
            if (!HasCurrentCell) return true;
            if (IsEditing) { if (discardChanges) CancelEdit(); else if (!EndEdit()) return false; }
            else if (IsModified && Renderer != null && Renderer.HasControlValue && !discardChanges) { Renderer.SaveChanges(); }
            Renderer?.ResetControlValue();
            CloseDropDown(PopupCloseType.Deactivated);
            int r = RowIndex, c = ColIndex;
            RowIndex = ColIndex = -1;
            IsModified = false;
            _grid.InvalidateRange(GridRangeInfo.Cell(r, c));
            return true;
        }

        public bool BeginEdit() => BeginEdit(false);
        public bool BeginEdit(bool selectAll) => BeginEdit(selectAll, null);

        internal bool BeginEdit(bool selectAll, string initialText)
        {
            if (!HasCurrentCell || IsEditing || _grid.ReadOnly) return false;
            var style = _grid.GetViewStyleInfo(RowIndex, ColIndex);
            if (Renderer == null || !Renderer.CanEdit(style)) return false;
            if (!_grid.RaiseCurrentCellStartEditing()) return false;
            _grid.ScrollCellInView(RowIndex, ColIndex);
            var rect = _grid.RangeInfoToRectangle(GridRangeInfo.Cell(RowIndex, ColIndex));
            IsEditing = true;
            IsModified = false;
            Renderer.StartEditing(rect, style, initialText, selectAll || _grid.ActivateCurrentCellBehavior == GridCellActivateAction.SelectAll);
            _grid.Invalidate();
            return true;
        }

        internal void OnEditorTextChanged()
        {
            if (!IsEditing) return;
            if (!IsModified)
            {
                var e = new CancelEventArgs();
                _grid.RaiseCurrentCellChanging(e);
                if (e.Cancel) { CancelEdit(); return; }
                IsModified = true;
            }
            _grid.RaiseCurrentCellValidateString(Renderer.ControlText);
            _grid.RaiseCurrentCellChanged(EventArgs.Empty);
        }

        /// <summary>Ends editing and saves a changed value; False when validation keeps the cell in edit mode.</summary>
        public bool EndEdit()
        {
            if (!IsEditing || _validating) return !_validating;
            _validating = true;
            try
            {
                if (IsModified)
                {
                    if (!_grid.RaiseCurrentCellValidateString(Renderer.ControlText)) return false;
                    if (_grid.RaiseCurrentCellAcceptedChanges())
                    {
                        Renderer.SaveChanges();
                        _grid.RaiseCellsChanged(GridRangeInfo.Cell(RowIndex, ColIndex));
                    }
                }
                IsEditing = false;
                Renderer.StopEditing();
                IsModified = false;
                _grid.RaiseCurrentCellEditingComplete();
                _grid.Invalidate();
                return true;
            }
            finally { _validating = false; }
        }

        public void CancelEdit()
        {
            if (!IsEditing) return;
            IsEditing = false;
            IsModified = false;
            Renderer.StopEditing();
            Renderer.ResetControlValue();
            _grid.Invalidate();
        }

        public void ScrollInView() { if (HasCurrentCell) _grid.ScrollCellInView(RowIndex, ColIndex); }
        public void Refresh() { if (HasCurrentCell) _grid.InvalidateRange(GridRangeInfo.Cell(RowIndex, ColIndex)); }
        public void CloseDropDown(PopupCloseType closeType) { Renderer?.CloseDropDown(closeType); }

        internal void RepositionEditor()
        {
            if (!IsEditing || Renderer == null) return;
            Renderer.MoveEditor(_grid.RangeInfoToRectangle(GridRangeInfo.Cell(RowIndex, ColIndex)));
        }
    }

    /// <summary>One of the grid's scroll bars.</summary>
    public class GridScrollBar
    {
        private readonly GridControlBase _grid;
        private readonly ScrollBar _bar;
        internal GridScrollBar(GridControlBase grid, ScrollBar bar) { _grid = grid; _bar = bar; }
        public bool Enabled { get => _bar.Enabled; set => _bar.Enabled = value; }

        /// <summary>Scrolls as the scroll bar would for the given action.</summary>
        public void SendScrollMessage(ScrollEventType type)
        {
            bool v = _bar is VScrollBar;
            // Large steps are a fixed 10 lines in this stub rather than a visible page. Every
            // other action, such as ThumbPosition, First or Last, gives a step of 0 and leaves the
            // grid where it is, unlike a real scroll bar message.
            int step = type == ScrollEventType.SmallIncrement ? 1 : type == ScrollEventType.SmallDecrement ? -1
                : type == ScrollEventType.LargeIncrement ? 10 : type == ScrollEventType.LargeDecrement ? -10 : 0;
            if (v) _grid.TopRowIndex = Math.Max(0, Math.Min(_grid.RowCount, _grid.TopRowIndex + step));
            else _grid.LeftColIndex = Math.Max(0, Math.Min(_grid.ColCount, _grid.LeftColIndex + step));
        }
    }

    /// <summary>Undo support is not kept; the flag is stored for the callers.</summary>
    public class GridCommandStack
    {
        public bool Enabled { get; set; } = true;
    }

    /// <summary>A column width entry as written by the designer.</summary>
    public class GridColWidth
    {
        public GridColWidth() { }
        public GridColWidth(int index, int width) { Index = index; Width = width; }
        public int Index { get; set; }
        public int Width { get; set; }
    }

    public class GridRowHeight
    {
        public GridRowHeight() { }
        public GridRowHeight(int index, int height) { Index = index; Height = height; }
        public int Index { get; set; }
        public int Height { get; set; }
    }

    /// <summary>A cell (or with -1 a whole row, column or the table) and the style the designer gives it.</summary>
    public class GridCellInfo
    {
        public GridCellInfo() { }
        public int Row { get; set; }
        public int Col { get; set; }
        public GridStyleInfo StyleInfo { get; } = new GridStyleInfo();
    }

    public class GridColWidthCollection
    {
        private readonly GridControlBase _grid;
        internal GridColWidthCollection(GridControlBase grid) { _grid = grid; }
        public int Count
        {
            get
            {
                int n = 0;
                foreach (var l in _grid.Cols.Lines) if (l.Size >= 0) n++;
                return n;
            }
        }
        public GridColWidth this[int index]
        {
            get
            {
                int n = 0;
                for (int i = 0; i < _grid.Cols.Lines.Count; i++)
                    if (_grid.Cols.Lines[i].Size >= 0 && n++ == index) return new GridColWidth(i, _grid.Cols.Lines[i].Size);
                throw new ArgumentOutOfRangeException(nameof(index));
            }
        }
        public void AddRange(GridColWidth[] widths) { foreach (var w in widths) _grid.ColWidths[w.Index] = w.Width; }
    }

    public class GridRowHeightCollection
    {
        private readonly GridControlBase _grid;
        internal GridRowHeightCollection(GridControlBase grid) { _grid = grid; }
        public int Count
        {
            get
            {
                int n = 0;
                foreach (var l in _grid.Rows.Lines) if (l.Size >= 0) n++;
                return n;
            }
        }
        public GridRowHeight this[int index]
        {
            get
            {
                int n = 0;
                for (int i = 0; i < _grid.Rows.Lines.Count; i++)
                    if (_grid.Rows.Lines[i].Size >= 0 && n++ == index) return new GridRowHeight(i, _grid.Rows.Lines[i].Size);
                throw new ArgumentOutOfRangeException(nameof(index));
            }
        }
        public void AddRange(GridRowHeight[] heights) { foreach (var h in heights) _grid.RowHeights[h.Index] = h.Height; }
    }

    public class GridCellInfoCollection
    {
        private readonly GridControlBase _grid;
        internal GridCellInfoCollection(GridControlBase grid) { _grid = grid; }
        public void AddRange(GridCellInfo[] cells)
        {
            foreach (var c in cells)
            {
                GridStyleInfo target = c.Row < 0 && c.Col < 0 ? _grid.TableStyle : c.Row < 0 ? _grid.ColStyles[c.Col] : c.Col < 0 ? _grid.RowStyles[c.Row] : _grid.Model[c.Row, c.Col];
                target.ModifyStyle(c.StyleInfo, StyleModifyType.Override);
            }
        }
    }
}
