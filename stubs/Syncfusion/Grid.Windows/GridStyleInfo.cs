// Stand-in for Syncfusion.Windows.Forms.Grid.GridStyleInfo and its helpers (store, borders, fonts, margins,
// check box options, base styles). A style keeps the values set on it and falls back to its parent styles
// (row, column, table, base styles) for the rest; a style taken from a grid cell writes into that cell.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Drawing;
using System.Globalization;
using Syncfusion.Drawing;

namespace Syncfusion.Windows.Forms.Grid
{
    /// <summary>Describes one style property (only the Tag property is exposed).</summary>
    public class GridStylePropertyInfo
    {
        internal GridStylePropertyInfo(string name) { PropertyName = name; }
        public string PropertyName { get; }
        public bool IsCloneable { get; set; } = true;
        public bool IsDisposable { get; set; }
    }

    /// <summary>The values set on one style.</summary>
    public class GridStyleInfoStore
    {
        public static readonly GridStylePropertyInfo TagProperty = new GridStylePropertyInfo("Tag");
        internal readonly Dictionary<string, object> Values = new Dictionary<string, object>();

        internal GridStyleInfoStore Clone()
        {
            var c = new GridStyleInfoStore();
            foreach (var kv in Values)
                c.Values[kv.Key] = kv.Key == "Tag" && !TagProperty.IsCloneable ? kv.Value : CloneValue(kv.Value);
            return c;
        }

        private static object CloneValue(object v) =>
            v is StringCollection sc ? Copy(sc) : v is ICloneable cl && !(v is string) ? cl.Clone() : v;

        private static StringCollection Copy(StringCollection sc)
        {
            var c = new StringCollection();
            foreach (string s in sc) c.Add(s);
            return c;
        }
        internal bool IsEmpty => Values.Count == 0;
    }

    /// <summary>A block of cell stores taken from the grid, used to move rows with their styles.</summary>
    public class GridStyleInfoStoreTable
    {
        internal GridStyleInfoStoreTable(List<List<GridStyleInfoStore>> rows) { Rows = rows; }
        internal List<List<GridStyleInfoStore>> Rows { get; }
        public int RowCount => Rows.Count;
    }

    public class GridBorder
    {
        public GridBorder() : this(GridBorderStyle.None) { }
        public GridBorder(GridBorderStyle style) : this(style, Color.Empty) { }
        public GridBorder(GridBorderStyle style, Color color) : this(style, color, GridBorderWeight.Thin) { }
        public GridBorder(GridBorderStyle style, Color color, GridBorderWeight weight) { Style = style; Color = color; Weight = weight; }
        public GridBorderStyle Style { get; }
        public Color Color { get; }
        public GridBorderWeight Weight { get; }
        public int Width => Style == GridBorderStyle.None ? 0 : (int)Weight;
        public bool IsEmpty => Style == GridBorderStyle.None;
    }

    /// <summary>The four borders of a style; setting one writes into the owning style.</summary>
    public class GridBordersInfo
    {
        private readonly GridStyleInfo _owner;
        internal GridBordersInfo(GridStyleInfo owner) { _owner = owner; }
        public GridBorder Top { get => Get("Top"); set => _owner.Set("Borders.Top", value); }
        public GridBorder Bottom { get => Get("Bottom"); set => _owner.Set("Borders.Bottom", value); }
        public GridBorder Left { get => Get("Left"); set => _owner.Set("Borders.Left", value); }
        public GridBorder Right { get => Get("Right"); set => _owner.Set("Borders.Right", value); }
        public GridBorder All
        {
            get => Top;
            set { Top = value; Bottom = value; Left = value; Right = value; }
        }
        public bool HasTop => _owner.Has("Borders.Top");
        public bool HasBottom => _owner.Has("Borders.Bottom");
        public bool HasLeft => _owner.Has("Borders.Left");
        public bool HasRight => _owner.Has("Borders.Right");
        private GridBorder Get(string side) => _owner.Get("Borders." + side) as GridBorder ?? new GridBorder();
    }

