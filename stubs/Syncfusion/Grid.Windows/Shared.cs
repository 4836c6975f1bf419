// Stand-in for Syncfusion.Shared.Base / Syncfusion.Tools.Windows: brushes, popup and mouse event types, and the
// TabControlAdv / TabPageAdv tab controls, built on the Windows Forms classes.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Syncfusion.Drawing
{
    public enum GradientStyle { None = 0, Vertical = 1, Horizontal = 2, ForwardDiagonal = 3, BackwardDiagonal = 4 }

    /// <summary>A solid colour or a two-colour gradient used to fill cell backgrounds.</summary>
    public class BrushInfo
    {
        public BrushInfo() : this(Color.Empty) { }
        public BrushInfo(Color color) { BackColor = color; ForeColor = color; }
        public BrushInfo(GradientStyle style, Color foreColor, Color backColor)
        {
            GradientStyle = style; ForeColor = foreColor; BackColor = backColor;
        }
        public GradientStyle GradientStyle { get; }
        public Color ForeColor { get; }
        public Color BackColor { get; }
        public bool IsEmpty => GradientStyle == GradientStyle.None && BackColor.IsEmpty;

        internal void Fill(Graphics g, Rectangle r)
        {
            if (r.Width <= 0 || r.Height <= 0 || IsEmpty) return;
            if (GradientStyle == GradientStyle.None)
            {
                using (var b = new SolidBrush(BackColor)) g.FillRectangle(b, r);
                return;
            }
            float angle = GradientStyle == GradientStyle.Vertical ? 90f : GradientStyle == GradientStyle.Horizontal ? 0f
                : GradientStyle == GradientStyle.ForwardDiagonal ? 45f : 135f;
            using (var b = new LinearGradientBrush(r, ForeColor, BackColor, angle)) g.FillRectangle(b, r);
        }
    }
}

namespace Syncfusion.Windows.Forms
{
    public enum PopupCloseType { None, Done, Canceled, Deactivated }

    public class PopupClosedEventArgs : EventArgs
    {
        public PopupClosedEventArgs(PopupCloseType popupCloseType) { PopupCloseType = popupCloseType; }
        public PopupCloseType PopupCloseType { get; }
    }

    public class CancelMouseEventArgs : CancelEventArgs
    {
        public CancelMouseEventArgs(MouseEventArgs e) { MouseEventArgs = e; }
        public MouseEventArgs MouseEventArgs { get; }
    }
}

namespace Syncfusion.Windows.Forms.Tools
{
    /// <summary>Marker for the flat tab look chosen through <see cref="TabControlAdv.TabStyle"/>.</summary>
    public class TabRenderer2D { }

    /// <summary>A tab control whose tabs are drawn with each page's TabBackColor, TabForeColor and TabFont.</summary>
    public class TabControlAdv : TabControl, ISupportInitialize
    {
        private BorderStyle _borderStyle;
        public TabControlAdv() { DrawMode = TabDrawMode.OwnerDrawFixed; }
        /// <summary>
        /// TabStyle is stored but never read, so every tab gets the same flat fill and centred
        /// text. In Syncfusion, the renderer type set here chooses how the tabs look.
        /// </summary>
        public Type TabStyle { get; set; }
        public BorderStyle BorderStyle { get => _borderStyle; set { _borderStyle = value; Invalidate(); } }
        public void BeginInit() { }
        public void EndInit() { }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            base.OnDrawItem(e);
            if (e.Index < 0 || e.Index >= TabPages.Count) return;
            var page = TabPages[e.Index];
            var adv = page as TabPageAdv;
            using (var b = new SolidBrush(adv?.TabBackColor ?? SystemColors.Control)) e.Graphics.FillRectangle(b, e.Bounds);
            TextRenderer.DrawText(e.Graphics, page.Text, adv?.TabFont ?? Font, e.Bounds, adv?.TabForeColor ?? SystemColors.ControlText,
                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
        }
    }

    public class TabPageAdv : TabPage
    {
        private Font _tabFont;
        private Color _tabForeColor = SystemColors.ControlText, _tabBackColor = SystemColors.Control;
        /// <summary>
        /// ThemesEnabled is stored and ignored in this stub. In Syncfusion it turns on visual-style
        /// drawing of the page's tab.
        /// </summary>
        public bool ThemesEnabled { get; set; }
        public Font TabFont { get => _tabFont ?? Font; set { _tabFont = value; Parent?.Invalidate(); } }
        public Color TabForeColor { get => _tabForeColor; set { _tabForeColor = value; Parent?.Invalidate(); } }
        public Color TabBackColor { get => _tabBackColor; set { _tabBackColor = value; Parent?.Invalidate(); } }
    }
}
