// Stands in for the C1 controls (C1.Win.C1ReportDesigner): a report designer surface that draws the report's
// sections as bands with their fields to scale (1 twip = 1/15 pixel at 100%), selects, moves and resizes fields,
// creates fields by dragging a rectangle, and keeps an undo stack and a field clipboard.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using C1.C1Report;

namespace C1.Win.C1ReportDesigner
{
    /// <summary>
    /// Lays out the report's sections as bands stacked from the top, each below an 18-pixel title
    /// strip, with twips scaled by Zoom/15 to pixels; painting, hit-testing and the mouse handlers
    /// all take their geometry from Bands(), so they agree on where sections and fields are. A left
    /// mouse press starts one of four actions: creating a field when CreateFieldInfo is set,
    /// resizing from the corner grip of a single selected field, moving the selected fields, or
    /// selecting a section. While dragging, each field's new bounds are computed from the bounds
    /// recorded at the press and snapped to the grid; releasing the mouse raises CreateField, or
    /// ValueChanged if any bounds changed. UndoStack keeps up to 50 ReportDefinition strings, and
    /// after Undo or Redo it clears the selection, because the report then holds new field objects.
    /// ClipboardHandler keeps copied fields as XML in a static string shared by every designer in
    /// the process, and renames pasted fields that clash with existing names.
    /// </summary>
    public enum AlignOperationEnum { Left, Top, Right, Bottom, AlignSameLeft, AlignSameTop }

    /// <summary>Grid spacing units: Inches (1/8 in, major every inch), Centimeters (1/4 cm, major every cm),
    /// Custom (CustomSpacing twips, major every 4).</summary>
    public enum GridUnitsEnum { Inches, Centimeters, Custom }

    public class CreateFieldEventArgs : EventArgs
    {
        public CreateFieldEventArgs(Section section, RectangleF fieldBounds, Rectangle clientBounds, object info)
        { Section = section; FieldBounds = fieldBounds; ClientBounds = clientBounds; CreateFieldInfo = info; }
        public Section Section { get; private set; }
        /// <summary>Bounds in twips within the section.</summary>
        public RectangleF FieldBounds { get; private set; }
        /// <summary>Bounds in designer client pixels.</summary>
        public Rectangle ClientBounds { get; private set; }
        public object CreateFieldInfo { get; private set; }
    }
    public delegate void CreateFieldEventHandler(object sender, CreateFieldEventArgs e);

