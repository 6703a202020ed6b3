// Stands in for the C1 controls (C1.C1Report.C1Report). Report definitions are kept in the stand-in's own plain
// XML: a <Reports> document holds <Report Name="..."> elements, each with <ReportInfo/>, <Font/>, <Layout/>,
// <DataSource/>, <Sections><Section/>...</Sections> and <Fields><Field/>...</Fields>; every simple property is an
// attribute. Scripts (OnOpen, OnFormat, OnPrint) are kept and saved, and run when the report renders.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml;

namespace C1.C1Report
{
    [ToolboxItem(true)]
    public partial class C1Report : Component, ISupportInitialize
    {
        internal List<Field> _fields = new List<Field>();

        public C1Report() { Init(); }

        void Init()
        {
            _fields = new List<Field>();
            Fields = new FieldCollection(this, null);
            Sections = new SectionCollection(this);
            Layout = new Layout();
            DataSource = new DataSource();
            ReportInfo = new ReportInfo();
            Font = new FontHolder();
            ReportName = ""; OnOpen = null; RecordsPerPage = 0; MaxPages = 0; UsePrinterResolution = false;
        }

        public string ReportName { get; set; }
        public string OnOpen { get; set; }
        public ReportInfo ReportInfo { get; set; }
        public FontHolder Font { get; set; }
        public bool UsePrinterResolution { get; set; }
        /// <summary>Lets the message loop run while rendering.</summary>
        [Browsable(false)] public bool DoEvents { get; set; }
        /// <summary>Set while rendering to stop it.</summary>
        [Browsable(false)] public bool Cancel { get; set; }
        [Browsable(false)] public bool IsBusy { get; private set; }
        public int RecordsPerPage { get; set; }
        public int MaxPages { get; set; }
        public Layout Layout { get; private set; }
        [Browsable(false)] public C1Report ParentReport { get; internal set; }
        [Browsable(false)] public FieldCollection Fields { get; private set; }
        [Browsable(false)] public SectionCollection Sections { get; private set; }
        public DataSource DataSource { get; private set; }

        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>Empties the report: no fields, default sections, layout and data source.</summary>
        public void Clear()
        {
            ClearPages();
            Init();
        }

        /// <summary>Makes this report a copy of another (definition and assigned Recordset).</summary>
        public void CopyFrom(C1Report report)
        {
            if (report == null) { Clear(); return; }
            object rs = report.DataSource.Recordset;
            ReportDefinition = report.ReportDefinition;
            DataSource.Recordset = rs;
            DoEvents = report.DoEvents;
        }

        /// <summary>One report's XML (a &lt;Report&gt; element); setting it replaces the whole definition.</summary>
        [Browsable(false)]
        public string ReportDefinition
        {
            get
            {
                var sb = new StringBuilder();
                using (var w = XmlWriter.Create(sb, new XmlWriterSettings { OmitXmlDeclaration = true, Indent = true }))
                    Save(w, false, false);
                return sb.ToString();
            }
            set
            {
                object rs = DataSource.Recordset;
                Clear();
                DataSource.Recordset = rs;
                if (string.IsNullOrWhiteSpace(value)) return;
                var doc = new XmlDocument();
                doc.LoadXml(value);
                XmlElement e = doc.DocumentElement;
                if (e.Name != "Report") e = e.SelectSingleNode(".//Report") as XmlElement;
                if (e == null) throw new ArgumentException("The definition holds no <Report> element.");
                Read(e);
                DataSource.Recordset = rs;
            }
        }

        /// <summary>The names of the reports in a &lt;Reports&gt; document, or null when it has none.</summary>
        public string[] GetReportInfo(XmlDocument doc)
        {
            var names = new List<string>();
            foreach (XmlElement e in ReportElements(doc)) names.Add(e.GetAttribute("Name"));
            return names.Count == 0 ? null : names.ToArray();
        }

        static IEnumerable<XmlElement> ReportElements(XmlDocument doc)
        {
            if (doc?.DocumentElement == null) yield break;
            foreach (XmlNode n in doc.GetElementsByTagName("Report"))
                if (n is XmlElement e && e.ParentNode?.Name != "Subreport" && e.GetAttribute("Name").Length > 0) yield return e;
        }