    /// <summary>Font settings of a style; each part can be set on its own.</summary>
    public class GridFontInfo
    {
        private readonly GridStyleInfo _owner;
        internal GridFontInfo(GridStyleInfo owner) { _owner = owner; }
        public string Facename { get => (string)_owner.Get("Font.Facename") ?? _owner.DefaultFont.Name; set => _owner.Set("Font.Facename", value); }
        public float Size { get => _owner.Get("Font.Size") is float f ? f : _owner.DefaultFont.Size; set => _owner.Set("Font.Size", value); }
        public GraphicsUnit Unit { get => _owner.Get("Font.Unit") is GraphicsUnit u ? u : GraphicsUnit.Point; set => _owner.Set("Font.Unit", value); }
        public bool Bold { get => Flag("Bold", _owner.DefaultFont.Bold); set => _owner.Set("Font.Bold", value); }
        public bool Italic { get => Flag("Italic", _owner.DefaultFont.Italic); set => _owner.Set("Font.Italic", value); }
        public bool Underline { get => Flag("Underline", _owner.DefaultFont.Underline); set => _owner.Set("Font.Underline", value); }
        public bool Strikeout { get => Flag("Strikeout", _owner.DefaultFont.Strikeout); set => _owner.Set("Font.Strikeout", value); }
        private bool Flag(string n, bool def) => _owner.Get("Font." + n) is bool b ? b : def;

        public Font GdipFont
        {
            get
            {
                var st = (Bold ? FontStyle.Bold : 0) | (Italic ? FontStyle.Italic : 0) | (Underline ? FontStyle.Underline : 0) | (Strikeout ? FontStyle.Strikeout : 0);
                return FontCache.Get(Facename, Size, st, Unit);
            }
        }

        internal void SetFrom(Font f)
        {
            Facename = f.Name; Size = f.Size; Unit = f.Unit;
            Bold = f.Bold; Italic = f.Italic; Underline = f.Underline; Strikeout = f.Strikeout;
        }

        public static implicit operator GridFontInfo(Font f)
        {
            var s = new GridStyleInfo();
            s.Font.SetFrom(f);
            return s.Font;
        }
        internal GridStyleInfo Owner => _owner;
    }

    internal static class FontCache
    {
        private static readonly Dictionary<string, Font> Fonts = new Dictionary<string, Font>();
        public static Font Get(string face, float size, FontStyle st, GraphicsUnit unit)
        {
            string key = face + "|" + size + "|" + st + "|" + unit;
            lock (Fonts)
            {
                if (!Fonts.TryGetValue(key, out var f)) Fonts[key] = f = new Font(face, size, st, unit);
                return f;
            }
        }
    }

    public class GridMarginsInfo
    {
        private readonly GridStyleInfo _owner;
        internal GridMarginsInfo(GridStyleInfo owner) { _owner = owner; }
        public int Top { get => Get("Top"); set => _owner.Set("TextMargins.Top", value); }
        public int Bottom { get => Get("Bottom"); set => _owner.Set("TextMargins.Bottom", value); }
        public int Left { get => Get("Left"); set => _owner.Set("TextMargins.Left", value); }
        public int Right { get => Get("Right"); set => _owner.Set("TextMargins.Right", value); }
        private int Get(string side) => _owner.Get("TextMargins." + side) is int i ? i : 1;
    }

    public class GridCheckBoxCellInfo
    {
        public GridCheckBoxCellInfo() : this("True", "False", "", false) { }
        public GridCheckBoxCellInfo(string checkedValue, string uncheckedValue, string indeterminateValue, bool flatLook)
        {
            CheckedValue = checkedValue; UncheckedValue = uncheckedValue; IndeterminateValue = indeterminateValue; FlatLook = flatLook;
        }
        internal string CheckedValue { get; }
        internal string UncheckedValue { get; }
        internal string IndeterminateValue { get; }
        internal bool FlatLook { get; }
    }

    /// <summary>Where a cell style comes from.</summary>
    public class GridStyleInfoIdentity
    {
        internal GridStyleInfoIdentity(int row, int col) { RowIndex = row; ColIndex = col; }
        public int RowIndex { get; }
        public int ColIndex { get; }
        public GridCellPos CellPos => new GridCellPos(RowIndex, ColIndex);
    }

    public struct GridCellPos
    {
        public GridCellPos(int row, int col) { RowNumber = row; ColumnNumber = col; }
        public int RowNumber { get; }
        public int ColumnNumber { get; }
    }

    /// <summary>
    /// This stub imitates only part of the library's GridStyleInfo; the library class has more
    /// properties, such as CellTipText.
    /// </summary>
    public class GridStyleInfo
    {
        internal GridStyleInfoStore Store;
        internal GridModel Model;
        internal int Row = -1, Col = -1;
        internal bool IsCell;
        internal GridStyleInfo[] Parents = new GridStyleInfo[0];
        internal Action Changed;
        internal string BaseStyleName;

        public GridStyleInfo() { Store = new GridStyleInfoStore(); }
        public GridStyleInfo(GridStyleInfo other) : this() { if (other?.ReadStore != null) Store = other.ReadStore.Clone(); }
        internal GridStyleInfo(GridStyleInfoStore store) { Store = store; }

