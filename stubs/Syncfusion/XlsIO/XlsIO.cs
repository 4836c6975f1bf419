// Stand-in for Syncfusion.XlsIO (ExcelUtils, IWorkbook, IWorksheet, IRange, pictures): a workbook of
// 1-based cells that saves as a real Excel 97-2003 .xls file, written with the NPOI package.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;

namespace Syncfusion.XlsIO
{
    public enum ExcelSaveType { SaveAsXLS, SaveAsTemplate }

    public static class ExcelUtils
    {
        /// <summary>A new workbook holding <paramref name="sheetsQuantity"/> empty sheets named Sheet1, Sheet2, ...</summary>
        public static IWorkbook CreateWorkbook(int sheetsQuantity)
        {
            var wb = new Workbook();
            for (int i = 1; i <= sheetsQuantity; i++) wb.Worksheets.Create("Sheet" + i);
            return wb;
        }
    }

    public interface IWorkbook
    {
        IWorksheets Worksheets { get; }
        event EventHandler OnFileSaved;
        void SaveAs(string fileName, ExcelSaveType saveType);
        void Close();
    }

    public interface IWorksheets
    {
        int Count { get; }
        IWorksheet this[int index] { get; }
        IWorksheet this[string name] { get; }
        IWorksheet Create(string name);
        void Remove(int index);
    }

    public interface IWorksheet
    {
        string Name { get; }
        IRange Range { get; }
        IRange this[int row, int column] { get; }
        IRange this[int row, int column, int lastRow, int lastColumn] { get; }
        IRange[] Columns { get; }
        int FirstVisibleRow { get; }
        int FirstVisibleColumn { get; }
        IPictures Pictures { get; }
        int ImportArray(Array array, int firstRow, int firstColumn, bool isVertical);
        void AutofitColumn(int column);
    }

    public interface IRange
    {
        IRange this[int row, int column] { get; }
        IRange this[int row, int column, int lastRow, int lastColumn] { get; }
        int Row { get; }
        int Column { get; }
        int LastRow { get; }
        int LastColumn { get; }
        object Value2 { get; set; }
        string Text { get; }
        void AutofitColumns();
    }

    public interface IPictures
    {
        int Count { get; }
        IPictureShape AddPicture(int topRow, int leftColumn, int bottomRow, int rightColumn, Image image);
    }

    public interface IPictureShape { Image Picture { get; } }

    internal class Workbook : IWorkbook, IWorksheets
    {
        internal readonly HSSFWorkbook Book = new HSSFWorkbook();
        private readonly List<Worksheet> _sheets = new List<Worksheet>();

        public IWorksheets Worksheets => this;
        public event EventHandler OnFileSaved;

        /// <summary>
        /// saveType is ignored here, so SaveAsXLS and SaveAsTemplate both write the same Excel
        /// 97-2003 workbook to fileName. XlsIO writes a template file for SaveAsTemplate.
        /// </summary>
        public void SaveAs(string fileName, ExcelSaveType saveType)
        {
            using (var f = File.Create(fileName)) Book.Write(f);
            OnFileSaved?.Invoke(this, EventArgs.Empty);
        }

        public void Close() => Book.Close();

        public int Count => _sheets.Count;
        public IWorksheet this[int index] => _sheets[index];
        public IWorksheet this[string name] => _sheets.Find(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));

        public IWorksheet Create(string name)
        {
            var s = new Worksheet(this, Book.CreateSheet(name));
            _sheets.Add(s);
            return s;
        }