        /// <summary>Loads the report of that name from a &lt;Reports&gt; document.</summary>
        public void Load(XmlDocument doc, string reportName)
        {
            foreach (XmlElement e in ReportElements(doc))
                if (string.Equals(e.GetAttribute("Name"), reportName, StringComparison.OrdinalIgnoreCase))
                {
                    object rs = DataSource.Recordset;
                    Clear();
                    Read(e);
                    DataSource.Recordset = rs;
                    return;
                }
            throw new ArgumentException(string.Format("Report '{0}' not found.", reportName));
        }

        /// <summary>Writes this report as one &lt;Report&gt; element. Images are always embedded (as PNG);
        /// picture file paths too with embedImages, else they stay paths.</summary>
        public void Save(XmlWriter w, bool embedImages, bool unused)
        {
            Write(w, new HashSet<C1Report>(), embedImages);
        }

        void Write(XmlWriter w, HashSet<C1Report> seen, bool embed)
        {
            seen.Add(this);
            w.WriteStartElement("Report");
            Attr(w, "Name", ReportName);
            Attr(w, "OnOpen", OnOpen);
            Attr(w, "UsePrinterResolution", UsePrinterResolution);
            Attr(w, "RecordsPerPage", RecordsPerPage);
            Attr(w, "MaxPages", MaxPages);
            WriteObject(w, "ReportInfo", ReportInfo, null);
            WriteObject(w, "Font", Font, null);
            WriteObject(w, "Layout", Layout, null, embed);
            WriteObject(w, "DataSource", DataSource, null);
            w.WriteStartElement("Sections");
            foreach (Section s in Sections) WriteObject(w, "Section", s, null);
            w.WriteEndElement();
            w.WriteStartElement("Fields");
            foreach (Field f in _fields) WriteObject(w, "Field", f, seen, embed);
            w.WriteEndElement();
            w.WriteEndElement();
        }

        static readonly HashSet<string> s_skip = new HashSet<string> { "Bounds", "ParentReport", "Fields", "Recordset" };

        static void WriteObject(XmlWriter w, string element, object o, HashSet<C1Report> seen, bool embed = false)
        {
            Func<PropertyInfo, object, Image> image = (p, v) => v as Image ?? (embed && p.Name == "Picture" ? FieldPainter.GetImage(v) : null);
            w.WriteStartElement(element);
            if (o is Field && o.GetType() != typeof(Field)) Attr(w, "FieldType", o.GetType().FullName + ", " + o.GetType().Assembly.GetName().Name);
            foreach (PropertyInfo p in o.GetType().GetProperties())
            {
                if (s_skip.Contains(p.Name) || p.GetIndexParameters().Length > 0) continue;
                if (!p.CanWrite && p.Name != "Type") continue;
                object v = p.GetValue(o, null);
                if (v == null || v is FontHolder || v is C1Report) continue;
                if (image(p, v) != null || (p.Name == "Tag" && !(v is string))) continue;
                Attr(w, p.Name, v);
            }
            foreach (PropertyInfo p in o.GetType().GetProperties())
            {
                object v = p.CanRead && p.GetIndexParameters().Length == 0 && !s_skip.Contains(p.Name) ? p.GetValue(o, null) : null;
                if (v is FontHolder) WriteObject(w, "Font", v, null);
                else if (image(p, v) is Image img)
                {
                    w.WriteStartElement(p.Name);
                    using (var ms = new MemoryStream()) using (var bmp = new Bitmap(img)) { bmp.Save(ms, ImageFormat.Png); w.WriteString(Convert.ToBase64String(ms.ToArray())); }
                    w.WriteEndElement();
                }
                else if (v is C1Report sub && seen != null && !seen.Contains(sub))
                {
                    w.WriteStartElement(p.Name);
                    sub.Write(w, seen, embed);
                    w.WriteEndElement();
                }
            }
            w.WriteEndElement();
        }

        /// <summary>Writes an attribute; CR, LF and TAB go as character references so they survive reading.</summary>
        static void Attr(XmlWriter w, string name, object value)
        {
            if (value == null) return;
            string s = ToText(value);
            w.WriteStartAttribute(name);
            int start = 0;
            for (int i = 0; i < s.Length; i++)
                if (s[i] == '\r' || s[i] == '\n' || s[i] == '\t')
                {
                    if (i > start) w.WriteString(s.Substring(start, i - start));
                    w.WriteCharEntity(s[i]);
                    start = i + 1;
                }
            if (start < s.Length) w.WriteString(s.Substring(start));
            w.WriteEndAttribute();
        }

