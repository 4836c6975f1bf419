// Stand-in for the enumerations of Syncfusion.Windows.Forms.Grid that the program uses.
using System;

namespace Syncfusion.Windows.Forms.Grid
{
    public enum GridBorderStyle { None = 0, Solid = 1, Dotted = 2, Dashed = 3, DashDot = 4, DashDotDot = 5, Standard = 6, Embossed = 7, SolidDarkBorder = 8, SolidLightBorder = 9 }
    public enum GridBorderWeight { Thin = 1, Medium = 2, Thick = 3, ExtraThick = 4, ExtraExtraThick = 5 }
    public enum GridCellActivateAction { None, SetCurrent, ClickOnCell, DblClickOnCell, PositionCaret, SelectAll, ClickOnTextEdit }
    [Flags] public enum GridClipboardFlags { None = 0, CopyText = 1, CopyStyles = 2, PasteText = 4, ExportOnlyText = 8, NoAppendRows = 512, NoAppendCols = 1024 }
    [Flags] public enum GridCutPasteFlags { None = 0, Value = 1, Style = 2, ConditionalFormatting = 4 }
    [Flags] public enum GridControllerOptions { None = 0, ClickCells = 1, DragSelectRowOrColumn = 2, SelectCells = 4, ResizeCells = 8, OleDataSource = 16, OleDropTarget = 32, All = 63 }
    public enum GridDirectionType { None, Left, Right, Up, Down }
    [Flags] public enum GridDragDropFlags { Disabled = 0, Text = 1, Styles = 2, Compose = 4, TextWithFormat = 8, NoAppendRows = 512, NoAppendCols = 1024 }
    public enum GridDropDownStyle { Editable, AutoComplete, Exclusive }
    public enum GridHorizontalAlignment { Left, Center, Right }
    public enum GridVerticalAlignment { Top, Middle, Bottom }
    public enum GridTextAlign { Default, Left, Right, Center, MiddleLeft, MiddleCenter }
    public enum GridQueryBounds { Width, Height, Both }
    public enum GridRangeInfoType { Empty, Cells, Rows, Cols, Table }
    public enum GridRangeOptions { None, MergeCoveredCells, MergeFloatedCells, MergeAllSpannedCells }
    public enum GridRefreshCurrentCellBehavior { None, RefreshCell, RefreshRow, ResetCurrentCell }
    [Flags] public enum GridResizeCellsBehavior { None = 0, ResizeSingle = 1, ResizeAll = 2, InsideGrid = 4, OutlineHeaders = 8 }
    public enum GridResizeCellsReason { MouseMove, MouseUp, DoubleClick, MouseDoubleClick, Properties }
    [Flags] public enum GridResizeToFitOptions { None = 0, IncludeHeaders = 1, IncludeCoveredCells = 2, NoShrinkSize = 4, ResizeCoveredCells = 8 }
    [Flags] public enum GridScrollbarMode { Disabled = 0, Enabled = 1, Automatic = 2, Shared = 4, Detach = 8 }
    [Flags] public enum GridSelectionFlags { None = 0, Row = 1, Column = 2, Table = 4, Cell = 8, Multiple = 16, Shift = 32, Keyboard = 64, AlphaBlend = 128, Any = 255 }
    public enum GridSerializeCellsBehavior { SerializeAsRangeStylesIfPossible, SerializeIndividualCells, None }
    [Flags] public enum GridSetCurrentCellOptions { None = 0, SetFocus = 1, ScrollInView = 2, BeginEndUpdate = 4, SendMouseEvent = 8 }
    public enum GridShowCurrentCellBorder { AlwaysVisible, HideAlways, WhenGridActive, GrayWhenLostFocus, Solid }
    public enum GridSortBehavior { None, SingleClick, DoubleClick }
    public enum GridWrapCellBehavior { None, WrapRow, WrapGrid, NextControlInForm }
    public enum GridShowButtons { Hide, Show, ShowCurrentRow, ShowCurrentCell }
    public enum GridCellSizeKind { UseDefault, ActualSize }

    /// <summary>The names of the cell models registered in every grid.</summary>
    public static class GridCellTypeName
    {
        /// <summary>
        /// Only six cell model names are defined in this stub; the library's GridCellTypeName also
        /// names other models, such as PushButton.
        /// </summary>
        public const string Static = "Static";
        public const string TextBox = "TextBox";
        public const string OriginalTextBox = "OriginalTextBox";
        public const string CheckBox = "CheckBox";
        public const string ComboBox = "ComboBox";
        public const string Header = "Header";
    }
}