    /// <summary>Section under a client point (null when none) and the point in twips within it.</summary>
    public class HitTestInfo
    {
        public Section Section { get; internal set; }
        public double SectionX { get; internal set; }
        public double SectionY { get; internal set; }
        public Field Field { get; internal set; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class GridSettings
    {
        readonly Control _owner;
        internal GridSettings(Control owner) { _owner = owner; }
        GridUnitsEnum _units = GridUnitsEnum.Inches; double _spacing = 180; bool _visible = true, _snap = true;
        Color _major = Color.FromArgb(200, 200, 200), _minor = Color.FromArgb(232, 232, 232);
        public GridUnitsEnum Units { get { return _units; } set { _units = value; _owner.Invalidate(); } }
        /// <summary>Spacing in twips when Units is Custom.</summary>
        public double CustomSpacing { get { return _spacing; } set { _spacing = Math.Max(10, value); _owner.Invalidate(); } }
        public bool Visible { get { return _visible; } set { _visible = value; _owner.Invalidate(); } }
        public bool Snap { get { return _snap; } set { _snap = value; } }
        public Color ColorMajor { get { return _major; } set { _major = value; _owner.Invalidate(); } }
        public Color ColorMinor { get { return _minor; } set { _minor = value; _owner.Invalidate(); } }
        internal double Minor { get { return _units == GridUnitsEnum.Inches ? 180 : _units == GridUnitsEnum.Centimeters ? 1440 / 2.54 / 4 : _spacing; } }
        internal int MajorEvery { get { return _units == GridUnitsEnum.Inches ? 8 : 4; } }
        internal double SnapValue(double v) { return _snap ? Math.Round(v / Minor) * Minor : v; }
    }

    /// <summary>Undo/redo over the report definition.</summary>
    public class UndoStack
    {
        readonly C1ReportDesigner _d;
        readonly List<string> _undo = new List<string>(), _redo = new List<string>();
        internal UndoStack(C1ReportDesigner d) { _d = d; }
        public bool Enabled { get; set; } = true;
        public bool CanUndo { get { return Enabled && _undo.Count > 0; } }
        public bool CanRedo { get { return Enabled && _redo.Count > 0; } }
        internal void Reset() { _undo.Clear(); _redo.Clear(); }

        /// <summary>Remembers the report as it is now, as the state Undo goes back to.</summary>
        public void SaveState()
        {
            if (!Enabled || _d.Report == null) return;
            _undo.Add(_d.Report.ReportDefinition);
            if (_undo.Count > 50) _undo.RemoveAt(0);
            _redo.Clear();
        }
        public void Undo() { Swap(_undo, _redo); }
        public void Redo() { Swap(_redo, _undo); }

        void Swap(List<string> from, List<string> to)
        {
            if (!Enabled || from.Count == 0 || _d.Report == null) return;
            to.Add(_d.Report.ReportDefinition);
            string def = from[from.Count - 1];
            from.RemoveAt(from.Count - 1);
            _d.Report.ReportDefinition = def;
            _d.ReportChanged();
        }
    }

    /// <summary>Cut, copy, paste and delete of the designer's selected fields (kept in the process).</summary>
    public class ClipboardHandler
    {
        readonly C1ReportDesigner _d;
        static string s_clip;
        internal ClipboardHandler(C1ReportDesigner d) { _d = d; }
        public bool CanPaste { get { return s_clip != null; } }

        public void Copy()
        {
            if (_d.SelectedFields.Length > 0) s_clip = C1.C1Report.C1Report.FieldsToXml(_d.SelectedFields);
        }
        public void Cut() { Copy(); Delete(); }

        public void Delete()
        {
            Field[] sel = _d.SelectedFields;
            if (sel.Length == 0 || _d.Report == null) return;
            foreach (Field f in sel) _d.Report.Fields.Remove(f);
            _d.SelectedFields = new Field[0];
        }

        /// <summary>Pastes into the selected section (else each field's own section), with unique names.</summary>
        public void Paste()
        {
            if (s_clip == null || _d.Report == null) return;
            var added = new List<Field>();
            Section target = _d.SelectedSection;
            foreach (Field f in C1.C1Report.C1Report.FieldsFromXml(s_clip))
            {
                if (target != null) f.Section = target.Type;
                string name = string.IsNullOrEmpty(f.Name) ? "Field" : f.Name;
                string baseName = name.TrimEnd("0123456789".ToCharArray());
                for (int i = 1; _d.Report.Fields.Contains(name); i++) name = baseName + i;
                f.Name = name;
                if (_d.Report.Fields.Cast<Field>().Any(o => o.Section == f.Section && o.Left == f.Left && o.Top == f.Top)) { f.Left += 120; f.Top += 120; }
                _d.Report.Fields.Add(f);
                added.Add(f);
            }
            _d.SelectedFields = added.ToArray();
        }
    }

    [ToolboxItem(true)]
    public class C1ReportDesigner : ScrollableControl
    {
        const int BandHeader = 18;
        C1.C1Report.C1Report _report;
        readonly List<Field> _sel = new List<Field>();
        Section _selSection;
        float _zoom = 1;
        // mouse state
        enum Drag { None, Move, Resize, Create }
        Drag _drag;
        Point _down, _cur;
        Section _dragSection;
        Dictionary<Field, RectangleF> _start;
        TextBox _editor;
        Field _editField;

        public C1ReportDesigner()
        {
            DoubleBuffered = true;
            AllowDrop = true;
            AutoScroll = true;
            BackColor = SystemColors.AppWorkspace;
            SetStyle(ControlStyles.Selectable | ControlStyles.ResizeRedraw, true);
            Grid = new GridSettings(this);
            UndoStack = new UndoStack(this);
            ClipboardHandler = new ClipboardHandler(this);
        }

        public event CreateFieldEventHandler CreateField;
        public event EventHandler SelectionChanged;
        /// <summary>The user changed the report on the surface: moved or resized fields, or edited a field's text in place.</summary>
        public event EventHandler ValueChanged;

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public C1.C1Report.C1Report Report
        {
            get { return _report; }
            set
            {
                EndEdit(true);
                _report = value;
                _sel.Clear(); _selSection = null;
                UndoStack.Reset();
                UpdateScroll(); Invalidate();
                OnSelectionChanged();
            }
        }

        [Browsable(false)] public UndoStack UndoStack { get; private set; }
        [Browsable(false)] public ClipboardHandler ClipboardHandler { get; private set; }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)] public GridSettings Grid { get; private set; }
        public Color ColorFieldEdge { get; set; } = Color.DarkGray;
        public bool ShowSubreportContent { get; set; }
        /// <summary>The field to create when the user drags a rectangle; null to select instead.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public object CreateFieldInfo { get; set; }
        /// <summary>The in-place text editor while a field's text is edited, else null.</summary>
        [Browsable(false)] public Control FieldEditor { get { return _editor; } }