        public void Remove(int index)
        {
            Book.RemoveSheetAt(index);
            _sheets.RemoveAt(index);
        }
    }

    internal class Worksheet : IWorksheet, IPictures
    {
        private readonly Workbook _book;
        internal readonly ISheet Sheet;
        private IDrawing _drawing;
        private readonly List<IPictureShape> _pictures = new List<IPictureShape>();

        public Worksheet(Workbook book, ISheet sheet) { _book = book; Sheet = sheet; }

        public string Name => Sheet.SheetName;
        public IRange Range => new Range(this, 1, 1, 1, 1);
        public IRange this[int row, int column] => new Range(this, row, column, row, column);
        public IRange this[int row, int column, int lastRow, int lastColumn] => new Range(this, row, column, lastRow, lastColumn);
        /// <summary>
        /// Both first-visible values are fixed at 1 in this stub. XlsIO reports the top row and
        /// left column actually shown in the sheet's window.
        /// </summary>
        public int FirstVisibleRow => 1;
        public int FirstVisibleColumn => 1;
        public IPictures Pictures => this;

        /// <summary>One range per column from 1 to the last column holding a cell.</summary>
        public IRange[] Columns
        {
            get
            {
                int last = 0;
                for (int r = Sheet.FirstRowNum; r <= Sheet.LastRowNum; r++)
                {
                    var row = Sheet.GetRow(r);
                    if (row != null && row.LastCellNum > last) last = row.LastCellNum;
                }
                var cols = new IRange[last];
                for (int c = 1; c <= last; c++) cols[c - 1] = new Range(this, 1, c, Math.Max(1, Sheet.LastRowNum + 1), c);
                return cols;
            }
        }

        internal ICell Cell(int row, int column, bool create)
        {
            if (row < 1 || column < 1) throw new ArgumentOutOfRangeException(row < 1 ? nameof(row) : nameof(column));
            var r = Sheet.GetRow(row - 1) ?? (create ? Sheet.CreateRow(row - 1) : null);
            return r == null ? null : r.GetCell(column - 1) ?? (create ? r.CreateCell(column - 1) : null);
        }

        public int ImportArray(Array array, int firstRow, int firstColumn, bool isVertical)
        {
            int i = 0;
            foreach (var v in array)
            {
                this[isVertical ? firstRow + i : firstRow, isVertical ? firstColumn : firstColumn + i].Value2 = v;
                i++;
            }
            return i;
        }

        public void AutofitColumn(int column) => Sheet.AutoSizeColumn(column - 1);

        public int Count => _pictures.Count;

        public IPictureShape AddPicture(int topRow, int leftColumn, int bottomRow, int rightColumn, Image image)
        {
            int w = Math.Max(1, image.Width), h = Math.Max(1, image.Height);
            byte[] png;
            using (var bmp = new Bitmap(w, h))
            {
                using (var g = Graphics.FromImage(bmp)) { g.Clear(Color.White); g.DrawImage(image, 0, 0, w, h); }
                using (var ms = new MemoryStream()) { bmp.Save(ms, ImageFormat.Png); png = ms.ToArray(); }
            }
            int index = _book.Book.AddPicture(png, PictureType.PNG);
            if (_drawing == null) _drawing = Sheet.CreateDrawingPatriarch();
            var anchor = new HSSFClientAnchor(0, 0, 0, 0, leftColumn - 1, topRow - 1, rightColumn - 1, bottomRow - 1);
            _drawing.CreatePicture(anchor, index);
            var shape = new PictureShape(image);
            _pictures.Add(shape);
            return shape;
        }

        private class PictureShape : IPictureShape
        {
            public PictureShape(Image image) { Picture = image; }
            public Image Picture { get; }
        }
    }

    internal class Range : IRange
    {
        private readonly Worksheet _sheet;
        public Range(Worksheet sheet, int row, int column, int lastRow, int lastColumn)
        {
            _sheet = sheet; Row = row; Column = column; LastRow = lastRow; LastColumn = lastColumn;
        }

        public IRange this[int row, int column] => new Range(_sheet, row, column, row, column);
        public IRange this[int row, int column, int lastRow, int lastColumn] => new Range(_sheet, row, column, lastRow, lastColumn);
        public int Row { get; }
        public int Column { get; }
        public int LastRow { get; }
        public int LastColumn { get; }

        /// <summary>The value of the first cell: numbers as Double, text as String, empty as Nothing.</summary>
        public object Value2
        {
            get
            {
                var c = _sheet.Cell(Row, Column, false);
                if (c == null) return null;
                switch (c.CellType)
                {
                    case CellType.Numeric: return c.NumericCellValue;
                    case CellType.Boolean: return c.BooleanCellValue;
                    case CellType.String: return c.StringCellValue;
                    default: return null;
                }
            }
            set
            {
                for (int r = Row; r <= LastRow; r++)
                    for (int col = Column; col <= LastColumn; col++) SetCell(_sheet.Cell(r, col, true), value);
            }
        }

        private static void SetCell(ICell c, object value)
        {
            switch (value)
            {
                case null: case DBNull _: c.SetBlank(); break;
                case string s: c.SetCellValue(s); break;
                case bool b: c.SetCellValue(b); break;
                // A DateTime is written as current-culture text, so the cell holds a string, not a
                // date number, and Value2 reads it back as a String. XlsIO stores a DateTime as a
                // date value.
                case DateTime d: c.SetCellValue(d.ToString(System.Globalization.CultureInfo.CurrentCulture)); break;
                case byte _: case sbyte _: case short _: case ushort _: case int _: case uint _: case long _: case ulong _: case float _: case double _: case decimal _:
                    c.SetCellValue(Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture)); break;
                default: c.SetCellValue(Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture)); break;
            }
        }

        public string Text => Convert.ToString(Value2, System.Globalization.CultureInfo.CurrentCulture) ?? "";

        public void AutofitColumns()
        {
            for (int col = Column; col <= LastColumn; col++) _sheet.Sheet.AutoSizeColumn(col - 1);
        }
    }
}
