// Stands in for the C1 controls (C1.C1Report): the report model (fields, sections, layout, report info, font),
// written from the program's use of it. Sizes and positions are in twips (1440 per inch).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;

namespace C1.C1Report
{
    /// <summary>A font description that can be edited in place (Size++ and so on).</summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class FontHolder
    {
        public string Name { get; set; } = "Arial";
        public float Size { get; set; } = 9;
        public bool Bold { get; set; }
        public bool Italic { get; set; }
        public bool Underline { get; set; }

        public FontHolder Clone() { return (FontHolder)MemberwiseClone(); }

        /// <summary>Makes a GDI+ font (the caller disposes it); a missing family falls back to the default one.</summary>
        public Font CreateFont(float scale = 1, GraphicsUnit unit = GraphicsUnit.Point)
        {
            FontStyle st = (Bold ? FontStyle.Bold : 0) | (Italic ? FontStyle.Italic : 0) | (Underline ? FontStyle.Underline : 0);
            float size = Math.Max(1f, Size * scale);
            try { return new Font(Name ?? "Arial", size, st, unit); }
            catch { return new Font(FontFamily.GenericSansSerif, size, st, unit); }
        }

        public override string ToString() { return string.Format("{0}, {1}pt", Name, Size); }
    }

    /// <summary>The report's document information.</summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class ReportInfo
    {
        public string Title { get; set; } = "";
        public string Author { get; set; } = "";
        public string Subject { get; set; } = "";
        public string Keywords { get; set; } = "";
        public string Creator { get; set; } = "";
        public ReportInfo Clone() { return (ReportInfo)MemberwiseClone(); }
        public override string ToString() { return Title; }
    }

    /// <summary>Page layout of a report.</summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class Layout
    {
        public PaperKind PaperSize { get; set; } = PaperKind.Letter;
        public OrientationEnum Orientation { get; set; } = OrientationEnum.Default;
        public double MarginLeft { get; set; } = 1440;
        public double MarginTop { get; set; } = 1440;
        public double MarginRight { get; set; } = 1440;
        public double MarginBottom { get; set; } = 1440;
        public int Columns { get; set; } = 1;
        public ColumnLayoutEnum ColumnLayout { get; set; } = ColumnLayoutEnum.Down;
        public PictureAlignEnum PictureAlign { get; set; } = PictureAlignEnum.ScaleToFitMaintainAspect;
        public PictureScaleEnum PictureScale { get; set; } = PictureScaleEnum.Min;
        public PictureShowEnum PictureShow { get; set; } = PictureShowEnum.jbCurrentPageOnly;
        /// <summary>Background picture: an Image or an image file path.</summary>
        public object Picture { get; set; }

        /// <summary>Page size in twips, orientation applied.</summary>
        [Browsable(false)]
        public SizeF PageSize
        {
            get
            {
                SizeF s;
                switch (PaperSize)
                {
                    case PaperKind.A4: s = new SizeF(8.27f, 11.69f); break;
                    case PaperKind.A3: s = new SizeF(11.69f, 16.54f); break;
                    case PaperKind.A5: s = new SizeF(5.83f, 8.27f); break;
                    case PaperKind.B5: s = new SizeF(7.17f, 10.12f); break;
                    case PaperKind.Legal: s = new SizeF(8.5f, 14f); break;
                    case PaperKind.Tabloid: s = new SizeF(11f, 17f); break;
                    case PaperKind.Executive: s = new SizeF(7.25f, 10.5f); break;
                    default: s = new SizeF(8.5f, 11f); break;
                }
                if (Orientation == OrientationEnum.Landscape) s = new SizeF(s.Height, s.Width);
                return new SizeF(s.Width * 1440, s.Height * 1440);
            }
        }

        /// <summary>Printable width between the margins, in twips.</summary>
        [Browsable(false)]
        public double Width { get { return Math.Max(1440, PageSize.Width - MarginLeft - MarginRight); } }

        public override string ToString() { return PaperSize + ", " + Orientation; }
    }

    /// <summary>A report field: a text, calculated value, picture, line, box, check box or bar code.</summary>
    public class Field
    {
        public Field() { }

        [ParenthesizePropertyName(true)] public string Name { get; set; }
        public string Text { get; set; }
        public string Format { get; set; }
        [TypeConverter(typeof(StringConverter))] public object Tag { get; set; }
        /// <summary>An Image or an image file path.</summary>
        public object Picture { get; set; }
        public C1Report Subreport { get; set; }
        [Browsable(false)] public C1Report ParentReport { get; internal set; }
        public SectionTypeEnum Section { get; set; } = SectionTypeEnum.Detail;

        public bool RTF { get; set; }
        public bool Calculated { get; set; }
        public bool Visible { get; set; } = true;
        public bool CanGrow { get; set; }
        public bool CanShrink { get; set; }
        public bool KeepTogether { get; set; } = true;
        public bool WordWrap { get; set; } = true;
        public CheckBoxEnum CheckBox { get; set; }
        public BarCodeEnum BarCode { get; set; }
        public BorderStyleEnum BorderStyle { get; set; }
        public LineSlantEnum LineSlant { get; set; }
        public ForcePageBreakEnum ForcePageBreak { get; set; }
        public AnchorEnum Anchor { get; set; }
        public PictureAlignEnum PictureAlign { get; set; } = PictureAlignEnum.LeftTop;
        public PictureScaleEnum PictureScale { get; set; } = PictureScaleEnum.Clip;
        public TextDirectionEnum TextDirection { get; set; }
        public FieldAlignEnum Align { get; set; } = FieldAlignEnum.General;
        public Color BackColor { get; set; } = Color.Transparent;
        public Color ForeColor { get; set; } = Color.Black;
        public Color BorderColor { get; set; } = Color.Black;
        public double Left { get; set; }
        public double Top { get; set; }
        public double Width { get; set; } = 1440;
        public double Height { get; set; } = 300;
        public double LineWidth { get; set; } = 1;
        public double MarginLeft { get; set; }
        public double MarginTop { get; set; }
        public double MarginRight { get; set; }
        public double MarginBottom { get; set; }
        public FontHolder Font { get; set; } = new FontHolder();