        /// <summary>1 is 100%.</summary>
        public float Zoom { get { return _zoom; } set { _zoom = Math.Max(0.1f, Math.Min(8, value)); UpdateScroll(); Invalidate(); } }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Field[] SelectedFields
        {
            get { return _sel.Where(f => _report != null && f.ParentReport == _report).ToArray(); }
            set
            {
                _sel.Clear();
                if (value != null) _sel.AddRange(value.Where(f => f != null));
                if (_sel.Count > 0) _selSection = null;
                Invalidate();
                OnSelectionChanged();
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section SelectedSection
        {
            get { return _selSection; }
            set { _selSection = value; if (value != null) _sel.Clear(); Invalidate(); OnSelectionChanged(); }
        }

        protected virtual void OnSelectionChanged() { SelectionChanged?.Invoke(this, EventArgs.Empty); }
        protected virtual void OnCreateField(CreateFieldEventArgs e) { CreateField?.Invoke(this, e); }

        /// <summary>Called after the definition was replaced (undo/redo): the old field objects are gone.</summary>
        internal void ReportChanged()
        {
            _sel.Clear(); _selSection = null;
            UpdateScroll(); Invalidate();
            OnSelectionChanged();
        }

        public override void Refresh() { UpdateScroll(); base.Refresh(); }

        // ---- geometry ----
        float Zs { get { return _zoom / 15f; } }
        int PageLeft { get { return 10; } }
        int WidthPx { get { return _report == null ? 0 : (int)(_report.Layout.Width * Zs); } }

        /// <summary>Client rectangles of each section's band (the area under its title strip).</summary>
        List<KeyValuePair<Section, Rectangle>> Bands()
        {
            var list = new List<KeyValuePair<Section, Rectangle>>();
            if (_report == null) return list;
            int y = 10 + AutoScrollPosition.Y, x = PageLeft + AutoScrollPosition.X;
            foreach (Section s in _report.Sections)
            {
                y += BandHeader;
                int h = (int)Math.Round(s.Height * Zs);
                list.Add(new KeyValuePair<Section, Rectangle>(s, new Rectangle(x, y, WidthPx, h)));
                y += h;
            }
            return list;
        }

        void UpdateScroll()
        {
            if (_report == null) { AutoScrollMinSize = Size.Empty; return; }
            int h = 20;
            foreach (Section s in _report.Sections) h += BandHeader + (int)(s.Height * Zs);
            AutoScrollMinSize = new Size(WidthPx + 2 * PageLeft, h);
        }

        Rectangle FieldRect(Field f, Rectangle band)
        {
            return new Rectangle(band.X + (int)(f.Left * Zs), band.Y + (int)(f.Top * Zs), Math.Max(1, (int)(f.Width * Zs)), Math.Max(1, (int)(f.Height * Zs)));
        }

        Rectangle BandOf(Section s) { return Bands().FirstOrDefault(b => b.Key == s).Value; }

        public HitTestInfo HitTest(int x, int y)
        {
            var info = new HitTestInfo();
            foreach (var b in Bands())
            {
                Rectangle band = b.Value, title = new Rectangle(band.X, band.Y - BandHeader, band.Width, BandHeader);
                if (title.Contains(x, y)) { info.Section = b.Key; info.SectionX = Math.Max(0, (x - band.X) / Zs); return info; }
                if (x >= band.X && x < band.Right && y >= band.Y && y < band.Bottom)
                {
                    info.Section = b.Key;
                    info.SectionX = (x - band.X) / Zs;
                    info.SectionY = (y - band.Y) / Zs;
                    foreach (Field f in b.Key.Fields.Reverse())
                        if (FieldRect(f, band).Contains(x, y) || (FieldRect(f, band).Height <= 2 && Rectangle.Inflate(FieldRect(f, band), 0, 3).Contains(x, y))) { info.Field = f; break; }
                    return info;
                }
            }
            return info;
        }

        // ---- alignment ----
        public void AlignSelectedFields(AlignOperationEnum op)
        {
            Field[] sel = SelectedFields;
            if (sel.Length == 0) return;
            Field first = sel[0];
            foreach (Field f in sel)
                switch (op)
                {
                    case AlignOperationEnum.Left: f.Left = sel.Min(o => o.Left); break;
                    case AlignOperationEnum.Top: f.Top = sel.Min(o => o.Top); break;
                    case AlignOperationEnum.Right: f.Left = sel.Max(o => o.Left + o.Width) - f.Width; break;
                    case AlignOperationEnum.Bottom: f.Top = sel.Max(o => o.Top + o.Height) - f.Height; break;
                    case AlignOperationEnum.AlignSameLeft: f.Left = sel.Length == 1 ? Math.Max(0, Grid.SnapValue(f.Left)) : first.Left; break;
                    case AlignOperationEnum.AlignSameTop: f.Top = sel.Length == 1 ? Math.Max(0, Grid.SnapValue(f.Top)) : first.Top; break;
                }
            Invalidate();
        }

        // ---- painting ----
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            if (_report == null) return;
            using (var titleFont = new Font(Font.FontFamily, 8f))
            using (var edge = new Pen(ColorFieldEdge) { DashStyle = DashStyle.Dot })
                foreach (var b in Bands())
                {
                    Section s = b.Key; Rectangle band = b.Value;
                    var title = new Rectangle(band.X, band.Y - BandHeader, band.Width, BandHeader);
                    g.FillRectangle(s == _selSection ? SystemBrushes.Highlight : SystemBrushes.ControlLight, title);
                    g.DrawRectangle(SystemPens.ControlDark, title);
                    g.DrawString(s.Name + (s.Visible ? "" : " (hidden)"), titleFont, s == _selSection ? SystemBrushes.HighlightText : SystemBrushes.ControlText, title.X + 4, title.Y + 3);
                    if (band.Height <= 0) continue;
                    using (var back = new SolidBrush(s.BackColor.A == 0 ? Color.White : s.BackColor)) g.FillRectangle(back, band);
                    if (Grid.Visible) DrawGrid(g, band);
                    GraphicsState st = g.Save();
                    g.SetClip(band);
                    foreach (Field f in s.Fields)
                    {
                        Rectangle r = FieldRect(f, band);
                        string text = f.Subreport != null ? "[Subreport: " + f.Subreport.ReportName + "]" : f.RTF ? FieldPainter.StripRtf(f.Text) : f.Text;
                        FieldPainter.Draw(g, new PageItem { F = f, Text = text, R = new RectangleF((float)f.Left, (float)f.Top, (float)f.Width, (float)f.Height) }, Zs, band.Location);
                        if (!f.Visible) using (var hb = new HatchBrush(HatchStyle.Percent10, Color.Gray, Color.Transparent)) g.FillRectangle(hb, r);
                        g.DrawRectangle(edge, r.X, r.Y, r.Width - 1, r.Height - 1);
                    }
                    g.Restore(st);
                    g.DrawRectangle(SystemPens.ControlDark, band);
                }
            foreach (Field f in SelectedFields)
            {
                Rectangle r = FieldRect(f, BandOf(f.ParentReport.Sections[f.Section]));
                using (var p = new Pen(SystemColors.Highlight, 1) { DashStyle = DashStyle.Dash }) g.DrawRectangle(p, r);
                g.FillRectangle(SystemBrushes.Highlight, r.Right - 3, r.Bottom - 3, 6, 6);
            }
            if (_drag == Drag.Create)
                using (var p = new Pen(Color.Black) { DashStyle = DashStyle.Dash }) g.DrawRectangle(p, Norm(_down, _cur));
        }

        void DrawGrid(Graphics g, Rectangle band)
        {
            double minor = Grid.Minor;
            if (minor * Zs < 4) return;
            using (var pMinor = new Pen(Grid.ColorMinor))
            using (var pMajor = new Pen(Grid.ColorMajor))
            {
                int i = 0;
                for (double x = 0; x * Zs < band.Width; x += minor, i++)
                    g.DrawLine(i % Grid.MajorEvery == 0 ? pMajor : pMinor, band.X + (float)(x * Zs), band.Y, band.X + (float)(x * Zs), band.Bottom);
                i = 0;
                for (double y = 0; y * Zs < band.Height; y += minor, i++)
                    g.DrawLine(i % Grid.MajorEvery == 0 ? pMajor : pMinor, band.X, band.Y + (float)(y * Zs), band.Right, band.Y + (float)(y * Zs));
            }
        }

        static Rectangle Norm(Point a, Point b)
        {
            return Rectangle.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y));
        }