        // ---- value lookup -------------------------------------------------------------------------------------------
        internal GridStyleInfoStore ReadStore => IsCell ? Model.Data.GetStore(Row, Col, false) : Store;

        internal bool TryGet(string key, out object value)
        {
            if (IsCell && key == "CellValue" && Model.TryGetBoundValue(Row, Col, out value)) return true;
            var st = ReadStore;
            if (st != null && st.Values.TryGetValue(key, out value)) return true;
            var parents = IsCell ? Model.GetParentStyles(Row, Col, this) : ResolveParents();
            foreach (var p in parents)
                if (p != null && p != this && p.TryGet(key, out value)) return true;
            value = null;
            return false;
        }

        private IEnumerable<GridStyleInfo> ResolveParents()
        {
            foreach (var p in Parents) yield return p;
            if (Model == null) yield break;
            var bs = ReadStore?.Values.TryGetValue("BaseStyle", out var n) == true ? n as string : null;
            if (!string.IsNullOrEmpty(bs) && Model.BaseStylesMap.Contains(bs)) yield return Model.BaseStylesMap[bs].StyleInfo;
            else if (BaseStyleName != null && !string.Equals(BaseStyleName, "Standard", StringComparison.OrdinalIgnoreCase) && Model.BaseStylesMap.Contains("Standard"))
                yield return Model.BaseStylesMap["Standard"].StyleInfo;
        }

        internal object Get(string key) => TryGet(key, out var v) ? v : null;
        internal T Get<T>(string key, T def) => TryGet(key, out var v) && v is T t ? t : def;
        internal bool Has(string key) => ReadStore?.Values.ContainsKey(key) == true;

        internal void Set(string key, object value)
        {
            if (IsCell)
            {
                if (key == "CellValue" && Model.TrySetBoundValue(Row, Col, value)) { Model.OnCellChanged(Row, Col); return; }
                Model.Data.GetStore(Row, Col, true).Values[key] = value;
                Model.OnCellChanged(Row, Col);
                return;
            }
            Store.Values[key] = value;
            Changed?.Invoke();
        }

        internal void Reset(string key)
        {
            var st = IsCell ? Model.Data.GetStore(Row, Col, false) : Store;
            if (st != null && st.Values.Remove(key)) { if (IsCell) Model.OnCellChanged(Row, Col); else Changed?.Invoke(); }
        }

        /// <summary>Copies the values set on <paramref name="other"/> into this style.</summary>
        internal void ModifyStyle(GridStyleInfo other, StyleModifyType type)
        {
            var src = other.ReadStore;
            if (src == null) return;
            foreach (var kv in src.Values)
                if (type != StyleModifyType.ApplyNew || !Has(kv.Key)) Set(kv.Key, kv.Value);
        }

        /// <summary>A detached copy holding every value this style resolves to now.</summary>
        internal GridStyleInfo Compose()
        {
            var c = new GridStyleInfo { Model = Model, Row = Row, Col = Col };
            var chain = new List<GridStyleInfo>();
            Collect(this, chain);
            for (int i = chain.Count - 1; i >= 0; i--)
            {
                if (IsCell && chain[i] == this && Model.TryGetBoundValue(Row, Col, out var bv)) c.Store.Values["CellValue"] = bv;
                var st = chain[i].ReadStore;
                if (st != null) foreach (var kv in st.Values) c.Store.Values[kv.Key] = kv.Value;
            }
            if (IsCell && Model.TryGetBoundValue(Row, Col, out var v)) c.Store.Values["CellValue"] = v;
            c._identity = new GridStyleInfoIdentity(Row, Col);
            return c;
        }

        private static void Collect(GridStyleInfo s, List<GridStyleInfo> into)
        {
            if (s == null || into.Contains(s)) return;
            into.Add(s);
            foreach (var p in s.IsCell ? s.Model.GetParentStyles(s.Row, s.Col, s) : s.ResolveParents()) Collect(p, into);
        }

        private GridStyleInfoIdentity _identity;
        public GridStyleInfoIdentity CellIdentity => _identity ?? new GridStyleInfoIdentity(Row, Col);

        internal Font DefaultFont => Model?.DefaultFont ?? System.Windows.Forms.Control.DefaultFont;

        // ---- properties ---------------------------------------------------------------------------------------------
        public object CellValue { get => Get("CellValue"); set => Set("CellValue", value); }
        internal bool HasCellValue => Has("CellValue");
        public Type CellValueType { get => Get("CellValueType") as Type ?? typeof(object); set => Set("CellValueType", value); }

