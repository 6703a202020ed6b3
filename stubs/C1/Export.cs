// Stands in for the C1 controls (C1.C1Preview.Export): exporters that write a rendered report for real.
// Registered: HTML, HTMLPaged, HTMLDrillDown, Text, TextPaged, TIFF and PDF (through PDFsharp). Formats not
// written here (RTF, Excel, OpenXml, Metafile...) have no provider.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net;
using System.Text;
using C1.C1Report;

namespace C1.C1Preview.Export
{
    public class ExportProvider
    {
        readonly Func<Exporter> _create;
        internal ExportProvider(FileFormatEnum format, Func<Exporter> create)
        {
            C1ReportFileFormat = format; _create = create;
        }
        public FileFormatEnum C1ReportFileFormat { get; private set; }
        public Exporter NewExporter() { return _create(); }
    }

    public static class ExportProviders
    {
        static readonly List<ExportProvider> s_list = new List<ExportProvider>
        {
            new ExportProvider(FileFormatEnum.HTML, () => new HtmlExporter(false)),
            new ExportProvider(FileFormatEnum.HTMLPaged, () => new HtmlExporter(true)),
            new ExportProvider(FileFormatEnum.HTMLDrillDown, () => new HtmlExporter(false)),
            new ExportProvider(FileFormatEnum.Text, () => new TextExporter(false)),
            new ExportProvider(FileFormatEnum.TextPaged, () => new TextExporter(true)),
            new ExportProvider(FileFormatEnum.TIFF, () => new TiffExporter()),
            new ExportProvider(FileFormatEnum.PDF, () => new PdfExporter()),
        };
        public static IList<ExportProvider> RegisteredProviders { get { return s_list.AsReadOnly(); } }
    }

    /// <summary>Writes its Document (a C1Report, rendered first when it has no pages) to a file.</summary>
    public abstract class Exporter
    {
        public object Document { get; set; }
        /// <summary>Kept for the callers; there are no options to show.</summary>
        public bool ShowOptions { get; set; }

        public void Export(string fileName)
        {
            if (!(Document is C1Report.C1Report r)) throw new InvalidOperationException("No document to export.");
            if (r.PageImages.Count == 0) r.Render();
            Write(r, fileName);
        }

        protected abstract void Write(C1Report.C1Report r, string fileName);
    }

