// Stand-in for Syncfusion.Windows.Forms.Grid.GridRangeInfo and GridRangeInfoList: cell, row, column and table ranges.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridRangeInfo
    {
        public GridRangeInfo() { RangeType = GridRangeInfoType.Empty; }
        private GridRangeInfo(GridRangeInfoType type, int top, int left, int bottom, int right)
        {
            RangeType = type;
            Top = Math.Min(top, bottom); Bottom = Math.Max(top, bottom);
            Left = Math.Min(left, right); Right = Math.Max(left, right);
        }

        public GridRangeInfoType RangeType { get; }
        public int Top { get; }
        public int Left { get; }
        public int Bottom { get; }
        public int Right { get; }
        public bool IsEmpty => RangeType == GridRangeInfoType.Empty;
        internal bool IsCells => RangeType == GridRangeInfoType.Cells;
        internal bool IsRows => RangeType == GridRangeInfoType.Rows;
        internal bool IsCols => RangeType == GridRangeInfoType.Cols;
        internal bool IsTable => RangeType == GridRangeInfoType.Table;
        public int Height => Bottom - Top + 1;
        public int Width => Right - Left + 1;

        public static GridRangeInfo Empty => new GridRangeInfo();
        public static GridRangeInfo Cell(int row, int col) => new GridRangeInfo(GridRangeInfoType.Cells, row, col, row, col);
        public static GridRangeInfo Cells(int top, int left, int bottom, int right) => new GridRangeInfo(GridRangeInfoType.Cells, top, left, bottom, right);
        public static GridRangeInfo Row(int row) => Rows(row, row);
        public static GridRangeInfo Rows(int top, int bottom) => new GridRangeInfo(GridRangeInfoType.Rows, top, 0, bottom, 0);
        public static GridRangeInfo Col(int col) => Cols(col, col);
        public static GridRangeInfo Cols(int left, int right) => new GridRangeInfo(GridRangeInfoType.Cols, 0, left, 0, right);
        public static GridRangeInfo Table() => new GridRangeInfo(GridRangeInfoType.Table, 0, 0, 0, 0);

        /// <summary>The range as plain cells, clipped to the given bounds (rows, columns and tables take the full extent).</summary>
        public GridRangeInfo ExpandRange(int minRow, int minCol, int maxRow, int maxCol)
        {
            int t = Top, l = Left, b = Bottom, r = Right;
            switch (RangeType)
            {
                case GridRangeInfoType.Empty: return Empty;
                case GridRangeInfoType.Rows: l = minCol; r = maxCol; break;
                case GridRangeInfoType.Cols: t = minRow; b = maxRow; break;
                case GridRangeInfoType.Table: t = minRow; l = minCol; b = maxRow; r = maxCol; break;
            }
            t = Math.Max(t, minRow); l = Math.Max(l, minCol); b = Math.Min(b, maxRow); r = Math.Min(r, maxCol);
            return t > b || l > r ? Empty : Cells(t, l, b, r);
        }

        public bool Contains(int row, int col)
        {
            switch (RangeType)
            {
                case GridRangeInfoType.Cells: return row >= Top && row <= Bottom && col >= Left && col <= Right;
                case GridRangeInfoType.Rows: return row >= Top && row <= Bottom;
                case GridRangeInfoType.Cols: return col >= Left && col <= Right;
                case GridRangeInfoType.Table: return true;
            }
            return false;
        }

        public bool IntersectsWith(GridRangeInfo other)
        {
            if (IsEmpty || other == null || other.IsEmpty) return false;
            var a = ExpandRange(0, 0, int.MaxValue / 2, int.MaxValue / 2);
            var b = other.ExpandRange(0, 0, int.MaxValue / 2, int.MaxValue / 2);
            return a.Left <= b.Right && b.Left <= a.Right && a.Top <= b.Bottom && b.Top <= a.Bottom;
        }

        public override bool Equals(object obj) =>
            obj is GridRangeInfo o && o.RangeType == RangeType && o.Top == Top && o.Left == Left && o.Bottom == Bottom && o.Right == Right;
        public override int GetHashCode() => ((int)RangeType * 31 + Top) * 31 + Left + (Bottom << 8) + (Right << 16);
        public override string ToString() =>
            IsEmpty ? "Empty" : IsTable ? "T" : IsRows ? $"R{Top}:R{Bottom}" : IsCols ? $"C{Left}:C{Right}" : $"R{Top}C{Left}:R{Bottom}C{Right}";
    }

    public class GridRangeInfoList : IEnumerable
    {
        private readonly List<GridRangeInfo> _items = new List<GridRangeInfo>();
        private GridRangeInfo _active;

        public GridRangeInfoList() { }
        public GridRangeInfoList(IEnumerable<GridRangeInfo> ranges) { _items.AddRange(ranges); }

        public static GridRangeInfoList Empty => new GridRangeInfoList();
        public int Count => _items.Count;
        public GridRangeInfo this[int index] => _items[index];
        public GridRangeInfo ActiveRange
        {
            get => _active ?? (_items.Count > 0 ? _items[_items.Count - 1] : GridRangeInfo.Empty);
            set => _active = value;
        }
        public int Add(GridRangeInfo range) { _items.Add(range); _active = range; return _items.Count - 1; }
        public void Remove(GridRangeInfo range) { _items.Remove(range); if (Equals(_active, range)) _active = null; }
        public void Clear() { _items.Clear(); _active = null; }
        public bool Contains(GridRangeInfo range) => _items.Contains(range);
        public bool AnyRangeIntersects(GridRangeInfo range)
        {
            foreach (var r in _items) if (r.IntersectsWith(range)) return true;
            return false;
        }
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
        internal List<GridRangeInfo> Items => _items;
    }
}
