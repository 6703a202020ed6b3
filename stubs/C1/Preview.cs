// Stands in for the C1 controls (C1.Win.C1Preview): a preview pane that shows a rendered C1Report's pages with
// scrolling and zoom, keeps a view history, selects text and prints through PrintDocument; and a plain text
// search panel.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using C1.C1Report;

namespace C1.Win.C1Preview
{
    public enum MouseModeEnum { Pan, TextSelection }

    /// <summary>One remembered view: a page and a zoom.</summary>
    public class ViewHistoryItem
    {
        internal ViewHistoryItem(int page, float zoom) { PageIndex = page; Zoom = zoom; }
        public int PageIndex { get; private set; }
        public float Zoom { get; private set; }
        public string Caption { get { return string.Format("Page {0} ({1:0}%)", PageIndex + 1, Zoom * 100); } }
        public override string ToString() { return Caption; }
    }

    public class ViewHistory
    {
        internal readonly List<ViewHistoryItem> Items = new List<ViewHistoryItem>();
        public int Count { get { return Items.Count; } }
        public ViewHistoryItem this[int index] { get { return Items[index]; } }
    }

    [ToolboxItem(true)]
    public class C1PreviewPane : ScrollableControl
    {
        const int Gap = 12;
        object _doc;
        float _zoom = 1;
        int _history = -1;
        bool _navigating;
        Point _down, _downScroll;
        Rectangle _selRect;
        bool _dragging;

        public C1PreviewPane()
        {
            DoubleBuffered = true;
            AutoScroll = true;
            BackColor = SystemColors.AppWorkspace;
            SetStyle(ControlStyles.Selectable | ControlStyles.ResizeRedraw, true);
            ViewHistory = new ViewHistory();
        }