        /// <summary>Position and size in twips.</summary>
        public RectangleF Bounds
        {
            get { return new RectangleF((float)Left, (float)Top, (float)Width, (float)Height); }
            set { Left = value.Left; Top = value.Top; Width = value.Width; Height = value.Height; }
        }

        /// <summary>A copy (of the same type) that belongs to no report.</summary>
        public virtual object Clone()
        {
            Field f = (Field)MemberwiseClone();
            f.Font = Font == null ? new FontHolder() : Font.Clone();
            f.ParentReport = null;
            return f;
        }

        public override string ToString() { return Name; }
    }

    /// <summary>The fields of a report, or the part of them that lies in one section.</summary>
    public class FieldCollection : IEnumerable<Field>
    {
        readonly C1Report _report;
        readonly SectionTypeEnum? _section;
        internal FieldCollection(C1Report report, SectionTypeEnum? section) { _report = report; _section = section; }

        List<Field> Items
        {
            get { return _section == null ? _report._fields : _report._fields.FindAll(f => f.Section == _section.Value); }
        }

        public int Count { get { return Items.Count; } }
        public Field this[int index] { get { return Items[index]; } }
        public Field this[string name] { get { return Items.Find(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase)); } }

        public Field Add(string name, string text, RectangleF bounds)
        {
            Field f = new Field { Name = name, Text = text, Bounds = bounds, Font = _report.Font.Clone() };
            return Add(f);
        }

        public Field Add(Field field)
        {
            if (_section != null) field.Section = _section.Value;
            if (field.Font == null) field.Font = _report.Font.Clone();
            field.ParentReport = _report;
            if (!_report._fields.Contains(field)) _report._fields.Add(field);
            return field;
        }

        public void Remove(Field field)
        {
            if (_report._fields.Remove(field)) field.ParentReport = null;
        }

        public bool Contains(string name) { return this[name] != null; }
        public IEnumerator<Field> GetEnumerator() { return Items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>A report section (band).</summary>
    public class Section
    {
        internal Section(C1Report report, SectionTypeEnum type)
        {
            ParentReport = report; Type = type; Name = type.ToString();
            Visible = type == SectionTypeEnum.Detail;
            Height = type == SectionTypeEnum.Detail ? 300 : 0;
            Fields = new FieldCollection(report, type);
        }

        [ParenthesizePropertyName(true)] public string Name { get; set; }
        public string OnPrint { get; set; }
        public string OnFormat { get; set; }
        public bool Visible { get; set; }
        public bool CanGrow { get; set; } = true;
        public bool CanShrink { get; set; }
        public bool KeepTogether { get; set; } = true;
        public bool Repeat { get; set; }
        public double Height { get; set; }
        public Color BackColor { get; set; } = Color.White;
        public ForcePageBreakEnum ForcePageBreak { get; set; }
        [TypeConverter(typeof(StringConverter))] public object Tag { get; set; }
        [Browsable(false)] public C1Report ParentReport { get; private set; }
        [Browsable(false)] public FieldCollection Fields { get; private set; }
        [Browsable(false)] public SectionTypeEnum Type { get; private set; }
        public override string ToString() { return Name; }
    }

    /// <summary>The five sections of a report, in page order: Header, PageHeader, Detail, PageFooter, Footer.</summary>
    public class SectionCollection : IEnumerable<Section>
    {
        readonly Section[] _items;
        internal SectionCollection(C1Report report)
        {
            _items = new[] { SectionTypeEnum.Header, SectionTypeEnum.PageHeader, SectionTypeEnum.Detail, SectionTypeEnum.PageFooter, SectionTypeEnum.Footer }
                .Select(t => new Section(report, t));
        }
        public Section this[SectionTypeEnum type] { get { return Array.Find(_items, s => s.Type == type); } }
        public Section Detail { get { return this[SectionTypeEnum.Detail]; } }
        public Section Header { get { return this[SectionTypeEnum.Header]; } }
        public Section Footer { get { return this[SectionTypeEnum.Footer]; } }
        public Section PageHeader { get { return this[SectionTypeEnum.PageHeader]; } }
        public Section PageFooter { get { return this[SectionTypeEnum.PageFooter]; } }
        public IEnumerator<Section> GetEnumerator() { return ((IEnumerable<Section>)_items).GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    static class ArrayExt
    {
        public static TOut[] Select<TIn, TOut>(this TIn[] a, Func<TIn, TOut> f) { return Array.ConvertAll(a, x => f(x)); }
    }

    /// <summary>Thrown when the report's data source can't be opened or queried; InnerException holds the cause.</summary>
    public class DataAccessException : Exception
    {
        public DataAccessException(string message, Exception inner) : base(message, inner) { }
    }
}
