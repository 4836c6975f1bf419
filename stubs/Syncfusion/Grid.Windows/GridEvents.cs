// Stand-in for the event argument and handler types of Syncfusion.Windows.Forms.Grid.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public enum GridSelectionReason { SelectRange, MouseDown, MouseMove, MouseUp, Remove, Clear, ArrowKey, SetCurrentCell }

    public class GridPrepareViewStyleInfoEventArgs : EventArgs
    {
        public GridPrepareViewStyleInfoEventArgs(int rowIndex, int colIndex, GridStyleInfo style) { RowIndex = rowIndex; ColIndex = colIndex; Style = style; }
        public int RowIndex { get; }
        public int ColIndex { get; }
        public GridStyleInfo Style { get; }
    }

    public class GridCutPasteEventArgs : EventArgs
    {
        public GridCutPasteEventArgs(GridRangeInfoList rangeList, GridDragDropFlags flags) { RangeList = rangeList; ClipboardFlags = flags; }
        public GridRangeInfoList RangeList { get; }
        public GridDragDropFlags ClipboardFlags { get; set; }
        public bool Handled { get; set; }
        public bool Result { get; set; }
    }

    public class GridClearingCellsEventArgs : EventArgs
    {
        public GridClearingCellsEventArgs(GridRangeInfoList rangeList, bool clearStyle) { RangeList = rangeList; ClearStyle = clearStyle; }
        public GridRangeInfoList RangeList { get; }
        internal bool ClearStyle { get; }
        public bool Handled { get; set; }
        public bool Result { get; set; }
    }

    public class GridCurrentCellActivatingEventArgs : CancelEventArgs
    {
        public GridCurrentCellActivatingEventArgs(int rowIndex, int colIndex, GridSetCurrentCellOptions options) { RowIndex = rowIndex; ColIndex = colIndex; Options = options; }
        public int RowIndex { get; set; }
        public int ColIndex { get; set; }
        public GridSetCurrentCellOptions Options { get; }
    }

    public class GridCurrentCellMovingEventArgs : CancelEventArgs
    {
        public GridCurrentCellMovingEventArgs(int rowIndex, int colIndex, GridSetCurrentCellOptions options) { RowIndex = rowIndex; ColIndex = colIndex; Options = options; }
        public int RowIndex { get; set; }
        public int ColIndex { get; set; }
        public GridSetCurrentCellOptions Options { get; }
    }

    public class GridCurrentCellMovedEventArgs : EventArgs
    {
        public GridCurrentCellMovedEventArgs(GridSetCurrentCellOptions options) { Options = options; }
        public GridSetCurrentCellOptions Options { get; }
    }

    public class GridCellClickEventArgs : CancelEventArgs
    {
        public GridCellClickEventArgs(int rowIndex, int colIndex, MouseEventArgs mouseEventArgs) { RowIndex = rowIndex; ColIndex = colIndex; MouseEventArgs = mouseEventArgs; }
        public int RowIndex { get; }
        public int ColIndex { get; }
        public MouseEventArgs MouseEventArgs { get; }
    }

    public class GridSelectionChangingEventArgs : CancelEventArgs
    {
        public GridSelectionChangingEventArgs(GridRangeInfo range, GridSelectionReason reason) { Range = range; Reason = reason; }
        public GridRangeInfo Range { get; }
        public GridSelectionReason Reason { get; }
    }

    public class GridSelectionChangedEventArgs : EventArgs
    {
        public GridSelectionChangedEventArgs(GridRangeInfo range, GridSelectionReason reason) { Range = range; Reason = reason; }
        public GridRangeInfo Range { get; }
        public GridSelectionReason Reason { get; }
    }

    public class GridRowColSizeChangedEventArgs : EventArgs
    {
        public GridRowColSizeChangedEventArgs(GridRangeInfo range) { Range = range; }
        public GridRangeInfo Range { get; }
    }

    public class GridCellsChangedEventArgs : EventArgs
    {
        public GridCellsChangedEventArgs(GridRangeInfo range) { Range = range; }
        public GridRangeInfo Range { get; }
    }

    public class GridDrawCellEventArgs : CancelEventArgs
    {
        public GridDrawCellEventArgs(Graphics graphics, GridCellRendererBase renderer, Rectangle bounds, int rowIndex, int colIndex, GridStyleInfo style)
        {
            Graphics = graphics; Renderer = renderer; Bounds = bounds; RowIndex = rowIndex; ColIndex = colIndex; Style = style;
        }
        public Graphics Graphics { get; }
        public GridCellRendererBase Renderer { get; }
        public Rectangle Bounds { get; }
        public int RowIndex { get; }
        public int ColIndex { get; }
        public GridStyleInfo Style { get; }
    }

    public class GridCellTextEventArgs : EventArgs
    {
        public GridCellTextEventArgs(string text, GridStyleInfo style) { Text = text; Style = style; }
        public string Text { get; set; }
        public GridStyleInfo Style { get; }
        public bool Handled { get; set; }
    }

    public class GridResizingColumnsEventArgs : CancelEventArgs
    {
        public GridResizingColumnsEventArgs(GridRangeInfo columns, int width, GridResizeCellsReason reason) { Columns = columns; Width = width; Reason = reason; }
        public GridRangeInfo Columns { get; }
        public int Width { get; set; }
        public GridResizeCellsReason Reason { get; }
    }

    public class GridResizingRowsEventArgs : CancelEventArgs
    {
        public GridResizingRowsEventArgs(GridRangeInfo rows, int height, GridResizeCellsReason reason) { Rows = rows; Height = height; Reason = reason; }
        public GridRangeInfo Rows { get; }
        public int Height { get; set; }
        public GridResizeCellsReason Reason { get; }
    }

    public class GridRowColHidingEventArgs : CancelEventArgs
    {
        public GridRowColHidingEventArgs(GridRangeInfo range, object[] values) { Range = range; Values = values; }
        public GridRangeInfo Range { get; }
        /// <summary>Values(0) is True when the lines are being hidden and False when shown again.</summary>
        public object[] Values { get; }
    }

    public class GridPasteCellTextEventArgs : CancelEventArgs
    {
        public GridPasteCellTextEventArgs(int rowIndex, int colIndex, string text, GridStyleInfo style) { RowIndex = rowIndex; ColIndex = colIndex; Text = text; Style = style; }
        public int RowIndex { get; }
        public int ColIndex { get; }
        public string Text { get; set; }
        public GridStyleInfo Style { get; }
        public bool Abort { get; set; }
    }

    public class GridCurrentCellValidateStringEventArgs : CancelEventArgs
    {
        public GridCurrentCellValidateStringEventArgs(string text) { Text = text; }
        public string Text { get; }
    }

    public delegate void GridPrepareViewStyleInfoEventHandler(object sender, GridPrepareViewStyleInfoEventArgs e);
    public delegate void GridCutPasteEventHandler(object sender, GridCutPasteEventArgs e);
    public delegate void GridClearingCellsEventHandler(object sender, GridClearingCellsEventArgs e);
    public delegate void GridCurrentCellActivatingEventHandler(object sender, GridCurrentCellActivatingEventArgs e);
    public delegate void GridCurrentCellMovingEventHandler(object sender, GridCurrentCellMovingEventArgs e);
    public delegate void GridCurrentCellMovedEventHandler(object sender, GridCurrentCellMovedEventArgs e);
    public delegate void GridCellClickEventHandler(object sender, GridCellClickEventArgs e);
    public delegate void GridSelectionChangingEventHandler(object sender, GridSelectionChangingEventArgs e);
    public delegate void GridSelectionChangedEventHandler(object sender, GridSelectionChangedEventArgs e);
    public delegate void GridRowColSizeChangedEventHandler(object sender, GridRowColSizeChangedEventArgs e);
    public delegate void GridCellsChangedEventHandler(object sender, GridCellsChangedEventArgs e);
    public delegate void GridDrawCellEventHandler(object sender, GridDrawCellEventArgs e);
    public delegate void GridCellTextEventHandler(object sender, GridCellTextEventArgs e);
    public delegate void GridResizingColumnsEventHandler(object sender, GridResizingColumnsEventArgs e);
    public delegate void GridResizingRowsEventHandler(object sender, GridResizingRowsEventArgs e);
    public delegate void GridRowColHidingEventHandler(object sender, GridRowColHidingEventArgs e);
    public delegate void GridPasteCellTextEventHandler(object sender, GridPasteCellTextEventArgs e);
    public delegate void GridCurrentCellValidateStringEventHandler(object sender, GridCurrentCellValidateStringEventArgs e);
    public delegate void CancelMouseEventHandler(object sender, Syncfusion.Windows.Forms.CancelMouseEventArgs e);
    public delegate void PopupClosedEventHandler(object sender, Syncfusion.Windows.Forms.PopupClosedEventArgs e);
}