        // ---- mouse ----
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            EndEdit(true);
            if (_report == null || e.Button != MouseButtons.Left) return;
            _down = _cur = e.Location;
            HitTestInfo hit = HitTest(e.X, e.Y);
            _dragSection = hit.Section;
            if (CreateFieldInfo != null)
            {
                if (hit.Section != null) { _drag = Drag.Create; Capture = true; }
                return;
            }
            Field[] sel = SelectedFields;
            if (sel.Length == 1 && hit.Section != null)
            {
                Rectangle r = FieldRect(sel[0], BandOf(_report.Sections[sel[0].Section]));
                if (new Rectangle(r.Right - 4, r.Bottom - 4, 8, 8).Contains(e.Location)) { BeginDrag(Drag.Resize); return; }
            }
            if (hit.Field != null)
            {
                bool ctrl = (ModifierKeys & Keys.Control) != 0;
                if (ctrl) { if (_sel.Contains(hit.Field)) _sel.Remove(hit.Field); else _sel.Add(hit.Field); }
                else if (!_sel.Contains(hit.Field)) { _sel.Clear(); _sel.Add(hit.Field); }
                _selSection = null;
                Invalidate();
                OnSelectionChanged();
                if (!ctrl) BeginDrag(Drag.Move);
            }
            else
            {
                _sel.Clear();
                _selSection = hit.Section;
                Invalidate();
                OnSelectionChanged();
            }
        }

        void BeginDrag(Drag d)
        {
            _drag = d;
            _start = SelectedFields.ToDictionary(f => f, f => f.Bounds);
            Capture = true;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_drag == Drag.None)
            {
                Cursor = CreateFieldInfo != null ? Cursors.Cross : Cursors.Default;
                return;
            }
            _cur = e.Location;
            double dx = (_cur.X - _down.X) / Zs, dy = (_cur.Y - _down.Y) / Zs;
            if (_drag == Drag.Move && _start.Count > 0 && (Math.Abs(_cur.X - _down.X) > 2 || Math.Abs(_cur.Y - _down.Y) > 2))
                foreach (var kv in _start)
                {
                    kv.Key.Left = Math.Max(0, Grid.SnapValue(kv.Value.Left + dx));
                    kv.Key.Top = Math.Max(0, Grid.SnapValue(kv.Value.Top + dy));
                }
            else if (_drag == Drag.Resize)
                foreach (var kv in _start)
                {
                    kv.Key.Width = Math.Max(0, Grid.SnapValue(kv.Value.Right + dx) - kv.Value.Left);
                    kv.Key.Height = Math.Max(0, Grid.SnapValue(kv.Value.Bottom + dy) - kv.Value.Top);
                }
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            Drag d = _drag;
            _drag = Drag.None;
            Capture = false;
            if (d == Drag.Create && _dragSection != null && CreateFieldInfo != null)
            {
                Rectangle band = BandOf(_dragSection);
                Rectangle r = Norm(_down, _cur);
                if (r.Width < 4 && r.Height < 4) r = new Rectangle(_down.X, _down.Y, (int)(1440 * Zs), (int)(300 * Zs));
                r.Intersect(new Rectangle(band.X, band.Y - BandHeader, band.Width, band.Height + BandHeader));
                r.Y = Math.Max(r.Y, band.Y);
                var twips = new RectangleF((float)Grid.SnapValue((r.X - band.X) / Zs), (float)Grid.SnapValue((r.Y - band.Y) / Zs), (float)(r.Width / Zs), (float)(r.Height / Zs));
                Invalidate();
                OnCreateField(new CreateFieldEventArgs(_dragSection, twips, r, CreateFieldInfo));
            }
            else if (d != Drag.None) Invalidate();
            if ((d == Drag.Move || d == Drag.Resize) && _start.Any(kv => kv.Key.Bounds != kv.Value)) ValueChanged?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            HitTestInfo hit = HitTest(e.X, e.Y);
            Field f = hit.Field;
            if (f == null || f.Calculated || f.Subreport != null || f.Picture != null || CreateFieldInfo != null) return;
            Rectangle r = FieldRect(f, BandOf(hit.Section));
            _editField = f;
            _editor = new TextBox { Multiline = true, Text = f.Text ?? "", Bounds = new Rectangle(r.X, r.Y, Math.Max(60, r.Width), Math.Max(20, r.Height)) };
            _editor.KeyDown += (s, k) =>
            {
                if (k.KeyCode == Keys.Escape) EndEdit(false);
                else if (k.KeyCode == Keys.Enter && !k.Shift) { k.SuppressKeyPress = true; EndEdit(true); }
            };
            _editor.Leave += (s, a) => EndEdit(true);
            Controls.Add(_editor);
            _editor.Focus();
            _editor.SelectAll();
        }

        void EndEdit(bool commit)
        {
            TextBox ed = _editor;
            if (ed == null) return;
            _editor = null;
            if (commit && _editField != null && ed.Text != (_editField.Text ?? ""))
            {
                UndoStack.SaveState();
                _editField.Text = ed.Text;
                OnSelectionChanged();
                ValueChanged?.Invoke(this, EventArgs.Empty);
            }
            Controls.Remove(ed);
            ed.Dispose();
            _editField = null;
            Invalidate();
        }

        protected override void OnScroll(ScrollEventArgs se) { base.OnScroll(se); Invalidate(); }
        protected override void OnMouseWheel(MouseEventArgs e) { base.OnMouseWheel(e); Invalidate(); }

        // ---- drag and drop: accept what is dragged here so the form's DragDrop handler runs ----
        protected override void OnDragEnter(DragEventArgs e) { Accept(e); base.OnDragEnter(e); }
        protected override void OnDragOver(DragEventArgs e) { Accept(e); base.OnDragOver(e); }
        static void Accept(DragEventArgs e)
        {
            e.Effect = (e.AllowedEffect & DragDropEffects.Move) != 0 ? DragDropEffects.Move
                : (e.AllowedEffect & DragDropEffects.Copy) != 0 ? DragDropEffects.Copy : DragDropEffects.None;
        }
    }
}