        /// <summary>A C1Report; it is rendered here when it has no pages yet (errors, such as DataAccessException,
        /// come out of this setter).</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public object Document
        {
            get { return _doc; }
            set
            {
                _doc = value;
                ViewHistory.Items.Clear(); _history = -1;
                _selRect = Rectangle.Empty; SelectedText = null;
                if (Report != null && Report.PageImages.Count == 0 && !Report.IsBusy) Report.Render();
                AutoScrollPosition = Point.Empty;
                UpdateScroll();
                Record();
                Invalidate();
                DocumentChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Only a C1Report is shown. Any other Document, such as a C1PrintDocument (which the C1
        /// pane displays), leaves this pane with no pages.
        /// </summary>
        C1.C1Report.C1Report Report { get { return _doc as C1.C1Report.C1Report; } }

        public event EventHandler DocumentChanged;
        public event EventHandler ZoomChanged;
        public event EventHandler StartPageIdxChanged;

        public int PageCount { get { return Report == null ? 0 : Report.PageImages.Count; } }

        /// <summary>1 is 100%.</summary>
        public float Zoom
        {
            get { return _zoom; }
            set
            {
                value = Math.Max(0.05f, Math.Min(10, value));
                if (value == _zoom) return;
                int page = StartPageIdx;
                _zoom = value;
                UpdateScroll();
                ScrollToPage(page);
                Record();
                ZoomChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public MouseModeEnum MouseMode { get; set; } = MouseModeEnum.Pan;

        /// <summary>The text of the last text selection (also put on the clipboard).</summary>
        [Browsable(false)] public string SelectedText { get; private set; }

        [Browsable(false)] public ViewHistory ViewHistory { get; private set; }
        [Browsable(false)] public int CurrentHistoryEntryIndex { get { return _history; } }

        float Zs { get { return _zoom * 96f / 1440f; } }
        Size PagePx { get { SizeF s = Report?.PageSizeTwips ?? new SizeF(12240, 15840); return new Size((int)(s.Width * Zs), (int)(s.Height * Zs)); } }

        Rectangle PageRect(int i)
        {
            Size p = PagePx;
            int x = Math.Max(Gap, (ClientSize.Width - p.Width) / 2);
            return new Rectangle(x + AutoScrollPosition.X, Gap + i * (p.Height + Gap) + AutoScrollPosition.Y, p.Width, p.Height);
        }

        void UpdateScroll()
        {
            Size p = PagePx;
            AutoScrollMinSize = PageCount == 0 ? Size.Empty : new Size(p.Width + 2 * Gap, PageCount * (p.Height + Gap) + Gap);
        }

        /// <summary>The (zero-based) page at the top of the view; setting it scrolls there.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int StartPageIdx
        {
            get
            {
                if (PageCount == 0) return 0;
                int y = -AutoScrollPosition.Y + ClientSize.Height / 3;
                return Math.Max(0, Math.Min(PageCount - 1, (y - Gap) / (PagePx.Height + Gap)));
            }
            set
            {
                if (PageCount == 0) return;
                ScrollToPage(Math.Max(0, Math.Min(PageCount - 1, value)));
                Record();
            }
        }

        void ScrollToPage(int i)
        {
            AutoScrollPosition = new Point(-AutoScrollPosition.X, i * (PagePx.Height + Gap));
            Invalidate();
            StartPageIdxChanged?.Invoke(this, EventArgs.Empty);
        }

        void Record()
        {
            if (_navigating || PageCount == 0) return;
            var item = new ViewHistoryItem(StartPageIdx, _zoom);
            if (_history >= 0 && ViewHistory[_history].PageIndex == item.PageIndex && ViewHistory[_history].Zoom == item.Zoom) return;
            ViewHistory.Items.RemoveRange(_history + 1, ViewHistory.Items.Count - _history - 1);
            ViewHistory.Items.Add(item);
            _history = ViewHistory.Items.Count - 1;
        }

        public void HistoryPrevious() { GoToHistoryEntry(_history - 1); }
        public void HistoryNext() { GoToHistoryEntry(_history + 1); }

        /// <summary>Shows the view of that history entry.</summary>
        public void GoToHistoryEntry(int index)
        {
            if (index < 0 || index >= ViewHistory.Count) return;
            _navigating = true;
            try
            {
                _history = index;
                Zoom = ViewHistory[index].Zoom;
                ScrollToPage(ViewHistory[index].PageIndex);
            }
            finally { _navigating = false; }
        }

        /// <summary>Prints every page on the default printer (no dialog).</summary>
        public void Print()
        {
            var r = Report;
            if (r == null) return;
            if (r.PageImages.Count == 0) r.Render();
            int page = 0;
            using (var pd = new PrintDocument())
            {
                pd.DocumentName = string.IsNullOrEmpty(r.ReportName) ? "Report" : r.ReportName;
                pd.PrintController = new StandardPrintController();
                pd.DefaultPageSettings.Landscape = r.Layout.Orientation == OrientationEnum.Landscape;
                pd.DefaultPageSettings.Margins = new Margins(0, 0, 0, 0);
                SizeF ps = r.Layout.PageSize;
                if (r.Layout.Orientation == OrientationEnum.Landscape) ps = new SizeF(ps.Height, ps.Width);
                pd.DefaultPageSettings.PaperSize = new PaperSize(r.Layout.PaperSize.ToString(), (int)(ps.Width / 14.4f), (int)(ps.Height / 14.4f));
                pd.PrintPage += (s, e) =>
                {
                    // Mono's printer graphics clips in the wrong units when drawing in pixels, so each
                    // page goes to the printer as an image at the printer's resolution
                    using (Bitmap img = r.GetPageImage(page, e.Graphics.DpiX))
                        e.Graphics.DrawImage(img, 0, 0, e.PageBounds.Width, e.PageBounds.Height);
                    e.HasMorePages = ++page < r.PageImages.Count;
                };
                pd.Print();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var r = Report;
            if (r == null) return;
            for (int i = 0; i < r.PageImages.Count; i++)
            {
                Rectangle pr = PageRect(i);
                if (!pr.IntersectsWith(e.ClipRectangle)) continue;
                e.Graphics.FillRectangle(Brushes.Gray, pr.X + 3, pr.Y + 3, pr.Width, pr.Height);
                e.Graphics.FillRectangle(Brushes.White, pr);
                r.DrawPage(e.Graphics, i, Zs, pr.Location);
                e.Graphics.DrawRectangle(Pens.Black, pr);
            }
            if (_selRect.Width > 0)
                using (var b = new SolidBrush(Color.FromArgb(60, SystemColors.Highlight))) e.Graphics.FillRectangle(b, _selRect);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            if (e.Button != MouseButtons.Left) return;
            _down = e.Location; _downScroll = new Point(-AutoScrollPosition.X, -AutoScrollPosition.Y);
            _dragging = true;
            _selRect = Rectangle.Empty;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            Cursor = MouseMode == MouseModeEnum.Pan ? Cursors.Hand : Cursors.IBeam;
            if (!_dragging) return;
            if (MouseMode == MouseModeEnum.Pan)
                AutoScrollPosition = new Point(_downScroll.X - (e.X - _down.X), _downScroll.Y - (e.Y - _down.Y));
            else
                _selRect = Rectangle.FromLTRB(Math.Min(_down.X, e.X), Math.Min(_down.Y, e.Y), Math.Max(_down.X, e.X), Math.Max(_down.Y, e.Y));
            Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (!_dragging) return;
            _dragging = false;
            if (MouseMode == MouseModeEnum.Pan) { Record(); return; }
            var r = Report;
            if (r == null || _selRect.Width < 2) return;
            var texts = new List<string>();
            for (int i = 0; i < r.PageImages.Count; i++)
            {
                Rectangle pr = PageRect(i);
                foreach (PageItem it in r.PageItems(i))
                {
                    var ir = new RectangleF(pr.X + it.R.X * Zs, pr.Y + it.R.Y * Zs, it.R.Width * Zs, it.R.Height * Zs);
                    if (it.F != null && !string.IsNullOrEmpty(it.Text) && ir.IntersectsWith(_selRect)) texts.Add(it.Text);
                }
            }
            SelectedText = string.Join(Environment.NewLine, texts);
            if (SelectedText.Length > 0) try { Clipboard.SetText(SelectedText); } catch { }
        }

        protected override void OnScroll(ScrollEventArgs se) { base.OnScroll(se); Invalidate(); StartPageIdxChanged?.Invoke(this, EventArgs.Empty); }
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            if ((ModifierKeys & Keys.Control) != 0) Zoom *= e.Delta > 0 ? 1.1f : 1 / 1.1f;
            else base.OnMouseWheel(e);
            Invalidate();
        }

        /// <summary>Finds text on the pages: (page index, text) of each item that contains it.</summary>
        public List<KeyValuePair<int, string>> FindText(string text)
        {
            var hits = new List<KeyValuePair<int, string>>();
            var r = Report;
            if (r == null || string.IsNullOrEmpty(text)) return hits;
            for (int i = 0; i < r.PageImages.Count; i++)
                foreach (PageItem it in r.PageItems(i))
                    if (it.F != null && it.Text != null && it.Text.IndexOf(text, StringComparison.CurrentCultureIgnoreCase) >= 0)
                        hits.Add(new KeyValuePair<int, string>(i, it.Text));
            return hits;
        }
    }

    /// <summary>A plain search panel for a preview pane. Controls[0] is its top bar: [0] label, [1] the hide button
    /// (named "m_btnHide"), [2] the search text box, [3] the Find button; Controls[1] lists the hits, a click goes there.</summary>
    [ToolboxItem(true)]
    public class C1PreviewTextSearchPanel : UserControl
    {
        readonly Panel _top = new Panel();
        readonly Label _label = new Label { Text = "Find:", TextAlign = ContentAlignment.MiddleLeft };
        readonly Button _hide = new Button { Name = "m_btnHide", Text = "x" }, _find = new Button { Text = "Find" };
        readonly TextBox _text = new TextBox();
        readonly ListBox _hits = new ListBox { IntegralHeight = false };

        public C1PreviewTextSearchPanel()
        {
            _top.Controls.AddRange(new Control[] { _label, _hide, _text, _find });
            Controls.Add(_top);
            Controls.Add(_hits);
            _hide.Click += (s, e) => Visible = false;
            _find.Click += (s, e) => Find();
            _text.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) { e.SuppressKeyPress = true; Find(); } };
            _hits.Click += (s, e) =>
            {
                if (_hits.SelectedItem is Hit h && PreviewPane != null) PreviewPane.StartPageIdx = h.Page;
            };
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            int w = ClientSize.Width;
            _top.SetBounds(0, 0, w, 26);
            _label.SetBounds(2, 2, 36, 22);
            _hide.SetBounds(w - 26, 2, 24, 22);
            _find.SetBounds(w - 74, 2, 46, 22);
            _text.SetBounds(40, 3, Math.Max(20, w - 118), 20);
            _hits.SetBounds(0, 28, w, Math.Max(0, ClientSize.Height - 28));
        }

        /// <summary>The pane searched.</summary>
        public C1PreviewPane PreviewPane { get; set; }

        class Hit
        {
            public int Page; public string Text;
            public override string ToString() { return "Page " + (Page + 1) + ": " + Text; }
        }

        void Find()
        {
            _hits.Items.Clear();
            if (PreviewPane == null) return;
            foreach (var kv in PreviewPane.FindText(_text.Text)) _hits.Items.Add(new Hit { Page = kv.Key, Text = kv.Value });
            if (_hits.Items.Count == 0) _hits.Items.Add("No matches.");
        }
    }
}

namespace C1.Win.C1Preview.RenderEngine
{
    /// <summary>Nothing of this namespace is used; it only lets the program's using directive compile.</summary>
    internal static class NamespaceAnchor { }
}
