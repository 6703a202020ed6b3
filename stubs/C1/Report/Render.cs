// Stands in for the C1 controls (C1.C1Report rendering): lays a report out on pages from its data and draws them.
// Header once, PageHeader/PageFooter on every page, Detail once per record (in columns), Footer at the end.
// A calculated field shows the value of its expression (Script.cs); the report's scripts run as it is laid out:
// OnOpen first, a section's OnFormat before it is laid out and OnPrint as it goes on the page. A subreport field
// shows its report, laid out inside the field over its own records.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace C1.C1Report
{
    /// <summary>One drawn thing on a rendered page; R (and Clip, where it is drawn only inside a subreport's box) is
    /// in twips from the page's top left corner.</summary>
    internal class PageItem
    {
        public Field F; public RectangleF R, Clip; public string Text; public Color Back;
    }

    /// <summary>The rendered pages as images (96 dpi), drawn when asked for.</summary>
    public class PageImageCollection : IEnumerable<Image>
    {
        readonly C1Report _r;
        internal PageImageCollection(C1Report r) { _r = r; }
        public int Count { get { return _r._pages.Count; } }
        /// <summary>
        /// Each read draws a new 96 dpi Bitmap from the laid-out items in this stub, where C1Report
        /// keeps the rendered pages as Metafile images.
        /// </summary>
        public Image this[int index] { get { return _r.GetPageImage(index, 96); } }
        public IEnumerator<Image> GetEnumerator() { for (int i = 0; i < Count; i++) yield return this[i]; }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public partial class C1Report
    {
        internal List<List<PageItem>> _pages = new List<List<PageItem>>();
        PageImageCollection _pageImages;
        const string PageToken = "\u0001P\u0001", PagesToken = "\u0001N\u0001";

        /// <summary>One image per rendered page.</summary>
        public PageImageCollection PageImages { get { return _pageImages ?? (_pageImages = new PageImageCollection(this)); } }

        internal void ClearPages() { _pages.Clear(); }

        internal SizeF PageSizeTwips { get { return Layout.PageSize; } }

        /// <summary>Renders the report into pages. A data source that can't be read throws DataAccessException.</summary>
        public void Render()
        {
            if (IsBusy) return;
            IsBusy = true;
            Cancel = false;
            _pages.Clear();
            try
            {
                DataTable data = DataSource.GetData(false) ?? new DataTable();
                new Renderer(this, data).Run();
            }
            finally { IsBusy = false; }
        }

        /// <summary>Lays the report out as a subreport of that width over its own records: the items, from the
        /// box's top left, and their height.</summary>
        internal List<PageItem> RenderBox(float width, out float height)
        {
            height = 0;
            if (IsBusy) return new List<PageItem>();  // a report inside itself
            IsBusy = true;
            try
            {
                _pages.Clear();
                height = new Renderer(this, DataSource.GetData(false) ?? new DataTable(), width).Run();
                return _pages[0];
            }
            finally { IsBusy = false; }
        }

        internal Bitmap GetPageImage(int index, float dpi)
        {
            SizeF ps = PageSizeTwips;
            var bmp = new Bitmap(Math.Max(1, (int)(ps.Width * dpi / 1440)), Math.Max(1, (int)(ps.Height * dpi / 1440)));
            bmp.SetResolution(dpi, dpi);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                DrawPage(g, index, dpi / 1440f, PointF.Empty);
            }
            return bmp;
        }

        /// <summary>Draws a page with `scale` device units per twip at `origin`.</summary>
        internal void DrawPage(Graphics g, int index, float scale, PointF origin)
        {
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            Image bg = FieldPainter.GetImage(Layout.Picture);
            if (bg != null)
            {
                SizeF ps = PageSizeTwips;
                var area = new RectangleF(origin.X + (float)Layout.MarginLeft * scale, origin.Y + (float)Layout.MarginTop * scale,
                    (float)Layout.Width * scale, (ps.Height - (float)(Layout.MarginTop + Layout.MarginBottom)) * scale);
                FieldPainter.DrawImage(g, bg, area, Layout.PictureAlign, Layout.PictureScale, scale);
            }
            foreach (PageItem it in _pages[index])
            {
                GraphicsState st = g.Save();
                if (!it.Clip.IsEmpty) g.IntersectClip(new RectangleF(origin.X + it.Clip.X * scale, origin.Y + it.Clip.Y * scale, it.Clip.Width * scale, it.Clip.Height * scale));
                FieldPainter.Draw(g, it, scale, origin);
                g.Restore(st);
            }
        }

        /// <summary>The page's texts as lines, roughly where they stand (one character per 1/12 inch).</summary>
        internal List<string> GetPageText(int index)
        {
            var items = _pages[index].FindAll(i => i.F != null && !string.IsNullOrEmpty(i.Text));
            items.Sort((a, b) => a.R.Top != b.R.Top ? a.R.Top.CompareTo(b.R.Top) : a.R.Left.CompareTo(b.R.Left));
            var lines = new List<string>();
            float lineTop = float.MinValue;
            var sb = new System.Text.StringBuilder();
            foreach (PageItem it in items)
            {
                if (it.R.Top > lineTop + 120)
                {
                    if (lineTop != float.MinValue) lines.Add(sb.ToString().TrimEnd());
                    sb.Clear(); lineTop = it.R.Top;
                }
                int col = (int)((it.R.Left - (float)Layout.MarginLeft) / 120);
                if (sb.Length < col) sb.Append(' ', col - sb.Length);
                else if (sb.Length > 0) sb.Append(' ');
                sb.Append(it.Text.Replace("\r\n", " ").Replace('\n', ' '));
            }
            if (lineTop != float.MinValue) lines.Add(sb.ToString().TrimEnd());
            return lines;
        }

        internal IEnumerable<PageItem> PageItems(int index) { return _pages[index]; }

        partial class Renderer
        {
            readonly C1Report _r;
            readonly DataTable _data;
            List<PageItem> _page;
            float _y, _left, _top, _bottom, _width, _detailTop;
            readonly Section _ph, _pf;

            /// <summary>With a width, lays the report out as a subreport: one page of that width, no page header or footer.</summary>
            public Renderer(C1Report r, DataTable data, float width = 0)
            {
                _r = r; _data = data;
                SizeF ps = r.PageSizeTwips;
                _left = (float)r.Layout.MarginLeft; _top = (float)r.Layout.MarginTop;
                _bottom = ps.Height - (float)r.Layout.MarginBottom; _width = (float)r.Layout.Width;
                if (_bottom - _top < 720) _bottom = _top + 720;
                _ph = r.Sections.PageHeader; _pf = r.Sections.PageFooter;
                _fields = r._fields.ConvertAll(f => (Field)f.Clone());
                if (width > 0) { _left = _top = 0; _width = width; _bottom = float.MaxValue; _ph = _pf = new Section(r, SectionTypeEnum.PageFooter); }
            }

            float FooterSpace { get { return _pf.Visible ? (float)_pf.Height : 0; } }

            void NewPage()
            {
                _page = new List<PageItem>();
                _r._pages.Add(_page);
                _y = _top;
                Section hdr = _r.Sections.Header;
                if (_r._pages.Count == 1 && hdr.Visible)
                {
                    _y += Place(hdr, _left, _y, _width, Row(0));
                    if (BreaksAfter(hdr)) { EndPage(); NewPage(); return; }
                }
                if (_ph.Visible) _y += Place(_ph, _left, _y, _width, Row(0));
                _detailTop = _y;
            }

            void EndPage()
            {
                if (_pf.Visible) Place(_pf, _left, _bottom - (float)_pf.Height, _width, Row(_data.Rows.Count - 1));
            }

            DataRow Row(int i) { return i >= 0 && i < _data.Rows.Count ? _data.Rows[i] : null; }

            bool BreaksAfter(Section s)
            {
                if (s.ForcePageBreak == ForcePageBreakEnum.After) return true;
                foreach (Field f in s.Fields)
                    if (f.Visible && f.ForcePageBreak == ForcePageBreakEnum.After) return true;
                return false;
            }

            /// <summary>Lays the report out; returns where the last page's content ends.</summary>
            public float Run()
            {
                // Only the report header and footer, the page header and footer and the detail
                // section are laid out here; C1Report also places group header and footer sections
                // around each group of records, which this stub never does.
                Section det = _r.Sections.Detail, ftr = _r.Sections.Footer;
                Exec(_r.OnOpen, Row(0));
                NewPage();
                int cols = Math.Max(1, _r.Layout.Columns), col = 0, onPage = 0;
                float colW = _width / cols, rowH = 0;
                bool across = _r.Layout.ColumnLayout == ColumnLayoutEnum.Across;
                int count = det.Visible ? _data.Rows.Count : 0;
                for (int i = 0; i < count && !_r.Cancel; i++)
                {
                    if (_r.DoEvents && i % 10 == 0) Application.DoEvents();
                    if (_r.Cancel) break;
                    DataRow row = _data.Rows[i];
                    float h = Measure(det, row, colW);
                    if (across)
                    {
                        if (col == 0 && _y + h > _bottom - FooterSpace && onPage > 0) { EndPage(); NewPage(); onPage = 0; }
                        Place(det, _left + col * colW, _y, colW, row);
                        rowH = Math.Max(rowH, h);
                        if (++col >= cols) { col = 0; _y += rowH; rowH = 0; }
                    }
                    else
                    {
                        if (_y + h > _bottom - FooterSpace && onPage > 0)
                        {
                            if (++col >= cols) { EndPage(); NewPage(); col = 0; onPage = 0; }
                            _y = _detailTop;
                        }
                        Place(det, _left + col * colW, _y, colW, row);
                        _y += h;
                    }
                    onPage++;
                    bool last = i == count - 1;
                    if (!last && (BreaksAfter(det) || (_r.RecordsPerPage > 0 && onPage >= _r.RecordsPerPage)))
                    {
                        EndPage(); NewPage(); col = 0; rowH = 0; onPage = 0;
                    }
                    if (_r.MaxPages > 0 && _r._pages.Count > _r.MaxPages) { _r._pages.RemoveAt(_r._pages.Count - 1); _page = _r._pages[_r._pages.Count - 1]; break; }
                }
                if (col > 0 && across) _y += rowH;
                if (ftr.Visible && !_r.Cancel && (_r.MaxPages <= 0 || _r._pages.Count <= _r.MaxPages))
                {
                    DataRow lastRow = Row(_data.Rows.Count - 1);
                    float h = Measure(ftr, lastRow, _width);
                    if (_y + h > _bottom - FooterSpace) { EndPage(); NewPage(); }
                    _y += Place(ftr, _left, _y, _width, lastRow);
                }
                EndPage();
                int n = _r._pages.Count;
                for (int p = 0; p < n; p++)
                    foreach (PageItem it in _r._pages[p])
                        if (it.Text != null && it.Text.IndexOf('\u0001') >= 0)
                            it.Text = it.Text.Replace(PageToken, (p + 1).ToString()).Replace(PagesToken, n.ToString());
                return _y;
            }

            float Measure(Section s, DataRow row, float width) { return Layout(s, 0, 0, width, row, null); }
            float Place(Section s, float x, float y, float width, DataRow row) { return Layout(s, x, y, width, row, _page); }

            /// <summary>Lays out a section at (x, y); returns its height after growing fields.</summary>
            float Layout(Section s, float x, float y, float width, DataRow row, List<PageItem> page)
            {
                var key = Tuple.Create(s, row);
                if (page != null && key.Equals(_formatted)) _formatted = null;  // measured just before: OnFormat has run
                else { Exec(s.OnFormat, row); if (page == null) _formatted = key; }
                if (page != null) Exec(s.OnPrint, row);
                var fields = _fields.FindAll(f => f.Section == s.Type && f.Visible);
                var texts = new Dictionary<Field, string>();
                var grow = new Dictionary<Field, float>();
                var subs = new Dictionary<Field, List<PageItem>>();
                foreach (Field f in fields)
                {
                    string t = f.Subreport != null ? "" : Evaluate(f, row);
                    texts[f] = t;
                    if (f.Subreport != null)
                    {
                        subs[f] = f.Subreport.RenderBox((float)f.Width, out float need);
                        if (f.CanGrow && need > f.Height) grow[f] = need - (float)f.Height;
                    }
                    else if (f.CanGrow && !string.IsNullOrEmpty(t) && f.CheckBox == CheckBoxEnum.None)
                    {
                        float need = FieldPainter.MeasureTextHeight(f, t);
                        if (need > f.Height) grow[f] = need - (float)f.Height;
                    }
                }
                float height = (float)s.Height;
                var rects = new Dictionary<Field, RectangleF>();
                foreach (Field f in fields)
                {
                    float shift = 0;
                    foreach (var kv in grow)
                        if (kv.Key != f && kv.Key.Top + kv.Key.Height <= f.Top + 1) shift = Math.Max(shift, kv.Value);
                    grow.TryGetValue(f, out float g);
                    var r = new RectangleF(x + (float)f.Left, y + (float)f.Top + shift, (float)f.Width, (float)f.Height + g);
                    rects[f] = r;
                    if (s.CanGrow) height = Math.Max(height, r.Bottom - y);
                }
                if (page != null)
                {
                    if (s.BackColor.A > 0 && s.BackColor.ToArgb() != Color.White.ToArgb())
                        page.Add(new PageItem { R = new RectangleF(x, y, width, height), Back = s.BackColor });
                    foreach (Field f in fields)
                    {
                        page.Add(new PageItem { F = (Field)f.Clone(), R = rects[f], Text = texts[f] });
                        RectangleF box = rects[f];
                        if (subs.TryGetValue(f, out List<PageItem> items))
                            foreach (PageItem it in items.FindAll(i => i.R.Top < box.Height && i.R.Left < box.Width))
                            {
                                it.R.Offset(box.Location);
                                it.Clip = box;
                                page.Add(it);
                            }
                    }
                }
                return height;
            }

            string Evaluate(Field f, DataRow row)
            {
                string text = f.Text ?? "";
                // RTF text is cut down to plain text here, so its fonts and colours are lost,
                // unlike C1Report, which draws an RTF field with its formatting.
                if (f.RTF) text = FieldPainter.StripRtf(text);
                if (!f.Calculated) return text;
                try { return FormatValue(Compile(text.Trim())(row), f.Format); }
                catch (Exception) { return text; }  // an expression it can't read shows as written
            }

            string Column(string name)
            {
                name = name.Trim();
                foreach (string n in new[] { name, "[" + name.Trim('[', ']') + "]", name.Trim('[', ']') })
                    if (_data.Columns.Contains(n)) return _data.Columns[n].ColumnName;
                return null;
            }
        }

        internal static string FormatValue(object v, string format)
        {
            if (v == null || v is DBNull) return "";
            CultureInfo ci = CultureInfo.CurrentCulture.Name.Length == 0 ? CultureInfo.GetCultureInfo("en-US") : CultureInfo.CurrentCulture;
            if (string.IsNullOrEmpty(format)) return Convert.ToString(v, ci);
            string f = format.Trim();
            switch (f.ToLowerInvariant())
            {
                case "currency": f = "C"; break;
                case "percent": f = "P"; break;
                case "fixed": f = "F2"; break;
                case "standard": f = "N2"; break;
                case "general number": f = "G"; break;
                case "short date": f = "d"; break;
                case "long date": f = "D"; break;
                case "short time": f = "t"; break;
                case "long time": f = "T"; break;
                case "general date": f = "G"; break;
            }
            if (v is string s)
            {
                if (decimal.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, out decimal d)) v = d;
                else if (DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime dt)) v = dt;
                else return s;
            }
            if (v is double || v is float) v = Convert.ToDecimal(v);
            try { return v is IFormattable fm ? fm.ToString(f, ci) : v.ToString(); }
            catch (FormatException) { return Convert.ToString(v, ci); }
        }
    }

    /// <summary>Draws one field (or a section background) with `scale` device units per twip.</summary>
    internal static class FieldPainter
    {
        static readonly Dictionary<string, Image> s_images = new Dictionary<string, Image>(StringComparer.OrdinalIgnoreCase);
        static readonly Graphics s_measure = Graphics.FromImage(new Bitmap(1, 1));

        public static Image GetImage(object picture)
        {
            if (picture is Image img) return img;
            if (!(picture is string path) || path.Length == 0) return null;
            lock (s_images)
            {
                if (s_images.TryGetValue(path, out img)) return img;
                try
                {
                    string p = Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;
                    if (File.Exists(p)) using (var fs = File.OpenRead(p)) img = new Bitmap(Image.FromStream(fs));
                }
                catch { img = null; }
                s_images[path] = img;
                return img;
            }
        }

        public static string StripRtf(string s)
        {
            if (s == null || !s.TrimStart().StartsWith("{\\rtf")) return s;
            s = Regex.Replace(s, @"\{\\\*[^{}]*\}|\{\\fonttbl[^}]*\}+|\{\\colortbl[^}]*\}", "");
            s = Regex.Replace(s, @"\\par[d]?\b ?", "\n");
            s = Regex.Replace(s, @"\\'([0-9a-fA-F]{2})", m => ((char)Convert.ToInt32(m.Groups[1].Value, 16)).ToString());
            s = Regex.Replace(s, @"\\[a-zA-Z]+-?\d* ?|[{}]|\\", "");
            return s.Trim();
        }

        public static float MeasureTextHeight(Field f, string text)
        {
            lock (s_measure)
                using (Font font = f.Font.CreateFont())
                {
                    float k = 1440f / s_measure.DpiY;
                    float w = (float)(f.Width - f.MarginLeft - f.MarginRight) / k;
                    SizeF sz = s_measure.MeasureString(text, font, f.WordWrap ? (int)Math.Max(1, w) : int.MaxValue);
                    return sz.Height * k + (float)(f.MarginTop + f.MarginBottom);
                }
        }

        static StringFormat Format(FieldAlignEnum a, bool wrap, bool numeric)
        {
            var sf = new StringFormat();
            string n = a.ToString();
            sf.Alignment = n.StartsWith("Center") ? StringAlignment.Center : n.StartsWith("Right") ? StringAlignment.Far
                : n.StartsWith("General") && numeric ? StringAlignment.Far : StringAlignment.Near;
            sf.LineAlignment = n.EndsWith("Middle") ? StringAlignment.Center : n.EndsWith("Bottom") ? StringAlignment.Far : StringAlignment.Near;
            if (!wrap) sf.FormatFlags |= StringFormatFlags.NoWrap;
            sf.Trimming = StringTrimming.None;
            return sf;
        }

        public static void Draw(Graphics g, PageItem it, float scale, PointF origin)
        {
            RectangleF r = new RectangleF(origin.X + it.R.X * scale, origin.Y + it.R.Y * scale, it.R.Width * scale, it.R.Height * scale);
            Field f = it.F;
            if (f == null)
            {
                using (var b = new SolidBrush(it.Back)) g.FillRectangle(b, r);
                return;
            }
            if (f is CustomFields.Gradient && r.Width > 0 && r.Height > 0)
            {
                Color c1 = f.BackColor.A == 0 ? Color.White : f.BackColor;
                using (var b = new LinearGradientBrush(r, c1, f.ForeColor, LinearGradientMode.Horizontal)) g.FillRectangle(b, r);
            }
            else if (f.BackColor.A > 0)
                using (var b = new SolidBrush(f.BackColor)) g.FillRectangle(b, r);

            Image img = GetImage(f.Picture);
            if (img != null) DrawImage(g, img, r, f.PictureAlign, f.PictureScale, scale);

            float fontScale = scale * 20;  // in pixels: libgdiplus draws point sizes at 96 dpi on any bitmap
            var inner = new RectangleF(r.X + (float)f.MarginLeft * scale, r.Y + (float)f.MarginTop * scale,
                r.Width - (float)(f.MarginLeft + f.MarginRight) * scale, r.Height - (float)(f.MarginTop + f.MarginBottom) * scale);
            string text = it.Text ?? "";
            if (f.CheckBox == CheckBoxEnum.CheckBox)
            {
                float sz = Math.Min(Math.Min(inner.Height, inner.Width), 200 * scale);
                var box = new RectangleF(inner.X, inner.Y + (inner.Height - sz) / 2, sz, sz);
                using (var p = new Pen(f.ForeColor, Math.Max(1, scale * 15)))
                {
                    g.DrawRectangle(p, box.X, box.Y, box.Width, box.Height);
                    string t = text.Trim().ToLowerInvariant();
                    if (t.Length > 0 && t != "0" && t != "false" && t != "no")
                        g.DrawLines(p, new[] { new PointF(box.X + sz * .2f, box.Y + sz * .5f), new PointF(box.X + sz * .42f, box.Y + sz * .75f), new PointF(box.X + sz * .8f, box.Y + sz * .25f) });
                }
            }
            else if (text.Length > 0 && inner.Width > 0 && inner.Height > 0)
            {
                bool numeric = decimal.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, out _);
                Font font = null;
                if (f.BarCode != BarCodeEnum.None)
                {
                    // This stub shows a barcode as its text between asterisks in a bold monospace
                    // font; C1Report draws such a field as barcode bars.
                    text = "*" + text.ToUpperInvariant() + "*";
                    try { font = new Font(FontFamily.GenericMonospace, Math.Max(1, f.Font.Size * fontScale), FontStyle.Bold, GraphicsUnit.Pixel); } catch { }
                }
                font = font ?? f.Font.CreateFont(fontScale, GraphicsUnit.Pixel);
                using (font)
                using (var b = new SolidBrush(f.ForeColor))
                using (StringFormat sf = Format(f.Align, f.WordWrap, numeric))
                {
                    GraphicsState st = g.Save();
                    g.IntersectClip(r);
                    g.DrawString(text, font, b, inner, sf);
                    g.Restore(st);
                }
            }

            if (f.BorderStyle != BorderStyleEnum.Transparent)
                using (var p = new Pen(f.BorderColor, Math.Max(1f, (float)f.LineWidth * scale * 15f)))
                {
                    if (f.LineSlant == LineSlantEnum.Slash) g.DrawLine(p, r.Left, r.Bottom, r.Right, r.Top);
                    else if (f.LineSlant == LineSlantEnum.Backslash) g.DrawLine(p, r.Left, r.Top, r.Right, r.Bottom);
                    else if (r.Height < 1 || r.Width < 1) g.DrawLine(p, r.Left, r.Top, r.Right, r.Bottom);
                    else g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height);
                }
        }

        public static void DrawImage(Graphics g, Image img, RectangleF r, PictureAlignEnum align, PictureScaleEnum scaleMode, float scale)
        {
            // natural size: the image's own resolution
            float w = img.Width * 1440f / Math.Max(1f, img.HorizontalResolution) * scale;
            float h = img.Height * 1440f / Math.Max(1f, img.VerticalResolution) * scale;
            if (align == PictureAlignEnum.ScaleToFitMaintainAspect || scaleMode == PictureScaleEnum.Scale || (scaleMode == PictureScaleEnum.Min && (w > r.Width || h > r.Height)))
            {
                float k = Math.Min(r.Width / Math.Max(1, w), r.Height / Math.Max(1, h));
                w *= k; h *= k;
            }
            bool centre = align == PictureAlignEnum.ScaleToFitMaintainAspect;
            float x = centre ? r.X + (r.Width - w) / 2 : r.X;
            float y = centre ? r.Y + (r.Height - h) / 2 : r.Y;
            GraphicsState st = g.Save();
            g.IntersectClip(r);
            g.DrawImage(img, x, y, w, h);
            g.Restore(st);
        }
    }
}