        static string ToText(object v)
        {
            if (v is Color c) return c.IsNamedColor ? c.Name : "#" + c.ToArgb().ToString("X8");
            if (v is double d) return d.ToString("R", CultureInfo.InvariantCulture);
            if (v is IFormattable f) return f.ToString(null, CultureInfo.InvariantCulture);
            return v.ToString();
        }

        static object FromText(string s, Type t)
        {
            if (t == typeof(string) || t == typeof(object)) return s;
            if (t.IsEnum) return Enum.Parse(t, s, true);
            if (t == typeof(Color))
                return s.StartsWith("#") ? Color.FromArgb(int.Parse(s.Substring(1), NumberStyles.HexNumber)) : Color.FromName(s);
            return Convert.ChangeType(s, t, CultureInfo.InvariantCulture);
        }

        static void ReadObject(XmlElement e, object o)
        {
            foreach (XmlAttribute a in e.Attributes)
            {
                PropertyInfo p = o.GetType().GetProperty(a.Name);
                if (p == null || !p.CanWrite || p.GetSetMethod() == null || s_skip.Contains(p.Name)) continue;
                object v = FromText(a.Value, p.PropertyType);
                p.SetValue(o, v, null);
            }
            foreach (XmlNode n in e.ChildNodes)
            {
                if (!(n is XmlElement c)) continue;
                PropertyInfo p = o.GetType().GetProperty(c.Name);
                if (p == null || p.GetSetMethod() == null || s_skip.Contains(p.Name)) continue;
                if (c.Name == "Font") { var fh = new FontHolder(); ReadObject(c, fh); p.SetValue(o, fh, null); }
                else if (c["Report"] != null) { var sub = new C1Report(); sub.Read(c["Report"]); p.SetValue(o, sub, null); }
                else if (c.InnerText.Trim().Length > 0)
                    p.SetValue(o, Image.FromStream(new MemoryStream(Convert.FromBase64String(c.InnerText.Trim()))), null);
            }
        }

        void Read(XmlElement e)
        {
            ReadObject(e, this);
            ReportName = e.GetAttribute("Name");
            foreach (XmlNode n in e.ChildNodes)
            {
                if (!(n is XmlElement c)) continue;
                switch (c.Name)
                {
                    case "ReportInfo": ReadObject(c, ReportInfo); break;
                    case "Layout": ReadObject(c, Layout); break;
                    case "DataSource": ReadObject(c, DataSource); break;
                    case "Sections":
                        foreach (XmlElement s in c.GetElementsByTagName("Section"))
                        {
                            string type = s.GetAttribute("Type");
                            Section sec = Enum.TryParse(type.Length > 0 ? type : s.GetAttribute("Name"), true, out SectionTypeEnum st) ? Sections[st] : null;
                            if (sec != null) ReadObject(s, sec);
                        }
                        break;
                    case "Fields":
                        foreach (XmlNode fn in c.ChildNodes)
                            if (fn is XmlElement fe && fe.Name == "Field") Fields.Add(ReadField(fe));
                        break;
                }
            }
        }

        internal static Field ReadField(XmlElement fe)
        {
            Field f = null;
            string type = fe.GetAttribute("FieldType");
            if (type.Length > 0)
            {
                Type t = Type.GetType(type, false);
                if (t == null)
                    foreach (Assembly a in AppDomain.CurrentDomain.GetAssemblies())
                        if ((t = a.GetType(type.Split(',')[0])) != null) break;
                try { if (t != null) f = (Field)Activator.CreateInstance(t, true); } catch { }
            }
            f = f ?? new Field();
            ReadObject(fe, f);
            return f;
        }

        internal static string FieldsToXml(IEnumerable<Field> fields)
        {
            var sb = new StringBuilder();
            using (var w = XmlWriter.Create(sb, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                w.WriteStartElement("Fields");
                foreach (Field f in fields) WriteObject(w, "Field", f, new HashSet<C1Report>());
                w.WriteEndElement();
            }
            return sb.ToString();
        }

        internal static List<Field> FieldsFromXml(string xml)
        {
            var list = new List<Field>();
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            foreach (XmlNode n in doc.DocumentElement.ChildNodes)
                if (n is XmlElement e && e.Name == "Field") list.Add(ReadField(e));
            return list;
        }

        public override string ToString() { return ReportName; }
    }
}
