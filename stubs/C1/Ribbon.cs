// Stands in for the C1 controls (C1.Win.C1Ribbon): a plain ribbon made of ordinary WinForms controls. Tabs are a
// row of toggle buttons, a tab's groups are framed boxes, items are buttons, check buttons, combo and text boxes,
// track bars, colour buttons and drop-down menus; the application menu, quick-access and tool bars sit in the top
// strip; C1StatusBar is a status bar with left and right panes.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1Ribbon
{
    /// <summary>A form that hosts a ribbon; it runs the ribbon items' ShortcutKeys.</summary>
    public class C1RibbonForm : Form
    {
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            foreach (RibbonItem it in AllItems(Controls))
                if (it is RibbonButton b && b.ShortcutKeys == keyData && keyData != Keys.None && b.Enabled && b.Visible) { b.PerformClick(); return true; }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        static IEnumerable<RibbonItem> AllItems(Control.ControlCollection cc)
        {
            foreach (Control c in cc)
            {
                IEnumerable<RibbonItem> roots = c is C1Ribbon r ? r.RootItems : c is C1StatusBar s ? s.LeftPaneItems.Concat(s.RightPaneItems) : null;
                if (roots != null) foreach (RibbonItem it in roots) foreach (RibbonItem x in Walk(it)) yield return x;
                foreach (RibbonItem x in AllItems(c.Controls)) yield return x;
            }
        }

        static IEnumerable<RibbonItem> Walk(RibbonItem it)
        {
            if (it == null) yield break;
            yield return it;
            foreach (RibbonItem c in it.Children) foreach (RibbonItem x in Walk(c)) yield return x;
        }
    }

    /// <summary>Items of a ribbon element; adding an item makes the element its Parent and redraws it.</summary>
    public class RibbonCollection<T> : Collection<T> where T : RibbonItem
    {
        readonly RibbonItem _owner;
        readonly Action _changed;
        internal RibbonCollection(RibbonItem owner, Action changed) { _owner = owner; _changed = changed; }
        public void AddRange(T[] items) { foreach (T it in items) Add(it); }
        protected override void InsertItem(int index, T item) { base.InsertItem(index, item); item.Parent = _owner; _changed?.Invoke(); }
        protected override void SetItem(int index, T item) { base.SetItem(index, item); item.Parent = _owner; _changed?.Invoke(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); _changed?.Invoke(); }
        protected override void ClearItems() { base.ClearItems(); _changed?.Invoke(); }
    }
    public class RibbonItemCollection : RibbonCollection<RibbonItem> { internal RibbonItemCollection(RibbonItem o, Action c) : base(o, c) { } }
    public class RibbonGroupCollection : RibbonCollection<RibbonGroup> { internal RibbonGroupCollection(RibbonItem o, Action c) : base(o, c) { } }
    public class RibbonTabCollection : RibbonCollection<RibbonTab> { internal RibbonTabCollection(RibbonItem o, Action c) : base(o, c) { } }

    /// <summary>Base of all ribbon elements. Each shows as one WinForms control, made when first needed.</summary>
    [ToolboxItem(false), DesignTimeVisible(false)]
    public abstract class RibbonItem : Component
    {
        internal static readonly ToolTip Tip = new ToolTip();
        string _name = "", _text = "", _toolTip;
        bool _enabled = true, _visible = true;
        Image _small;
        Control _control;

        public string Name { get { return _name; } set { _name = value ?? ""; } }
        [TypeConverter(typeof(StringConverter))] public object Tag { get; set; }
        [DefaultValue(true)] public bool Enabled { get { return _enabled; } set { _enabled = value; Sync(); } }
        [DefaultValue(true)] public bool Visible { get { return _visible; } set { _visible = value; Sync(); VisibleChanged(); } }
        public string ToolTip { get { return _toolTip; } set { _toolTip = value; Sync(); } }
        public virtual string Text { get { return _text; } set { _text = value ?? ""; Sync(); } }
        public Image SmallImage { get { return _small; } set { _small = value; Sync(); } }
        [Browsable(false)] public RibbonItem Parent { get; internal set; }

        public event EventHandler Click;
        public void PerformClick() { if (_enabled) OnClick(EventArgs.Empty); }
        protected virtual void OnClick(EventArgs e) { Click?.Invoke(this, e); }

        internal virtual IEnumerable<RibbonItem> Children { get { return Enumerable.Empty<RibbonItem>(); } }

        /// <summary>The text shown: Text, else (without an image) the tool tip or name.</summary>
        internal string DisplayText
        {
            get
            {
                if (!string.IsNullOrEmpty(_text)) return _text;
                if (_small != null && _small.Width > 2) return "";
                string s = !string.IsNullOrEmpty(_toolTip) ? _toolTip : _name;
                int cut = s.IndexOf(" - ");
                if (cut > 0) s = s.Substring(0, cut);
                return s.Length > 24 ? s.Substring(0, 24) : s;
            }
        }

        internal Control Control
        {
            get
            {
                if (_control == null || _control.IsDisposed) { _control = CreateControl(); Sync(); }
                return _control;
            }
        }
        internal bool HasControl { get { return _control != null && !_control.IsDisposed; } }

        protected abstract Control CreateControl();

        /// <summary>Shows the item's state on its control.</summary>
        internal void Sync()
        {
            if (!HasControl) return;
            _control.Enabled = _enabled;
            _control.Visible = _visible;
            Tip.SetToolTip(_control, _toolTip ?? "");
            SyncControl(_control);
        }
        protected virtual void SyncControl(Control c) { }

        void VisibleChanged() { (Parent as IRibbonContainer)?.Relayout(); }

        /// <summary>The item as an entry of a drop-down menu.</summary>
        internal virtual ToolStripItem CreateMenuItem()
        {
            var mi = new ToolStripMenuItem(DisplayText, _small != null && _small.Width > 2 ? _small : null) { Enabled = _enabled, Visible = _visible, ToolTipText = _toolTip };
            mi.Click += (s, e) => PerformClick();
            return mi;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && HasControl) _control.Dispose();
            base.Dispose(disposing);
        }

        public override string ToString() { return string.IsNullOrEmpty(_text) ? _name : _text; }

        internal static Button NewButton()
        {
            var b = new Button { AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, FlatStyle = FlatStyle.Flat, Margin = new Padding(1), MinimumSize = new Size(22, 22), TextImageRelation = TextImageRelation.ImageBeforeText, UseMnemonic = false };
            b.FlatAppearance.BorderSize = 0;
            b.FlatAppearance.MouseOverBackColor = Color.FromArgb(255, 226, 160);
            return b;
        }

        internal static void ShowMenu(IEnumerable<RibbonItem> items, Control under)
        {
            var menu = new ContextMenuStrip();
            foreach (RibbonItem it in items) menu.Items.Add(it.CreateMenuItem());
            if (menu.Items.Count == 0) { menu.Dispose(); return; }
            menu.Closed += (s, e) => under.BeginInvoke((MethodInvoker)(() => menu.Dispose()));
            menu.Show(under, new Point(0, under.Height));
        }
    }

    /// <summary>An element that lays out its items' controls.</summary>
    internal interface IRibbonContainer { void Relayout(); }

    /// <summary>Lays controls out in a row (strip) or in columns of `columnHeight` pixels (group); returns the size.</summary>
    internal static class FlowPlacer
    {
        public static Size Place(Control host, IEnumerable<RibbonItem> items, int x0, int y0, int columnHeight)
        {
            host.SuspendLayout();
            var wanted = items.Select(i => i.Control).ToList();
            foreach (Control c in host.Controls.Cast<Control>().Where(c => c.Tag is RibbonItem && !wanted.Contains(c)).ToList()) host.Controls.Remove(c);
            int x = x0, y = y0, colW = 0, maxH = 0;
            foreach (RibbonItem it in items)
            {
                Control c = it.Control;
                c.Tag = c.Tag ?? it;
                if (c.Parent != host) host.Controls.Add(c);
                if (!it.Visible) { c.Visible = false; continue; }
                Size s = c.AutoSize ? c.GetPreferredSize(Size.Empty) : c.Size;
                if (columnHeight <= 0) { c.Location = new Point(x, y); x += s.Width + 2; maxH = Math.Max(maxH, s.Height); continue; }
                if (y > y0 && y + s.Height > y0 + columnHeight) { x += colW + 3; y = y0; colW = 0; }
                c.Location = new Point(x, y);
                y += s.Height + 1; colW = Math.Max(colW, s.Width);
                maxH = Math.Max(maxH, y - y0);
            }
            host.ResumeLayout();
            return new Size((columnHeight <= 0 ? x : x + colW) - x0, maxH);
        }
    }

    public class RibbonButton : RibbonItem
    {
        public RibbonButton() { }
        public RibbonButton(string text) { Text = text; }
        public Keys ShortcutKeys { get; set; }
        protected override Control CreateControl()
        {
            Button b = NewButton();
            b.Click += (s, e) => PerformClick();
            return b;
        }
        protected override void SyncControl(Control c)
        {
            var b = (ButtonBase)c;
            b.Text = DisplayText;
            b.Image = SmallImage != null && SmallImage.Width > 2 ? SmallImage : null;
        }
    }

    public class RibbonToggleButton : RibbonButton
    {
        bool _pressed;
        /// <summary>Whether the button is down; a click flips it, then raises Click.</summary>
        [DefaultValue(false)] public bool Pressed { get { return _pressed; } set { _pressed = value; Sync(); } }
        protected override Control CreateControl()
        {
            var b = new CheckBox { Appearance = Appearance.Button, AutoSize = true, FlatStyle = FlatStyle.Flat, Margin = new Padding(1), MinimumSize = new Size(22, 22), TextImageRelation = TextImageRelation.ImageBeforeText, AutoCheck = false, UseMnemonic = false };
            b.FlatAppearance.BorderSize = 0;
            b.FlatAppearance.CheckedBackColor = Color.FromArgb(255, 200, 120);
            b.Click += (s, e) => { if (Enabled) { Pressed = !Pressed; PerformClick(); } };
            return b;
        }
        protected override void SyncControl(Control c) { base.SyncControl(c); ((CheckBox)c).Checked = _pressed; c.BackColor = _pressed ? Color.FromArgb(255, 200, 120) : Color.Transparent; }
        internal override ToolStripItem CreateMenuItem()
        {
            var mi = (ToolStripMenuItem)base.CreateMenuItem();
            mi.Checked = _pressed;
            return mi;
        }
    }

    public class RibbonSeparator : RibbonItem
    {
        protected override Control CreateControl() { return new Label { AutoSize = false, Size = new Size(2, 20), BorderStyle = BorderStyle.Fixed3D, Margin = new Padding(2) }; }
        internal override ToolStripItem CreateMenuItem() { return new ToolStripSeparator { Visible = Visible }; }
    }

    public class RibbonLabel : RibbonItem
    {
        protected override Control CreateControl() { return new Label { AutoSize = true, Padding = new Padding(2, 5, 2, 2), UseMnemonic = false }; }
        protected override void SyncControl(Control c) { c.Text = Text; ((Label)c).Image = SmallImage != null && SmallImage.Width > 2 ? SmallImage : null; }
    }

    /// <summary>Base of the items with a text area.</summary>
    public abstract class RibbonTextItem : RibbonItem
    {
        int _width;
        protected RibbonTextItem(int width) { _width = width; }
        public int TextAreaWidth { get { return _width; } set { _width = value; Sync(); } }
        /// <summary>Raised when the user commits a change (Enter, a pick from the list, or leaving a changed box).</summary>
        public event EventHandler ChangeCommitted;
        protected virtual void OnChangeCommitted(EventArgs e) { ChangeCommitted?.Invoke(this, e); }
        internal bool Syncing;
        internal string Committed;

        protected Control Wrap(Control box)
        {
            var p = new Panel { Size = new Size(_width, 24), Margin = new Padding(1) };
            p.Controls.Add(box);
            box.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) { e.SuppressKeyPress = true; Commit(box.Text); } };
            box.Leave += (s, e) => { if (box.Text != Committed) Commit(box.Text); };
            return p;
        }

        internal void Commit(string text)
        {
            if (Syncing) return;
            base.Text = text;
            Committed = text;
            OnChangeCommitted(EventArgs.Empty);
        }

        protected override void SyncControl(Control c)
        {
            Syncing = true;
            try
            {
                Control box = c.Controls[0];
                box.SetBounds(0, 1, _width, box.Height);
                c.Size = new Size(_width, 24);
                if (box.Text != Text) box.Text = Text;
                Committed = Text;
            }
            finally { Syncing = false; }
        }
    }

    public class RibbonEditBox : RibbonTextItem
    {
        public RibbonEditBox() : base(60) { }
        protected override Control CreateControl() { return Wrap(new TextBox()); }
    }

    public class RibbonComboBox : RibbonTextItem
    {
        public RibbonComboBox() : base(120) { Items = new RibbonItemCollection(this, () => Sync()); }
        /// <summary>The list entries (their Text is shown).</summary>
        public RibbonItemCollection Items { get; private set; }
        internal override IEnumerable<RibbonItem> Children { get { return Items; } }
        protected override Control CreateControl()
        {
            var cb = new ComboBox { DropDownStyle = ComboBoxStyle.DropDown, MaxDropDownItems = 16 };
            cb.SelectionChangeCommitted += (s, e) =>
            {
                if (cb.SelectedIndex >= 0 && cb.SelectedIndex < Items.Count) { Commit(Items[cb.SelectedIndex].Text); Items[cb.SelectedIndex].PerformClick(); }
            };
            return Wrap(cb);
        }
        protected override void SyncControl(Control c)
        {
            var cb = (ComboBox)c.Controls[0];
            string[] texts = Items.Select(i => i.Text).ToArray();
            if (!texts.SequenceEqual(cb.Items.Cast<object>().Select(o => o.ToString())))
            {
                Syncing = true;
                cb.BeginUpdate(); cb.Items.Clear(); cb.Items.AddRange(texts); cb.EndUpdate();
                Syncing = false;
            }
            base.SyncControl(c);
        }
    }

    public class RibbonTrackBar : RibbonItem
    {
        int _min, _max = 100, _value, _width = 100;
        bool _syncing;
        public int Minimum { get { return _min; } set { _min = value; _value = Math.Max(_value, value); Sync(); } }
        public int Maximum { get { return _max; } set { _max = value; _value = Math.Min(_value, value); Sync(); } }
        public int Value
        {
            get { return _value; }
            set
            {
                value = Math.Max(_min, Math.Min(_max, value));
                if (value == _value) return;
                _value = value; Sync();
            }
        }
        public int Width { get { return _width; } set { _width = value; Sync(); } }
        /// <summary>Raised when the user moves the slider.</summary>
        public event EventHandler ChangeCommitted;
        protected override Control CreateControl()
        {
            var t = new TrackBar { AutoSize = false, TickStyle = TickStyle.None, Height = 24, Margin = new Padding(1) };
            t.Scroll += (s, e) => { if (!_syncing) { Value = t.Value; ChangeCommitted?.Invoke(this, EventArgs.Empty); } };
            return t;
        }
        protected override void SyncControl(Control c)
        {
            var t = (TrackBar)c;
            _syncing = true;
            t.Minimum = Math.Min(_min, _max); t.Maximum = _max; t.Value = _value; t.Width = _width;
            t.LargeChange = Math.Max(1, (_max - _min) / 10);
            _syncing = false;
        }
    }

    /// <summary>A colour button: the main part raises Click (to apply Color), the arrow picks a colour first.</summary>
    public class RibbonColorPicker : RibbonItem
    {
        Color _color = Color.Black;
        public Color Color { get { return _color; } set { _color = value; Sync(); } }
        protected override Control CreateControl()
        {
            var p = new FlowLayoutPanel { AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false, Margin = new Padding(1), Padding = Padding.Empty };
            Button main = NewButton(), arrow = NewButton();
            arrow.Text = "\u25BE"; arrow.MinimumSize = new Size(14, 22); arrow.Margin = Padding.Empty; main.Margin = Padding.Empty;
            main.Click += (s, e) => PerformClick();
            // The arrow opens the standard WinForms ColorDialog and applies the pick at once,
            // unlike C1, whose colour picker drops down its own palette of colours.
            arrow.Click += (s, e) =>
            {
                using (var dlg = new ColorDialog { Color = _color, FullOpen = true })
                    if (dlg.ShowDialog(p.FindForm()) == DialogResult.OK) { Color = dlg.Color; PerformClick(); }
            };
            p.Controls.Add(main); p.Controls.Add(arrow);
            return p;
        }
        protected override void SyncControl(Control c)
        {
            var main = (Button)c.Controls[0];
            main.Text = DisplayText;
            var bmp = new Bitmap(16, 16);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                if (SmallImage != null && SmallImage.Width > 2) g.DrawImage(SmallImage, 0, 0, 16, 12);
                using (var b = new SolidBrush(_color)) g.FillRectangle(b, 0, SmallImage != null && SmallImage.Width > 2 ? 12 : 2, 16, SmallImage != null && SmallImage.Width > 2 ? 4 : 12);
            }
            main.Image?.Dispose();
            main.Image = bmp;
        }
    }

    /// <summary>A button that drops down its Items (DropDown is raised first); with no items it raises Click.</summary>
    public class RibbonMenu : RibbonItem
    {
        bool _arrow = true;
        public RibbonMenu() { Items = new RibbonItemCollection(this, null); }
        public RibbonItemCollection Items { get; private set; }
        [DefaultValue(true)] public bool ArrowVisible { get { return _arrow; } set { _arrow = value; Sync(); } }
        public event EventHandler DropDown;
        internal override IEnumerable<RibbonItem> Children { get { return Items; } }
        protected override Control CreateControl()
        {
            Button b = NewButton();
            b.Click += (s, e) =>
            {
                if (!Enabled) return;
                DropDown?.Invoke(this, EventArgs.Empty);
                if (Items.Count > 0) ShowMenu(Items, b); else PerformClick();
            };
            return b;
        }
        protected override void SyncControl(Control c)
        {
            var b = (Button)c;
            b.Text = DisplayText + (_arrow ? " \u25BE" : "");
            b.Image = SmallImage != null && SmallImage.Width > 2 ? SmallImage : null;
        }
        internal override ToolStripItem CreateMenuItem()
        {
            var mi = (ToolStripMenuItem)base.CreateMenuItem();
            foreach (RibbonItem it in Items) mi.DropDownItems.Add(it.CreateMenuItem());
            return mi;
        }
    }

    /// <summary>A button with a separate arrow: the button raises Click; the arrow raises DropDown, then shows Items.</summary>
    public class RibbonSplitButton : RibbonItem
    {
        public RibbonSplitButton() { Items = new RibbonItemCollection(this, null); }
        public RibbonItemCollection Items { get; private set; }
        public event EventHandler DropDown;
        internal override IEnumerable<RibbonItem> Children { get { return Items; } }
        protected override Control CreateControl()
        {
            var p = new FlowLayoutPanel { AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false, Margin = new Padding(1), Padding = Padding.Empty };
            Button main = NewButton(), arrow = NewButton();
            arrow.Text = "\u25BE"; arrow.MinimumSize = new Size(14, 22); arrow.Margin = Padding.Empty; main.Margin = Padding.Empty;
            main.Click += (s, e) => PerformClick();
            arrow.Click += (s, e) => { DropDown?.Invoke(this, EventArgs.Empty); ShowMenu(Items, p); };
            p.Controls.Add(main); p.Controls.Add(arrow);
            return p;
        }
        protected override void SyncControl(Control c)
        {
            var main = (Button)c.Controls[0];
            main.Text = DisplayText;
            main.Image = SmallImage != null && SmallImage.Width > 2 ? SmallImage : null;
        }
    }

    /// <summary>A row of sub-items (such as a recent file) that is clicked as one.</summary>
    public class RibbonListItem : RibbonItem
    {
        public RibbonListItem() { Items = new RibbonItemCollection(this, () => Sync()); }
        public RibbonItemCollection Items { get; private set; }
        internal override IEnumerable<RibbonItem> Children { get { return Items; } }
        public override string Text
        {
            get { string t = base.Text; return t.Length > 0 ? t : string.Join("  ", Items.Select(i => i.Text).Where(s => !string.IsNullOrEmpty(s))); }
            set { base.Text = value; }
        }
        protected override Control CreateControl()
        {
            Button b = NewButton();
            b.TextAlign = ContentAlignment.MiddleLeft;
            b.Click += (s, e) => PerformClick();
            return b;
        }
        protected override void SyncControl(Control c) { c.Text = Text; }
        internal override ToolStripItem CreateMenuItem()
        {
            var mi = (ToolStripMenuItem)base.CreateMenuItem();
            mi.Text = Text;
            return mi;
        }
    }

    /// <summary>A framed group of items on a tab, laid out in columns.</summary>
    public class RibbonGroup : RibbonItem, IRibbonContainer
    {
        public RibbonGroup() { Items = new RibbonItemCollection(this, Relayout); }
        public RibbonItemCollection Items { get; private set; }
        internal override IEnumerable<RibbonItem> Children { get { return Items; } }
        protected override Control CreateControl() { return new GroupBox { Height = 92, Margin = new Padding(2), Padding = Padding.Empty }; }
        protected override void SyncControl(Control c) { c.Text = Text; Relayout(); }
        public void Relayout()
        {
            if (!HasControl) return;
            Size s = FlowPlacer.Place(Control, Items, 4, 16, 70);
            Control.Width = Math.Max(s.Width + 8, TextRenderer.MeasureText(Text ?? "", Control.Font).Width + 12);
            (Parent as IRibbonContainer)?.Relayout();
        }
    }

    public class RibbonTab : RibbonItem, IRibbonContainer
    {
        public RibbonTab() { Groups = new RibbonGroupCollection(this, Relayout); }
        public RibbonGroupCollection Groups { get; private set; }
        internal override IEnumerable<RibbonItem> Children { get { return Groups; } }
        internal C1Ribbon Ribbon;
        protected override Control CreateControl()
        {
            var b = new CheckBox { Appearance = Appearance.Button, AutoSize = true, AutoCheck = false, FlatStyle = FlatStyle.Flat, Margin = new Padding(1), UseMnemonic = false };
            b.FlatAppearance.BorderSize = 0;
            b.FlatAppearance.CheckedBackColor = SystemColors.Window;
            b.Click += (s, e) => { if (Ribbon != null) Ribbon.SelectedTab = this; };
            return b;
        }
        protected override void SyncControl(Control c) { c.Text = DisplayText; Mark(); Ribbon?.Relayout(); }
        internal void Mark()
        {
            bool on = Ribbon != null && Ribbon.SelectedTab == this;
            ((CheckBox)Control).Checked = on;
            Control.BackColor = on ? Color.FromArgb(240, 245, 252) : Color.Transparent;
        }
        public void Relayout() { Ribbon?.Relayout(); }
    }

    /// <summary>Base of the bars that hold a row of items (quick access, tool bars).</summary>
    public abstract class RibbonBar : RibbonItem, IRibbonContainer
    {
        protected RibbonBar() { Items = new RibbonItemCollection(this, Relayout); }
        public RibbonItemCollection Items { get; private set; }
        internal override IEnumerable<RibbonItem> Children { get { return Items; } }
        internal C1Ribbon Ribbon;
        protected override Control CreateControl() { return new Panel { Height = 26, Margin = Padding.Empty }; }
        protected override void SyncControl(Control c) { Relayout(); }
        public void Relayout()
        {
            if (HasControl) Control.Width = Math.Max(0, FlowPlacer.Place(Control, Items, 0, 1, 0).Width);
            Ribbon?.Relayout();
        }
    }
    public class RibbonQat : RibbonBar
    {
        /// <summary>Kept for the callers; the bar stays in the top strip.</summary>
        public bool BelowRibbon { get; set; }
    }
    public class RibbonConfigToolBar : RibbonBar { }
    public class RibbonTopToolBar : RibbonBar { }
    public class RibbonBottomToolBar : RibbonBar { }

    /// <summary>The application ("File") button: a menu of Items, then the RightPaneItems (such as recent files).</summary>
    public class RibbonApplicationMenu : RibbonItem
    {
        public RibbonApplicationMenu()
        {
            Text = "File";
            Items = new RibbonItemCollection(this, null);
            RightPaneItems = new RibbonItemCollection(this, null);
        }
        public RibbonItemCollection Items { get; private set; }
        public RibbonItemCollection RightPaneItems { get; private set; }
        public event EventHandler DropDown;
        internal override IEnumerable<RibbonItem> Children { get { return Items.Concat(RightPaneItems); } }
        protected override Control CreateControl()
        {
            Button b = NewButton();
            b.BackColor = Color.FromArgb(60, 110, 180); b.ForeColor = Color.White;
            // Items and RightPaneItems are flattened into one context menu, with a separator
            // between them when both have entries, unlike C1, which shows the application menu as
            // a left pane of commands and a separate right pane.
            b.Click += (s, e) =>
            {
                DropDown?.Invoke(this, EventArgs.Empty);
                var all = new List<RibbonItem>(Items);
                if (RightPaneItems.Count > 0) { if (all.Count > 0) all.Add(new RibbonSeparator()); all.AddRange(RightPaneItems); }
                ShowMenu(all, b);
            };
            return b;
        }
        protected override void SyncControl(Control c)
        {
            var b = (Button)c;
            b.Text = string.IsNullOrEmpty(Text) ? "File" : Text;
            b.Image = SmallImage != null && SmallImage.Width > 2 ? SmallImage : null;
        }
    }

    /// <summary>The ribbon: a top strip (application menu, quick access, tool bars, config bar at the right), a
    /// row of tab buttons for the visible tabs, and the selected tab's groups.</summary>
    [ToolboxItem(true)]
    public class C1Ribbon : Control, ISupportInitialize
    {
        readonly Panel _top = new Panel(), _tabs = new Panel(), _body = new Panel(), _bottom = new Panel();
        readonly Root _root;
        RibbonTab _selected;
        RibbonApplicationMenu _app;
        RibbonQat _qat;
        RibbonConfigToolBar _config;
        RibbonTopToolBar _topBar;
        RibbonBottomToolBar _bottomBar;
        bool _initializing, _inLayout;

        class Root : RibbonItem, IRibbonContainer
        {
            readonly C1Ribbon _r;
            public Root(C1Ribbon r) { _r = r; }
            protected override Control CreateControl() { return _r; }
            public void Relayout() { _r.Relayout(); }
        }

        public C1Ribbon()
        {
            _root = new Root(this);
            Tabs = new RibbonTabCollection(_root, TabsChanged);
            Dock = DockStyle.Top;
            BackColor = Color.FromArgb(223, 233, 245);
            _body.BackColor = Color.FromArgb(240, 245, 252);
            // Groups that do not fit the width only make this body panel scroll; they are never
            // shrunk or collapsed into a drop-down, unlike C1, where ribbon groups collapse as the
            // ribbon gets narrower.
            _body.AutoScroll = true;
            Controls.AddRange(new Control[] { _top, _tabs, _body, _bottom });
            Height = 28;
        }

        public void BeginInit() { _initializing = true; }
        public void EndInit() { _initializing = false; Relayout(); }

        public RibbonTabCollection Tabs { get; private set; }
        public int MinimumHeight { get; set; }
        /// <summary>
        /// The value is only stored and nothing in this stub reads it, so it has no effect on
        /// layout, unlike C1, where it chooses which dimensions of the ribbon size themselves
        /// automatically.
        /// </summary>
        public C1.Framework.AutoSizeElement AutoSizeElement { get; set; } = C1.Framework.AutoSizeElement.Width;
        public RibbonApplicationMenu ApplicationMenuHolder { get { return _app; } set { _app = Adopt(value); } }
        public RibbonQat QatHolder { get { return _qat; } set { _qat = Adopt(value); if (value != null) value.Ribbon = this; } }
        public RibbonConfigToolBar ConfigToolBarHolder { get { return _config; } set { _config = Adopt(value); if (value != null) value.Ribbon = this; } }
        public RibbonTopToolBar TopToolBarHolder { get { return _topBar; } set { _topBar = Adopt(value); if (value != null) value.Ribbon = this; } }
        public RibbonBottomToolBar BottomToolBarHolder { get { return _bottomBar; } set { _bottomBar = Adopt(value); if (value != null) value.Ribbon = this; } }
        T Adopt<T>(T item) where T : RibbonItem { if (item != null) item.Parent = _root; Relayout(); return item; }

        /// <summary>The tab whose groups are shown (an invisible tab is not shown: the first visible one is).</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public RibbonTab SelectedTab
        {
            get { return _selected != null && _selected.Visible && Tabs.Contains(_selected) ? _selected : Tabs.FirstOrDefault(t => t.Visible); }
            set
            {
                if (_selected == value) return;
                _selected = value;
                foreach (RibbonTab t in Tabs) t.Sync();
                Relayout();
            }
        }

        internal IEnumerable<RibbonItem> RootItems
        {
            get { return new RibbonItem[] { _app, _qat, _config, _topBar, _bottomBar }.Where(i => i != null).Concat(Tabs); }
        }

        void TabsChanged() { foreach (RibbonTab t in Tabs) t.Ribbon = this; Relayout(); }

        internal void Relayout()
        {
            if (_initializing || _inLayout) return;
            _inLayout = true;
            try
            {
                int w = Math.Max(100, Width);
                // top strip: app menu, qat, top tool bar; config bar on the right
                var left = new List<RibbonItem>();
                if (_app != null) left.Add(_app);
                if (_qat != null) left.Add(_qat);
                if (_topBar != null) left.Add(_topBar);
                FlowPlacer.Place(_top, left, 2, 1, 0);
                if (_config != null)
                {
                    Control c = _config.Control;
                    if (c.Parent != _top) _top.Controls.Add(c);
                    _config.Relayout();
                    c.Location = new Point(w - c.Width - 4, 1);
                    c.Visible = _config.Visible;
                }
                _top.SetBounds(0, 0, w, 26);
                // tab buttons
                RibbonTab sel = SelectedTab;
                foreach (RibbonTab t in Tabs) if (t.HasControl) t.Mark();
                Size ts = FlowPlacer.Place(_tabs, Tabs.Cast<RibbonItem>(), 2, 1, 0);
                bool anyTab = Tabs.Any(t => t.Visible);
                _tabs.SetBounds(0, 26, w, anyTab ? 26 : 0);
                int y = 26 + (anyTab ? 26 : 0);
                // groups of the selected tab
                FlowPlacer.Place(_body, sel == null ? Enumerable.Empty<RibbonItem>() : sel.Groups.Cast<RibbonItem>(), 2, 2, 0);
                _body.SetBounds(0, y, w, anyTab ? 98 : 0);
                y += anyTab ? 98 : 0;
                bool bottom = _bottomBar != null && _bottomBar.Items.Count > 0 && _bottomBar.Visible;
                FlowPlacer.Place(_bottom, bottom ? new RibbonItem[] { _bottomBar } : new RibbonItem[0], 2, 0, 0);
                _bottom.SetBounds(0, y, w, bottom ? 26 : 0);
                y += bottom ? 26 : 0;
                Height = Math.Max(MinimumHeight, y);
            }
            finally { _inLayout = false; }
        }

        protected override void OnSizeChanged(EventArgs e) { base.OnSizeChanged(e); Relayout(); }
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); Relayout(); }
    }

    /// <summary>A status bar with a left and a right pane of ribbon items.</summary>
    [ToolboxItem(true)]
    public class C1StatusBar : Control, ISupportInitialize, IRibbonContainer
    {
        readonly Root _root;
        readonly Panel _left = new Panel(), _right = new Panel();
        bool _initializing;

        class Root : RibbonItem, IRibbonContainer
        {
            readonly C1StatusBar _s;
            public Root(C1StatusBar s) { _s = s; }
            protected override Control CreateControl() { return _s; }
            public void Relayout() { _s.Relayout(); }
        }

        public C1StatusBar()
        {
            _root = new Root(this);
            LeftPaneItems = new RibbonItemCollection(_root, Relayout);
            RightPaneItems = new RibbonItemCollection(_root, Relayout);
            Dock = DockStyle.Bottom;
            Height = 26;
            BackColor = Color.FromArgb(223, 233, 245);
            Controls.Add(_left); Controls.Add(_right);
        }

        public RibbonItemCollection LeftPaneItems { get; private set; }
        public RibbonItemCollection RightPaneItems { get; private set; }
        public void BeginInit() { _initializing = true; }
        public void EndInit() { _initializing = false; Relayout(); }

        public void Relayout()
        {
            if (_initializing) return;
            Size r = FlowPlacer.Place(_right, RightPaneItems, 0, 1, 0);
            _right.SetBounds(Math.Max(0, Width - r.Width - 4), 0, r.Width + 4, Height);
            FlowPlacer.Place(_left, LeftPaneItems, 2, 1, 0);
            _left.SetBounds(0, 0, Math.Max(0, _right.Left), Height);
        }

        public override void Refresh() { Relayout(); base.Refresh(); }
        protected override void OnSizeChanged(EventArgs e) { base.OnSizeChanged(e); Relayout(); }
    }
}
