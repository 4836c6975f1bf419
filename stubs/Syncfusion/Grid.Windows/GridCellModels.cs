// Stand-in for the cell models and renderers of Syncfusion.Windows.Forms.Grid: text box, static, header,
// sort header, check box, combo box and push button cells, and the drop-down parts a renderer can use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Syncfusion.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    /// <summary>Describes a kind of cell; creates the renderer that draws and edits it in a grid control.</summary>
    [Serializable]
    public abstract class GridCellModelBase
    {
        private readonly Dictionary<GridControlBase, GridCellRendererBase> _renderers = new Dictionary<GridControlBase, GridCellRendererBase>();

        protected GridCellModelBase(GridModel grid) { Grid = grid; }
        /// <summary>
        /// This constructor ignores the serialized data it is given, so a model built by
        /// deserialization has a null Grid and an empty ButtonBarSize. A combo box model built this
        /// way also lacks the 16 by 16 button bar. The library's deserializing constructors restore
        /// the model's saved state.
        /// </summary>
        protected GridCellModelBase(SerializationInfo info, StreamingContext context) { }

        public GridModel Grid { get; }
        public Size ButtonBarSize { get; set; }

        public abstract GridCellRendererBase CreateRenderer(GridControlBase control);

        /// <summary>The text a cell shows for its value.</summary>
        internal virtual string GetText(GridStyleInfo style) => style.FormattedText;

        /// <summary>The text of a cell, or the editor's text while the cell is being edited.</summary>
        public string GetActiveText(int rowIndex, int colIndex)
        {
            foreach (var v in Grid.Views)
            {
                var cc = v.CurrentCell;
                if (cc.IsEditing && cc.RowIndex == rowIndex && cc.ColIndex == colIndex) return cc.Renderer.ControlText;
            }
            return Grid[rowIndex, colIndex].Text;
        }

        internal GridCellRendererBase GetRenderer(GridControlBase control)
        {
            if (!_renderers.TryGetValue(control, out var r)) _renderers[control] = r = CreateRenderer(control);
            return r;
        }

        internal Size QueryPreferredClientSize(Graphics g, int rowIndex, int colIndex, GridStyleInfo style, GridQueryBounds queryBounds)
        {
            var s = OnQueryPrefferedClientSize(g, rowIndex, colIndex, style, queryBounds);
            var m = style.TextMargins;
            return new Size(s.Width + m.Left + m.Right + 2 + (ButtonBarSize.Width > 0 ? ButtonBarSize.Width : 0), s.Height + m.Top + m.Bottom + 2);
        }

        /// <summary>The size the cell's text needs.</summary>
        protected virtual Size OnQueryPrefferedClientSize(Graphics g, int rowIndex, int colIndex, GridStyleInfo style, GridQueryBounds queryBounds)
        {
            string text = GetText(style);
            var font = style.GdipFont;
            if (string.IsNullOrEmpty(text)) return new Size(0, font.Height);
            var size = g.MeasureString(text, font);
            return new Size((int)Math.Ceiling(size.Width), Math.Max(font.Height, (int)Math.Ceiling(size.Height)));
        }
    }

    /// <summary>Draws a kind of cell and, for the current cell, hosts its editing.</summary>
    public abstract class GridCellRendererBase
    {
        private object _controlValue;
        private bool _controlValueSet;

        protected GridCellRendererBase(GridControlBase grid, GridCellModelBase cellModel) { Grid = grid; Model = cellModel; }

        public GridControlBase Grid { get; }
        public GridCellModelBase Model { get; }
        public int RowIndex { get; internal set; } = -1;
        public int ColIndex { get; internal set; } = -1;

        /// <summary>The control that edits the cell (the grid itself when the cell has no editor).</summary>
        public Control Control => Editor ?? IdleControl ?? Grid;
        internal virtual Control Editor => null;
        internal virtual Control IdleControl => null;

        public virtual string ControlText
        {
            get => Editor != null ? Editor.Text : _controlValueSet ? GridStyleInfo.ValueToText(_controlValue, null) : Grid.Model[RowIndex, ColIndex].Text;
            set { if (Editor != null) Editor.Text = value; else ControlValue = value; }
        }

        public object ControlValue
        {
            get => _controlValueSet ? _controlValue : Grid.Model[RowIndex, ColIndex].CellValue;
            set { _controlValue = value; _controlValueSet = true; Grid.CurrentCell.IsModified = true; Grid.Invalidate(); }
        }

        // ---- drawing ------------------------------------------------------------------------------------------------
        /// <summary>Draws background, content (through <see cref="OnDraw"/>) and the drop-down button.</summary>
        public virtual void Draw(Graphics g, Rectangle cellRectangle, int rowIndex, int colIndex, GridStyleInfo style)
        {
            if (cellRectangle.Width <= 0 || cellRectangle.Height <= 0) return;
            var interior = style.Interior;
            if (interior.IsEmpty) using (var b = new SolidBrush(Grid.Model.Properties.BackgroundColor)) g.FillRectangle(b, cellRectangle);
            else interior.Fill(g, cellRectangle);
            var client = cellRectangle;
            if (DropDownButton != null && Model.ButtonBarSize.Width > 0 && style.ShowButtons != GridShowButtons.Hide)
            {
                var btn = new Rectangle(client.Right - Model.ButtonBarSize.Width - 1, client.Top + 1, Model.ButtonBarSize.Width, Math.Min(client.Height - 2, Math.Max(Model.ButtonBarSize.Height, client.Height - 2)));
                ControlPaint.DrawComboButton(g, btn, style.Enabled ? ButtonState.Normal : ButtonState.Inactive);
                client.Width -= Model.ButtonBarSize.Width + 1;
            }
            var m = style.TextMargins;
            client = new Rectangle(client.Left + m.Left, client.Top + m.Top, client.Width - m.Left - m.Right, client.Height - m.Top - m.Bottom);
            OnDraw(g, client, rowIndex, colIndex, style);
        }

        /// <summary>Draws the cell content: its text.</summary>
        protected virtual void OnDraw(Graphics g, Rectangle clientRectangle, int rowIndex, int colIndex, GridStyleInfo style)
        {
            string text = GetDisplayText(rowIndex, colIndex, style);
            if (string.IsNullOrEmpty(text) || clientRectangle.Width <= 0) return;
            var color = style.Enabled ? style.TextColor : SystemColors.GrayText;
            using (var b = new SolidBrush(color))
            using (var sf = style.CreateStringFormat())
                g.DrawString(text, style.GdipFont, b, clientRectangle, sf);
        }

        internal virtual string GetDisplayText(int rowIndex, int colIndex, GridStyleInfo style)
        {
            if (Grid.CurrentCell.Renderer == this && rowIndex == RowIndex && colIndex == ColIndex && _controlValueSet)
                return GridStyleInfo.ValueToText(_controlValue, style.Format);
            return style.FormattedText;
        }

        // ---- editing ------------------------------------------------------------------------------------------------
        internal virtual bool CanEdit(GridStyleInfo style) => false;
        internal virtual void StartEditing(Rectangle bounds, GridStyleInfo style, string initialText, bool selectAll) { }
        internal virtual void StopEditing() { }
        internal virtual void MoveEditor(Rectangle bounds) { }
        internal virtual void OnMouseClick(MouseEventArgs e, Rectangle cellBounds, GridStyleInfo style)
        {
            if (DropDownButton != null && Model.ButtonBarSize.Width > 0 && e.X >= cellBounds.Right - Model.ButtonBarSize.Width - 1) ShowDropDown();
        }

        internal void ResetControlValue() { _controlValue = null; _controlValueSet = false; }
        internal bool HasControlValue => _controlValueSet;

        /// <summary>Writes the edited value into the cell.</summary>
        protected virtual bool OnSaveChanges()
        {
            if (!_controlValueSet) return false;
            Grid.Model[RowIndex, ColIndex].CellValue = _controlValue;
            return true;
        }
        internal bool SaveChanges() => OnSaveChanges();

        /// <summary>Raises CurrentCellChanging; False when a handler cancels the change.</summary>
        public bool NotifyCurrentCellChanging()
        {
            var e = new CancelEventArgs();
            Grid.RaiseCurrentCellChanging(e);
            return !e.Cancel;
        }
        public void NotifyCurrentCellChanged()
        {
            Grid.CurrentCell.IsModified = true;
            Grid.RaiseCurrentCellChanged(EventArgs.Empty);
        }

        // ---- drop-down ----------------------------------------------------------------------------------------------
        public GridDropDownCellImp DropDownPart { get; set; }
        public GridCellButton DropDownButton { get; set; }
        public PopupControlContainer DropDownContainer { get; private set; }
        internal bool IsDroppedDown => DropDownContainer != null && DropDownContainer.Visible;

        protected virtual void InitializeDropDownContainer()
        {
            DropDownContainer = new PopupControlContainer();
            DropDownContainer.PopupClosed += (s, e) => Grid.CurrentCell.CloseDropDown(e.PopupCloseType);
        }

        public virtual void DropDownContainerShowingDropDown(object sender, CancelEventArgs e) { }
        public virtual void DropDownContainerShowedDropDown(object sender, EventArgs e) { }
        public virtual void DropDownContainerCloseDropDown(object sender, PopupClosedEventArgs e)
        {
            Grid.RaiseCurrentCellCloseDropDown(e);
            if (!Grid.IsDisposed) Grid.Focus();
        }

        internal void ShowDropDown()
        {
            if (DropDownContainer == null) InitializeDropDownContainer();
            if (DropDownContainer == null || DropDownContainer.Visible) return;
            var e = new CancelEventArgs();
            DropDownContainerShowingDropDown(DropDownContainer, e);
            if (e.Cancel) return;
            var r = Grid.RangeInfoToRectangle(GridRangeInfo.Cell(RowIndex, ColIndex));
            DropDownContainer.ShowPopup(Grid.PointToScreen(new Point(r.Left, r.Bottom)));
            DropDownContainerShowedDropDown(DropDownContainer, EventArgs.Empty);
        }

        internal void CloseDropDown(PopupCloseType type)
        {
            if (DropDownContainer == null || !DropDownContainer.Visible) return;
            DropDownContainer.HidePopup();
            DropDownContainerCloseDropDown(DropDownContainer, new PopupClosedEventArgs(type));
        }
    }

    /// <summary>A button drawn in a cell.</summary>
    public class GridCellButton
    {
        /// <summary>
        /// In this stub a button keeps only its owner renderer. GridCellRendererBase.Draw paints
        /// the combo arrow, and OnMouseClick tests the click position against ButtonBarSize. The
        /// library's GridCellButton draws itself and does its own hit testing.
        /// </summary>
        public GridCellButton(GridCellRendererBase control) { Owner = control; }
        public GridCellRendererBase Owner { get; }
    }

    /// <summary>The drop-down arrow button of a combo-box-like cell.</summary>
    public class GridCellComboBoxButton : GridCellButton
    {
        public GridCellComboBoxButton(GridCellRendererBase control) : base(control) { }
    }

    /// <summary>Drop-down behaviour attached to a renderer.</summary>
    public class GridDropDownCellImp
    {
        public GridDropDownCellImp(GridCellRendererBase renderer) { Renderer = renderer; }
        public GridCellRendererBase Renderer { get; }
    }

    // ---- static cells -------------------------------------------------------------------------------------------------
    [Serializable]
    public class GridStaticCellModel : GridCellModelBase
    {
        public GridStaticCellModel(GridModel grid) : base(grid) { }
        protected GridStaticCellModel(SerializationInfo info, StreamingContext context) : base(info, context) { }
        public override GridCellRendererBase CreateRenderer(GridControlBase control) => new GridStaticCellRenderer(control, this);
    }

    public class GridStaticCellRenderer : GridCellRendererBase
    {
        public GridStaticCellRenderer(GridControlBase grid, GridCellModelBase cellModel) : base(grid, cellModel) { }
    }

    // ---- header cells -------------------------------------------------------------------------------------------------
    [Serializable]
    public class GridHeaderCellModel : GridStaticCellModel
    {
        public GridHeaderCellModel(GridModel grid) : base(grid) { }
        protected GridHeaderCellModel(SerializationInfo info, StreamingContext context) : base(info, context) { }
        public override GridCellRendererBase CreateRenderer(GridControlBase control) => new GridHeaderCellRenderer(control, this);
    }

    public class GridHeaderCellRenderer : GridStaticCellRenderer
    {
        public GridHeaderCellRenderer(GridControlBase grid, GridCellModelBase cellModel) : base(grid, cellModel) { }

        public override void Draw(Graphics g, Rectangle cellRectangle, int rowIndex, int colIndex, GridStyleInfo style)
        {
            base.Draw(g, cellRectangle, rowIndex, colIndex, style);
            ControlPaint.DrawBorder3D(g, cellRectangle, Border3DStyle.RaisedInner);
        }

        internal override string GetDisplayText(int rowIndex, int colIndex, GridStyleInfo style)
        {
            string t = style.FormattedText;
            if (t.Length > 0 || style.HasCellValue) return t;
            // Headers without text show the column letter or row number, as spreadsheets do.
            if (rowIndex == 0 && colIndex > 0) return ColumnName(colIndex);
            if (colIndex == 0 && rowIndex > 0) return rowIndex.ToString();
            return "";
        }

        private static string ColumnName(int col)
        {
            string s = "";
            for (; col > 0; col = (col - 1) / 26) s = (char)('A' + (col - 1) % 26) + s;
            return s;
        }
    }

    /// <summary>A header cell showing the sort direction kept in its Tag.</summary>
    [Serializable]
    public class GridSortColumnHeaderCellModel : GridHeaderCellModel
    {
        public GridSortColumnHeaderCellModel(GridModel grid) : base(grid) { }
        protected GridSortColumnHeaderCellModel(SerializationInfo info, StreamingContext context) : base(info, context) { }
        public override GridCellRendererBase CreateRenderer(GridControlBase control) => new GridSortColumnHeaderCellRenderer(control, this);
    }

    public class GridSortColumnHeaderCellRenderer : GridHeaderCellRenderer
    {
        public GridSortColumnHeaderCellRenderer(GridControlBase grid, GridCellModelBase cellModel) : base(grid, cellModel) { }

        protected override void OnDraw(Graphics g, Rectangle clientRectangle, int rowIndex, int colIndex, GridStyleInfo style)
        {
            const int w = 8;
            var text = new Rectangle(clientRectangle.Left, clientRectangle.Top, Math.Max(0, clientRectangle.Width - w - 4), clientRectangle.Height);
            base.OnDraw(g, text, rowIndex, colIndex, style);
            if (!style.HasTag || clientRectangle.Width < w + 4) return;
            int x = clientRectangle.Right - w - 2, y = clientRectangle.Top + clientRectangle.Height / 2;
            bool descending = Convert.ToInt32(style.Tag) == (int)ListSortDirection.Descending;
            var pts = descending
                ? new[] { new Point(x, y - 2), new Point(x + w, y - 2), new Point(x + w / 2, y + 3) }
                : new[] { new Point(x, y + 3), new Point(x + w, y + 3), new Point(x + w / 2, y - 2) };
            g.FillPolygon(SystemBrushes.ControlDarkDark, pts);
        }
    }

    // ---- text box cells -----------------------------------------------------------------------------------------------
    [Serializable]
    public class GridTextBoxCellModel : GridCellModelBase
    {
        public GridTextBoxCellModel(GridModel grid) : base(grid) { }
        protected GridTextBoxCellModel(SerializationInfo info, StreamingContext context) : base(info, context) { }
        public override GridCellRendererBase CreateRenderer(GridControlBase control) => new GridTextBoxCellRenderer(control, this);
    }

    public class GridTextBoxCellRenderer : GridCellRendererBase
    {
        private TextBox _textBox;
        private bool _loading;

        public GridTextBoxCellRenderer(GridControlBase grid, GridCellModelBase cellModel) : base(grid, cellModel) { }
        internal override Control Editor => _textBox != null && _textBox.Visible ? _textBox : null;
        internal override Control IdleControl => TextBox;
        internal override bool CanEdit(GridStyleInfo style) => style.Enabled && !style.ReadOnly && !Grid.ReadOnly;

        /// <summary>The text box that edits the cell; it stays hidden until editing starts.</summary>
        public TextBox TextBox
        {
            get
            {
                if (_textBox != null) return _textBox;
                _textBox = new TextBox { BorderStyle = BorderStyle.None, Visible = false };
                _textBox.TextChanged += (s, e) => { if (!_loading) Grid.OnEditorTextChanged(); };
                Grid.HookEditor(_textBox);
                Grid.Controls.Add(_textBox);
                return _textBox;
            }
        }

        internal override void StartEditing(Rectangle bounds, GridStyleInfo style, string initialText, bool selectAll)
        {
            _ = TextBox; // made on first use
            _loading = true;
            _textBox.Multiline = style.WrapText && bounds.Height > style.GdipFont.Height * 2;
            _textBox.Font = style.GdipFont;
            _textBox.ForeColor = style.TextColor;
            _textBox.BackColor = style.Interior.IsEmpty ? SystemColors.Window : style.Interior.BackColor;
            _textBox.MaxLength = style.MaxLength > 0 ? style.MaxLength : 32767;
            _textBox.TextAlign = style.HorizontalAlignment == GridHorizontalAlignment.Right ? HorizontalAlignment.Right
                : style.HorizontalAlignment == GridHorizontalAlignment.Center ? HorizontalAlignment.Center : HorizontalAlignment.Left;
            _textBox.Text = initialText ?? style.Text;
            _loading = false;
            MoveEditor(bounds);
            _textBox.Visible = true;
            _textBox.Focus();
            if (initialText != null) { _textBox.SelectionStart = _textBox.TextLength; Grid.OnEditorTextChanged(); }
            else if (selectAll) _textBox.SelectAll();
            else _textBox.SelectionStart = _textBox.TextLength;
        }

        internal override void MoveEditor(Rectangle bounds)
        {
            if (_textBox == null) return;
            bounds.Inflate(-2, -2);
            _textBox.Bounds = bounds;
        }

        internal override void StopEditing()
        {
            if (_textBox == null || !_textBox.Visible) return;
            bool focused = _textBox.Focused;
            _textBox.Visible = false;
            if (focused && !Grid.IsDisposed) Grid.Focus();
        }

        /// <summary>Saves the edited text as the cell's formatted text (raising SaveCellFormattedText).</summary>
        protected override bool OnSaveChanges()
        {
            if (_textBox == null) return base.OnSaveChanges();
            Grid.Model[RowIndex, ColIndex].FormattedText = _textBox.Text;
            return true;
        }
    }

    // ---- check box cells ----------------------------------------------------------------------------------------------
    [Serializable]
    public class GridCheckBoxCellModel : GridCellModelBase
    {
        public GridCheckBoxCellModel(GridModel grid) : base(grid) { }
        protected GridCheckBoxCellModel(SerializationInfo info, StreamingContext context) : base(info, context) { }
        public override GridCellRendererBase CreateRenderer(GridControlBase control) => new GridCheckBoxCellRenderer(control, this);
        protected override Size OnQueryPrefferedClientSize(Graphics g, int rowIndex, int colIndex, GridStyleInfo style, GridQueryBounds queryBounds)
        {
            var s = base.OnQueryPrefferedClientSize(g, rowIndex, colIndex, new GridStyleInfo { CellValue = style.Description }, queryBounds);
            return new Size(s.Width + 16, Math.Max(s.Height, 14));
        }
    }

    public class GridCheckBoxCellRenderer : GridCellRendererBase
    {
        public GridCheckBoxCellRenderer(GridControlBase grid, GridCellModelBase cellModel) : base(grid, cellModel) { }

        /// <summary>Checked, unchecked or (tri-state) indeterminate, read from the value and the check box options.</summary>
        internal static CheckState GetState(GridStyleInfo style)
        {
            var o = style.CheckBoxOptions;
            var v = style.CellValue;
            if (v is bool b) return b ? CheckState.Checked : CheckState.Unchecked;
            string t = GridStyleInfo.ValueToText(v, null);
            if (string.Equals(t, o.CheckedValue, StringComparison.OrdinalIgnoreCase)) return CheckState.Checked;
            if (string.Equals(t, o.UncheckedValue, StringComparison.OrdinalIgnoreCase)) return CheckState.Unchecked;
            if (style.TriState && (t.Length == 0 || string.Equals(t, o.IndeterminateValue, StringComparison.OrdinalIgnoreCase))) return CheckState.Indeterminate;
            return bool.TryParse(t, out var pb) && pb ? CheckState.Checked : CheckState.Unchecked;
        }

        protected override void OnDraw(Graphics g, Rectangle clientRectangle, int rowIndex, int colIndex, GridStyleInfo style)
        {
            var state = GetState(style);
            int size = Math.Min(13, Math.Min(clientRectangle.Width, clientRectangle.Height));
            if (size <= 2) return;
            string desc = style.Description;
            int x = string.IsNullOrEmpty(desc) && style.HorizontalAlignment == GridHorizontalAlignment.Center
                ? clientRectangle.Left + (clientRectangle.Width - size) / 2 : clientRectangle.Left + 1;
            var box = new Rectangle(x, clientRectangle.Top + (clientRectangle.Height - size) / 2, size, size);
            var bs = (state == CheckState.Checked ? ButtonState.Checked : ButtonState.Normal) | (style.CheckBoxOptions.FlatLook ? ButtonState.Flat : 0)
                | (style.Enabled ? 0 : ButtonState.Inactive);
            if (state == CheckState.Indeterminate) ControlPaint.DrawMixedCheckBox(g, box, bs | ButtonState.Checked);
            else ControlPaint.DrawCheckBox(g, box, bs);
            if (string.IsNullOrEmpty(desc)) return;
            var textRect = new Rectangle(box.Right + 3, clientRectangle.Top, clientRectangle.Right - box.Right - 3, clientRectangle.Height);
            using (var b = new SolidBrush(style.Enabled ? style.TextColor : SystemColors.GrayText))
            using (var sf = new StringFormat { LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter })
                g.DrawString(desc, style.GdipFont, b, textRect, sf);
        }

        /// <summary>A click toggles the value, unless a CheckBoxClick handler cancels it.</summary>
        internal override void OnMouseClick(MouseEventArgs e, Rectangle cellBounds, GridStyleInfo style)
        {
            if (!style.Enabled || style.ReadOnly || Grid.ReadOnly || !style.Clickable) return;
            var ce = new GridCellClickEventArgs(RowIndex, ColIndex, e);
            Grid.RaiseCheckBoxClick(ce);
            if (ce.Cancel) return;
            var state = GetState(Grid.Model.GetViewStyle(RowIndex, ColIndex));
            var o = style.CheckBoxOptions;
            bool boolType = style.CellValueType == typeof(bool) || style.CellValue is bool;
            object v;
            if (state == CheckState.Checked) v = style.TriState ? (object)o.IndeterminateValue : boolType ? (object)false : o.UncheckedValue;
            else if (state == CheckState.Unchecked) v = boolType ? (object)true : o.CheckedValue;
            else v = boolType ? (object)false : o.UncheckedValue;
            if (!NotifyCurrentCellChanging()) return;
            Grid.Model[RowIndex, ColIndex].CellValue = v;
            Grid.RaiseCurrentCellChanged(EventArgs.Empty);
            Grid.RaiseCellsChanged(GridRangeInfo.Cell(RowIndex, ColIndex));
        }
    }

    // ---- combo box cells ----------------------------------------------------------------------------------------------
    [Serializable]
    public class GridComboBoxCellModel : GridCellModelBase
    {
        public GridComboBoxCellModel(GridModel grid) : base(grid) { ButtonBarSize = new Size(16, 16); }
        protected GridComboBoxCellModel(SerializationInfo info, StreamingContext context) : base(info, context) { }
        public override GridCellRendererBase CreateRenderer(GridControlBase control) => new GridComboBoxCellRenderer(control, this);

        /// <summary>With a data source and a display member, the display member of the item the cell's value names.</summary>
        internal override string GetText(GridStyleInfo style)
        {
            if (style.DataSource == null || string.IsNullOrEmpty(style.DisplayMember)) return style.FormattedText;
            // Without a value member the cell holds the item itself.
            if (string.IsNullOrEmpty(style.ValueMember))
                return style.CellValue != null && !(style.CellValue is string) ? Convert.ToString(GridComboBoxCellRenderer.Member(style.CellValue, style.DisplayMember)) : style.FormattedText;
            foreach (var item in GridComboBoxCellRenderer.Items(style))
                if (Equals(GridComboBoxCellRenderer.Member(item, style.ValueMember)?.ToString(), GridStyleInfo.ValueToText(style.CellValue, null)))
                    return Convert.ToString(GridComboBoxCellRenderer.Member(item, style.DisplayMember));
            return style.FormattedText;
        }
    }

    /// <summary>Edits a cell with a ComboBox filled from the ChoiceList or the DataSource of the style.</summary>
    public class GridComboBoxCellRenderer : GridCellRendererBase
    {
        private ComboBox _combo;
        private bool _loading;
        private string _valueMember;

        /// <summary>
        /// This stub edits with a WinForms ComboBox that it shows over the cell. Its list is filled
        /// on every StartEditing, and the drop-down container of the base renderer goes unused. The
        /// library's combo box renderer keeps its choices in a list box part inside its own
        /// drop-down.
        /// </summary>
        public GridComboBoxCellRenderer(GridControlBase grid, GridCellModelBase cellModel) : base(grid, cellModel) { DropDownButton = new GridCellComboBoxButton(this); }
        internal override Control Editor => _combo != null && _combo.Visible ? _combo : null;
        internal override bool CanEdit(GridStyleInfo style) => style.Enabled && !style.ReadOnly && !Grid.ReadOnly;

        internal override string GetDisplayText(int rowIndex, int colIndex, GridStyleInfo style)
        {
            // With a data source the cell holds the value member (or the item) and shows the display member.
            if (style.DataSource != null && !string.IsNullOrEmpty(style.DisplayMember)) return Model.GetText(style);
            return base.GetDisplayText(rowIndex, colIndex, style);
        }

        internal static IEnumerable Items(GridStyleInfo style)
        {
            var ds = style.DataSource;
            if (ds is DataTable dt) return dt.DefaultView;
            if (ds is DataSet dset && dset.Tables.Count > 0) return dset.Tables[0].DefaultView;
            return ds as IEnumerable ?? new object[0];
        }

        internal static object Member(object item, string name)
        {
            if (string.IsNullOrEmpty(name)) return item;
            var p = TypeDescriptor.GetProperties(item)[name];
            return p != null ? p.GetValue(item) : item;
        }

        internal override void StartEditing(Rectangle bounds, GridStyleInfo style, string initialText, bool selectAll)
        {
            if (_combo == null)
            {
                _combo = new ComboBox { Visible = false, IntegralHeight = false };
                _combo.TextChanged += (s, e) => { if (!_loading) Grid.OnEditorTextChanged(); };
                _combo.SelectedIndexChanged += (s, e) => { if (!_loading) Grid.OnEditorTextChanged(); };
                _combo.DropDownClosed += (s, e) => { if (!_loading) Grid.RaiseCurrentCellCloseDropDown(new PopupClosedEventArgs(PopupCloseType.Done)); };
                Grid.HookEditor(_combo);
                Grid.Controls.Add(_combo);
            }
            _loading = true;
            _combo.DataSource = null;
            _combo.Items.Clear();
            _combo.DropDownStyle = style.DropDownStyle == GridDropDownStyle.Exclusive || style.ExclusiveChoiceList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown;
            _combo.Font = style.GdipFont;
            _valueMember = null;
            if (style.DataSource != null)
            {
                foreach (var item in Items(style)) _combo.Items.Add(new ComboItem(Member(item, style.ValueMember), Convert.ToString(Member(item, style.DisplayMember))));
                _valueMember = style.ValueMember;
            }
            else foreach (string s in style.ChoiceList) _combo.Items.Add(s);
            string current = style.Text;
            int index = -1;
            for (int i = 0; i < _combo.Items.Count; i++)
                if (_combo.Items[i] is ComboItem ci ? (string.IsNullOrEmpty(_valueMember) ? Equals(ci.Value, style.CellValue) : Equals(Convert.ToString(ci.Value), current)) : Equals(_combo.Items[i], current)) index = i;
            _combo.SelectedIndex = index;
            if (index < 0 && _combo.DropDownStyle == ComboBoxStyle.DropDown) _combo.Text = initialText ?? current;
            _loading = false;
            MoveEditor(bounds);
            _combo.Visible = true;
            _combo.Focus();
            if (initialText != null && _combo.DropDownStyle == ComboBoxStyle.DropDown) { _combo.SelectionStart = _combo.Text.Length; Grid.OnEditorTextChanged(); }
            else if (selectAll && _combo.DropDownStyle == ComboBoxStyle.DropDown) _combo.SelectAll();
        }

        internal override void MoveEditor(Rectangle bounds)
        {
            if (_combo != null) _combo.SetBounds(bounds.Left, bounds.Top, bounds.Width, bounds.Height);
        }

        internal override void StopEditing()
        {
            if (_combo == null || !_combo.Visible) return;
            bool focused = _combo.Focused;
            _combo.DroppedDown = false;
            _combo.Visible = false;
            if (focused && !Grid.IsDisposed) Grid.Focus();
        }

        internal override void OnMouseClick(MouseEventArgs e, Rectangle cellBounds, GridStyleInfo style)
        {
            if (e.X >= cellBounds.Right - Model.ButtonBarSize.Width - 1 && Grid.CurrentCell.BeginEdit() && _combo != null && _combo.Visible)
                _combo.DroppedDown = true;
        }

        public override string ControlText { get => _combo != null && _combo.Visible ? _combo.Text : base.ControlText; set => base.ControlText = value; }

        protected override bool OnSaveChanges()
        {
            if (_combo == null) return base.OnSaveChanges();
            var cell = Grid.Model[RowIndex, ColIndex];
            if (_combo.SelectedItem is ComboItem ci) { cell.CellValue = ci.Value; return true; }
            cell.FormattedText = _combo.Text;
            return true;
        }

        private class ComboItem
        {
            public ComboItem(object value, string text) { Value = value; Text = text; }
            public object Value { get; }
            public string Text { get; }
            public override string ToString() => Text;
        }
    }
}

namespace Syncfusion.Windows.Forms
{
    /// <summary>A borderless top-level window holding the controls of a cell's drop-down.</summary>
    public class PopupControlContainer : Form
    {
        private bool _closing;

        public PopupControlContainer()
        {
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            KeyPreview = true;
            TopMost = true;
        }

        internal event EventHandler<PopupClosedEventArgs> PopupClosed;

        internal void ShowPopup(Point screenLocation)
        {
            Location = screenLocation;
            Show();
            Activate();
        }

        internal void HidePopup() { _closing = true; Hide(); _closing = false; }

        protected override void OnDeactivate(EventArgs e)
        {
            base.OnDeactivate(e);
            if (Visible && !_closing) PopupClosed?.Invoke(this, new PopupClosedEventArgs(PopupCloseType.Deactivated));
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Escape) PopupClosed?.Invoke(this, new PopupClosedEventArgs(PopupCloseType.Canceled));
            else if (e.KeyCode == Keys.Enter) PopupClosed?.Invoke(this, new PopupClosedEventArgs(PopupCloseType.Done));
        }
    }
}
