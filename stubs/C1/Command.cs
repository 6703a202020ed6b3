// Stands in for the C1 controls (C1.Win.C1Command docking tabs, C1.Win.C1Sizer): a tab control whose pages can
// hide their tab, and a bordered panel that takes what a WinForms designer sets on it.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    /// <summary>A tab control of C1DockingTabPage pages; a page with TabVisible false is taken out of the tabs
    /// and comes back at its place when shown again.</summary>
    [ToolboxItem(true)]
    public class C1DockingTab : TabControl
    {
        internal readonly List<C1DockingTabPage> AllPages = new List<C1DockingTabPage>();
        internal bool Moving;

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (e.Control is C1DockingTabPage p && !AllPages.Contains(p)) { AllPages.Add(p); p.Owner = this; }
        }

        protected override void OnControlRemoved(ControlEventArgs e)
        {
            base.OnControlRemoved(e);
            if (!Moving && e.Control is C1DockingTabPage p) AllPages.Remove(p);
        }

        internal void SetTabVisible(C1DockingTabPage page, bool visible)
        {
            bool shown = TabPages.Contains(page);
            if (visible == shown) return;
            Moving = true;
            try
            {
                if (!visible) { TabPages.Remove(page); return; }
                int index = 0;
                foreach (C1DockingTabPage p in AllPages)
                {
                    if (p == page) break;
                    if (TabPages.Contains(p)) index++;
                }
                TabPages.Insert(index, page);
                // Mono keeps showing the page that was at the selected index before the insert: select again
                int sel = SelectedIndex;
                if (sel >= 0 && TabPages.Count > 1) { SelectedIndex = sel == 0 ? 1 : 0; SelectedIndex = sel; }
            }
            finally { Moving = false; }
        }
    }

    [ToolboxItem(false)]
    public class C1DockingTabPage : TabPage
    {
        bool _tabVisible = true;
        internal C1DockingTab Owner;

        public C1DockingTabPage() { UseVisualStyleBackColor = true; }

        /// <summary>Whether the page has a tab in its docking tab.</summary>
        [DefaultValue(true)]
        public bool TabVisible
        {
            get { return _tabVisible; }
            set { _tabVisible = value; Owner?.SetTabVisible(this, value); }
        }

        /// <summary>Whether this is the page shown by its docking tab; setting true shows it.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new bool Visible
        {
            get { return Owner != null ? _tabVisible && Owner.SelectedTab == this : base.Visible; }
            set { if (value) Show(); else base.Visible = false; }
        }

        /// <summary>Selects this page (giving it back its tab if it was hidden).</summary>
        public new void Show()
        {
            if (Owner == null) { base.Show(); return; }
            if (!_tabVisible) TabVisible = true;
            Owner.SelectedTab = this;
        }
    }
}

namespace C1.Win.C1Sizer
{
    /// <summary>Corner radii in pixels.</summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public struct Corners
    {
        public Corners(int leftTop, int rightTop, int leftBottom, int rightBottom) { LeftTop = leftTop; RightTop = rightTop; LeftBottom = leftBottom; RightBottom = rightBottom; }
        public int LeftTop { get; set; }
        public int RightTop { get; set; }
        public int LeftBottom { get; set; }
        public int RightBottom { get; set; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class Border
    {
        readonly Control _owner;
        Color _color = SystemColors.ControlDark; Corners _corners; Padding _thickness = new Padding(0);
        internal Border(Control owner) { _owner = owner; }
        public Color Color { get { return _color; } set { _color = value; _owner.Invalidate(); } }
        public Corners Corners { get { return _corners; } set { _corners = value; _owner.Invalidate(); } }
        public Padding Thickness { get { return _thickness; } set { _thickness = value; _owner.Invalidate(); } }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class Gradient
    {
        readonly Control _owner;
        Color _color2 = Color.Empty;
        internal Gradient(Control owner) { _owner = owner; }
        /// <summary>The second colour of a vertical gradient from BackColor; Empty for a plain back colour.</summary>
        public Color BackColor2 { get { return _color2; } set { _color2 = value; _owner.Invalidate(); } }
    }

    /// <summary>A panel with a border and an optional gradient. GridDefinition and SplitterWidth are kept; the
    /// child controls keep the bounds they are given.</summary>
    [ToolboxItem(true)]
    public class C1Sizer : Panel, ISupportInitialize
    {
        public C1Sizer()
        {
            Border = new Border(this);
            Gradient = new Gradient(this);
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)] public Border Border { get; private set; }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)] public Gradient Gradient { get; private set; }
        public string GridDefinition { get; set; } = "";
        public int SplitterWidth { get; set; } = 4;

        public void BeginInit() { }
        public void EndInit() { Invalidate(); }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            if (Gradient.BackColor2.IsEmpty || ClientSize.Width <= 0 || ClientSize.Height <= 0) base.OnPaintBackground(e);
            else
                using (var b = new LinearGradientBrush(ClientRectangle, BackColor, Gradient.BackColor2, LinearGradientMode.Vertical))
                    e.Graphics.FillRectangle(b, ClientRectangle);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Padding t = Border.Thickness;
            if (t.All == 0 && t.Left + t.Top + t.Right + t.Bottom == 0) return;
            using (var p = new Pen(Border.Color, Math.Max(1, Math.Max(Math.Max(t.Left, t.Right), Math.Max(t.Top, t.Bottom)))))
                e.Graphics.DrawRectangle(p, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1);
        }
    }
}

namespace C1.Win.C1Report
{
    /// <summary>Nothing of this namespace is used; it only lets the program's using directive compile.</summary>
    internal static class NamespaceAnchor { }
}

namespace C1.Win.C1Input
{
    /// <summary>Nothing of this namespace is used; it only lets the program's using directive compile.</summary>
    internal static class NamespaceAnchor { }
}