        /// <summary>The cell value as text. Setting it on a grid cell raises SaveCellText; unless a handler
        /// marks it handled, the text is converted to <see cref="CellValueType"/> where it can be and stored.</summary>
        public string Text
        {
            get => ValueToText(CellValue, null);
            set => SaveText(value, false);
        }

        /// <summary>The cell value as displayed, using <see cref="Format"/>; setting it raises SaveCellFormattedText.</summary>
        public string FormattedText
        {
            get => ValueToText(CellValue, Format);
            set => SaveText(value, true);
        }

        private void SaveText(string text, bool formatted)
        {
            if (IsCell)
            {
                var e = new GridCellTextEventArgs(text, this);
                if (formatted) Model.RaiseSaveCellFormattedText(e); else Model.RaiseSaveCellText(e);
                if (e.Handled) return;
                text = e.Text;
            }
            CellValue = TextToValue(text);
        }

        internal object TextToValue(string text)
        {
            var t = Get("CellValueType") as Type;
            if (t == null || t == typeof(object) || t == typeof(string) || string.IsNullOrEmpty(text)) return text;
            try { return Convert.ChangeType(text, t, CultureInfo.CurrentCulture); }
            catch (Exception) { return text; }
        }

        internal static string ValueToText(object v, string format)
        {
            if (v == null || v is DBNull) return "";
            if (!string.IsNullOrEmpty(format) && v is IFormattable f) return f.ToString(format, CultureInfo.CurrentCulture);
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        public string Format { get => Get<string>("Format", ""); set => Set("Format", value); }
        public object Tag { get => Get("Tag"); set => Set("Tag", value); }
        public bool HasTag => Has("Tag");
        public string Description { get => Get<string>("Description", ""); set => Set("Description", value); }
        public string CellType { get => Get<string>("CellType", GridCellTypeName.TextBox); set => Set("CellType", value); }
        public string BaseStyle { get => Get<string>("BaseStyle", ""); set => Set("BaseStyle", value); }

        public bool Enabled { get => Get("Enabled", true); set => Set("Enabled", value); }
        public bool ReadOnly { get => Get("ReadOnly", false); set => Set("ReadOnly", value); }
        public bool Clickable { get => Get("Clickable", true); set => Set("Clickable", value); }
        public bool TriState { get => Get("TriState", false); set => Set("TriState", value); }
        public bool WrapText { get => Get("WrapText", true); set => Set("WrapText", value); }
        public bool AutoSize { get => Get("AutoSize", false); set => Set("AutoSize", value); }
        public int MaxLength { get => Get("MaxLength", 0); set => Set("MaxLength", value); }
        public bool AllowEnter { get => Get("AllowEnter", false); set => Set("AllowEnter", value); }
        public bool FloatCell { get => Get("FloatCell", false); set => Set("FloatCell", value); }
        public bool FloodCell { get => Get("FloodCell", false); set => Set("FloodCell", value); }
        public System.Windows.Forms.ImageList ImageList { get => Get<System.Windows.Forms.ImageList>("ImageList", null); set => Set("ImageList", value); }

        public GridCheckBoxCellInfo CheckBoxOptions { get => Get<GridCheckBoxCellInfo>("CheckBoxOptions", null) ?? new GridCheckBoxCellInfo(); set => Set("CheckBoxOptions", value); }

        public StringCollection ChoiceList
        {
            get
            {
                if (Has("ChoiceList") && Get("ChoiceList") is StringCollection own) return own;
                // A list inherited from a parent style is copied, so changing it changes only this style.
                var sc = new StringCollection();
                if (Get("ChoiceList") is StringCollection inherited) foreach (string s in inherited) sc.Add(s);
                Set("ChoiceList", sc);
                return sc;
            }
            set => Set("ChoiceList", value);
        }
        public bool ExclusiveChoiceList { get => Get("ExclusiveChoiceList", false); set => Set("ExclusiveChoiceList", value); }
        public object DataSource { get => Get("DataSource"); set => Set("DataSource", value); }
        public string DisplayMember { get => Get<string>("DisplayMember", ""); set => Set("DisplayMember", value); }
        public string ValueMember { get => Get<string>("ValueMember", ""); set => Set("ValueMember", value); }
        public GridDropDownStyle DropDownStyle { get => Get("DropDownStyle", GridDropDownStyle.Editable); set => Set("DropDownStyle", value); }
        public GridShowButtons ShowButtons { get => Get("ShowButtons", GridShowButtons.Show); set => Set("ShowButtons", value); }

        public BrushInfo Interior { get => Get<BrushInfo>("Interior", null) ?? new BrushInfo(); set => Set("Interior", value); }
        public Color BackColor { get => Interior.BackColor; set => Interior = new BrushInfo(value); }
        public Color TextColor { get => Get("TextColor", SystemColors.WindowText); set => Set("TextColor", value); }
        public GridFontInfo Font { get => new GridFontInfo(this); set { if (value != null) CopyFont(value); } }
        public GridBordersInfo Borders => new GridBordersInfo(this);
        public GridMarginsInfo TextMargins => new GridMarginsInfo(this);
        public GridHorizontalAlignment HorizontalAlignment { get => Get("HorizontalAlignment", GridHorizontalAlignment.Left); set => Set("HorizontalAlignment", value); }
        public GridVerticalAlignment VerticalAlignment { get => Get("VerticalAlignment", GridVerticalAlignment.Top); set => Set("VerticalAlignment", value); }
        public GridTextAlign TextAlign { get => Get("TextAlign", GridTextAlign.Default); set => Set("TextAlign", value); }

        private void CopyFont(GridFontInfo f)
        {
            var st = f.Owner.ReadStore;
            if (st == null) return;
            foreach (var kv in st.Values) if (kv.Key.StartsWith("Font.")) Set(kv.Key, kv.Value);
        }

        internal Font GdipFont => Font.GdipFont;

        internal StringFormat CreateStringFormat()
        {
            var sf = new StringFormat(StringFormat.GenericDefault);
            var h = HorizontalAlignment;
            var v = VerticalAlignment;
            switch (TextAlign)
            {
                case GridTextAlign.Left: h = GridHorizontalAlignment.Left; break;
                case GridTextAlign.Right: h = GridHorizontalAlignment.Right; break;
                case GridTextAlign.Center: h = GridHorizontalAlignment.Center; break;
                case GridTextAlign.MiddleLeft: h = GridHorizontalAlignment.Left; v = GridVerticalAlignment.Middle; break;
                case GridTextAlign.MiddleCenter: h = GridHorizontalAlignment.Center; v = GridVerticalAlignment.Middle; break;
            }
            sf.Alignment = h == GridHorizontalAlignment.Left ? StringAlignment.Near : h == GridHorizontalAlignment.Center ? StringAlignment.Center : StringAlignment.Far;
            sf.LineAlignment = v == GridVerticalAlignment.Top ? StringAlignment.Near : v == GridVerticalAlignment.Middle ? StringAlignment.Center : StringAlignment.Far;
            if (!WrapText) sf.FormatFlags |= StringFormatFlags.NoWrap;
            sf.Trimming = StringTrimming.EllipsisCharacter;
            return sf;
        }
    }