    class TextExporter : Exporter
    {
        readonly bool _paged;
        public TextExporter(bool paged) { _paged = paged; }
        protected override void Write(C1Report.C1Report r, string fileName)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < r._pages.Count; i++)
            {
                if (i > 0 && _paged) sb.Append('\f');
                foreach (string line in r.GetPageText(i)) sb.AppendLine(line);
            }
            File.WriteAllText(fileName, sb.ToString(), new UTF8Encoding(false));
        }
    }

    class HtmlExporter : Exporter
    {
        readonly bool _paged;
        public HtmlExporter(bool paged) { _paged = paged; }

        static string Css(Color c) { return c.A == 0 ? "transparent" : string.Format("#{0:x2}{1:x2}{2:x2}", c.R, c.G, c.B); }
        static string Px(float twips) { return ((int)Math.Round(twips / 15)).ToString() + "px"; }

        void Page(StringBuilder sb, C1Report.C1Report r, int index)
        {
            SizeF ps = r.PageSizeTwips;
            sb.AppendFormat("<div class=\"page\" style=\"position:relative;width:{0};height:{1};border:1px solid #ccc;margin:8px auto;background:white;overflow:hidden\">\n", Px(ps.Width), Px(ps.Height));
            foreach (PageItem it in r.PageItems(index))
            {
                var st = new StringBuilder();
                st.AppendFormat("position:absolute;left:{0};top:{1};width:{2};height:{3};", Px(it.R.X), Px(it.R.Y), Px(it.R.Width), Px(it.R.Height));
                Field f = it.F;
                if (f == null) { sb.AppendFormat("<div style=\"{0}background:{1}\"></div>\n", st, Css(it.Back)); continue; }
                if (f.BackColor.A > 0) st.Append("background:" + Css(f.BackColor) + ";");
                if (f.BorderStyle != BorderStyleEnum.Transparent && f.LineSlant == LineSlantEnum.NoSlant) st.Append("border:1px solid " + Css(f.BorderColor) + ";box-sizing:border-box;");
                string a = f.Align.ToString();
                st.AppendFormat("font-family:'{0}';font-size:{1}pt;color:{2};text-align:{3};{4}{5}{6}{7}overflow:hidden;",
                    f.Font.Name, f.Font.Size.ToString(System.Globalization.CultureInfo.InvariantCulture), Css(f.ForeColor),
                    a.StartsWith("Center") ? "center" : a.StartsWith("Right") ? "right" : a.StartsWith("Just") ? "justify" : "left",
                    f.Font.Bold ? "font-weight:bold;" : "", f.Font.Italic ? "font-style:italic;" : "", f.Font.Underline ? "text-decoration:underline;" : "",
                    f.WordWrap ? "" : "white-space:nowrap;");
                string inner = WebUtility.HtmlEncode(it.Text ?? "").Replace("\r\n", "<br>").Replace("\n", "<br>");
                if (f.CheckBox == CheckBoxEnum.CheckBox) inner = (it.Text ?? "").Trim().Length > 0 && it.Text.Trim() != "0" && !it.Text.Trim().Equals("false", StringComparison.OrdinalIgnoreCase) ? "&#9745;" : "&#9744;";
                Image img = FieldPainter.GetImage(f.Picture);
                if (img != null)
                    using (var ms = new MemoryStream())
                    using (var bmp = new Bitmap(img))
                    {
                        bmp.Save(ms, ImageFormat.Png);
                        inner = "<img style=\"max-width:100%;max-height:100%\" src=\"data:image/png;base64," + Convert.ToBase64String(ms.ToArray()) + "\">" + inner;
                    }
                sb.AppendFormat("<div style=\"{0}\">{1}</div>\n", st, inner);
            }
            sb.Append("</div>\n");
        }

        static string Head(C1Report.C1Report r)
        {
            return "<!DOCTYPE html>\n<html><head><meta charset=\"utf-8\"><title>" + WebUtility.HtmlEncode(r.ReportName ?? "") + "</title></head>\n<body style=\"background:#eee\">\n";
        }

        protected override void Write(C1Report.C1Report r, string fileName)
        {
            int n = r._pages.Count;
            if (!_paged)
            {
                var sb = new StringBuilder(Head(r));
                for (int i = 0; i < n; i++) Page(sb, r, i);
                File.WriteAllText(fileName, sb.Append("</body></html>\n").ToString(), Encoding.UTF8);
                return;
            }
            string dir = Path.GetDirectoryName(Path.GetFullPath(fileName)), stem = Path.GetFileNameWithoutExtension(fileName), ext = Path.GetExtension(fileName);
            Func<int, string> name = i => i == 0 ? Path.GetFileName(fileName) : stem + "_" + (i + 1) + ext;
            for (int i = 0; i < n; i++)
            {
                var sb = new StringBuilder(Head(r));
                sb.Append("<p style=\"text-align:center\">");
                if (i > 0) sb.AppendFormat("<a href=\"{0}\">&lt; Previous</a> ", name(i - 1));
                sb.AppendFormat("Page {0} of {1}", i + 1, n);
                if (i < n - 1) sb.AppendFormat(" <a href=\"{0}\">Next &gt;</a>", name(i + 1));
                sb.Append("</p>\n");
                Page(sb, r, i);
                File.WriteAllText(Path.Combine(dir, name(i)), sb.Append("</body></html>\n").ToString(), Encoding.UTF8);
            }
        }
    }

    /// <summary>Writes a multi-page TIFF (RGB, PackBits, 150 dpi) by hand: libgdiplus can't add frames.</summary>
    class TiffExporter : Exporter
    {
        protected override void Write(C1Report.C1Report r, string fileName)
        {
            using (var w = new BinaryWriter(File.Create(fileName)))
            {
                w.Write((byte)'I'); w.Write((byte)'I'); w.Write((ushort)42);
                long next = w.BaseStream.Position; w.Write(0u);
                for (int i = 0; i < r._pages.Count; i++)
                    using (Bitmap page = r.GetPageImage(i, 150))
                    {
                        int width = page.Width, height = page.Height;
                        long strip = w.BaseStream.Position;
                        var data = page.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
                        var row = new byte[data.Stride];
                        var rgb = new byte[width * 3];
                        for (int y = 0; y < height; y++)
                        {
                            System.Runtime.InteropServices.Marshal.Copy(data.Scan0 + y * data.Stride, row, 0, row.Length);
                            for (int x = 0; x < width; x++) { rgb[x * 3] = row[x * 3 + 2]; rgb[x * 3 + 1] = row[x * 3 + 1]; rgb[x * 3 + 2] = row[x * 3]; }
                            PackBits(w, rgb);
                        }
                        page.UnlockBits(data);
                        uint count = (uint)(w.BaseStream.Position - strip);
                        if (w.BaseStream.Position % 2 == 1) w.Write((byte)0);
                        uint ifd = (uint)w.BaseStream.Position;
                        w.BaseStream.Position = next; w.Write(ifd); w.BaseStream.Position = ifd;
                        const int entries = 12;
                        uint extra = ifd + 2 + entries * 12 + 4;
                        w.Write((ushort)entries);
                        Entry(w, 256, 4, 1, (uint)width);
                        Entry(w, 257, 4, 1, (uint)height);
                        Entry(w, 258, 3, 3, extra);
                        Entry(w, 259, 3, 1, 32773);
                        Entry(w, 262, 3, 1, 2);
                        Entry(w, 273, 4, 1, (uint)strip);
                        Entry(w, 277, 3, 1, 3);
                        Entry(w, 278, 4, 1, (uint)height);
                        Entry(w, 279, 4, 1, count);
                        Entry(w, 282, 5, 1, extra + 6);
                        Entry(w, 283, 5, 1, extra + 14);
                        Entry(w, 296, 3, 1, 2);
                        next = w.BaseStream.Position; w.Write(0u);
                        w.Write((ushort)8); w.Write((ushort)8); w.Write((ushort)8);
                        w.Write(150u); w.Write(1u); w.Write(150u); w.Write(1u);
                    }
            }
        }

        static void Entry(BinaryWriter w, ushort tag, ushort type, uint count, uint value)
        {
            w.Write(tag); w.Write(type); w.Write(count);
            if (type == 3 && count == 1) { w.Write((ushort)value); w.Write((ushort)0); } else w.Write(value);
        }

        /// <summary>PackBits: runs of 2..128 equal bytes as (1-n, b), other bytes as literal blocks of up to 128.</summary>
        static void PackBits(BinaryWriter w, byte[] b)
        {
            int i = 0, n = b.Length;
            while (i < n)
            {
                int run = 1;
                while (i + run < n && run < 128 && b[i + run] == b[i]) run++;
                if (run > 1) { w.Write((sbyte)(1 - run)); w.Write(b[i]); i += run; continue; }
                int start = i;
                while (i < n && i - start < 128 && !(i + 1 < n && b[i + 1] == b[i])) i++;
                if (i == start) i++;
                w.Write((sbyte)(i - start - 1));
                w.Write(b, start, i - start);
            }
        }
    }

    /// <summary>Writes each page as a 150-dpi image on a PDF page of the report's paper size (PDFsharp).</summary>
    class PdfExporter : Exporter
    {
        protected override void Write(C1Report.C1Report r, string fileName)
        {
            var doc = new PdfSharp.Pdf.PdfDocument();
            doc.Info.Title = r.ReportInfo?.Title ?? r.ReportName ?? "";
            doc.Info.Author = r.ReportInfo?.Author ?? "";
            SizeF size = r.PageSizeTwips;
            for (int i = 0; i < r._pages.Count; i++)
            {
                var page = doc.AddPage();
                page.Width = PdfSharp.Drawing.XUnit.FromPoint(size.Width / 20);
                page.Height = PdfSharp.Drawing.XUnit.FromPoint(size.Height / 20);
                // Each page is drawn into the PDF as a 150-dpi bitmap, so the file has no text to
                // select or search, unlike the C1 PDF export, which writes text as text.
                using (Bitmap bmp = r.GetPageImage(i, 150))
                using (var ms = new MemoryStream())
                {
                    bmp.Save(ms, ImageFormat.Png);
                    ms.Position = 0;
                    using (var gfx = PdfSharp.Drawing.XGraphics.FromPdfPage(page))
                    using (var xi = PdfSharp.Drawing.XImage.FromStream(ms))
                        gfx.DrawImage(xi, 0, 0, size.Width / 20, size.Height / 20);
                }
            }
            doc.Save(fileName);
        }
    }
}