    internal enum StyleModifyType { Override, ApplyNew, Copy, Remove, Changes }

    /// <summary>A named style that cells refer to through <see cref="GridStyleInfo.BaseStyle"/>.</summary>
    public class GridBaseStyle : IDisposable
    {
        public void Dispose() { }
        public GridBaseStyle() : this("", false) { }
        public GridBaseStyle(string name, bool system) { Name = name; System = system; StyleInfo = new GridStyleInfo(); }
        public string Name { get; set; }
        public bool System { get; set; }
        public GridStyleInfo StyleInfo { get; }
    }

    public class GridBaseStylesMap : IEnumerable
    {
        private readonly List<GridBaseStyle> _styles = new List<GridBaseStyle>();
        private readonly GridModel _model;
        internal GridBaseStylesMap(GridModel model) { _model = model; }

        public GridBaseStyle this[string name]
        {
            get
            {
                foreach (var s in _styles) if (string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase)) return s;
                // A name not yet in the map gets a new base style, as callers set styles they never added.
                var created = new GridBaseStyle(name, false);
                Add(created);
                return created;
            }
        }
        public bool Contains(string name) => _styles.Exists(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));
        public int Count => _styles.Count;

        public void Add(GridBaseStyle style)
        {
            _styles.RemoveAll(s => string.Equals(s.Name, style.Name, StringComparison.OrdinalIgnoreCase));
            style.StyleInfo.Model = _model;
            style.StyleInfo.Changed = _model.OnStylesChanged;
            style.StyleInfo.BaseStyleName = style.Name ?? "";
            _styles.Add(style);
            _model.OnStylesChanged();
        }
        public void AddRange(GridBaseStyle[] styles) { foreach (var s in styles) Add(s); }
        public IEnumerator GetEnumerator() => _styles.GetEnumerator();
    }
}
