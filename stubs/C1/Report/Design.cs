// Stands in for the C1 controls (C1.C1Report.Design, C1.C1Report.CustomFields): the property-grid helpers the
// program names in its attributes, and the gradient custom field.
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Globalization;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace C1.C1Report.Design
{
    /// <summary>Shows a twips value in inches ("1.25in") and reads inches, centimetres ("cm"), points ("pt") or twips.</summary>
    public class PageUnitConverter : DoubleConverter
    {
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value is double d) return (d / 1440).ToString("0.###", culture) + "in";
            return base.ConvertTo(context, culture, value, destinationType);
        }
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (!(value is string s)) return base.ConvertFrom(context, culture, value);
            s = s.Trim().ToLowerInvariant();
            double k = 1;
            foreach (var u in new[] { Tuple.Create("in", 1440.0), Tuple.Create("\"", 1440.0), Tuple.Create("cm", 1440 / 2.54), Tuple.Create("mm", 144 / 2.54), Tuple.Create("pt", 20.0), Tuple.Create("tw", 1.0) })
                if (s.EndsWith(u.Item1)) { k = u.Item2; s = s.Substring(0, s.Length - u.Item1.Length); break; }
            return double.Parse(s, NumberStyles.Float, culture) * k;
        }
    }

    /// <summary>Offers the common format names.</summary>
    public class FormatConverter : StringConverter
    {
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context) { return true; }
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new StandardValuesCollection(new[] { "", "Currency", "Percent", "Fixed", "Standard", "General Number", "Short Date", "Long Date", "Short Time", "Long Time" });
        }
    }

    /// <summary>Shows a subreport by its name.</summary>
    public class SubreportFieldConverter : TypeConverter
    {
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string)) return value is C1Report r ? r.ReportName : "(none)";
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }

    /// <summary>Base of the drop-down editors: a list of enum values.</summary>
    public abstract class EnumListEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) { return UITypeEditorEditStyle.DropDown; }
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            var svc = provider?.GetService(typeof(IWindowsFormsEditorService)) as IWindowsFormsEditorService;
            if (svc == null || value == null || !value.GetType().IsEnum) return value;
            var list = new ListBox { BorderStyle = BorderStyle.None, Height = 160 };
            list.Items.AddRange(Array.ConvertAll(Enum.GetNames(value.GetType()), n => (object)n));
            list.SelectedItem = value.ToString();
            list.Click += (s, e) => svc.CloseDropDown();
            svc.DropDownControl(list);
            return list.SelectedItem == null ? value : Enum.Parse(value.GetType(), (string)list.SelectedItem);
        }
    }
    public class PictureAlignEditor : EnumListEditor { }
    public class TextAlignEditor : EnumListEditor { }

    /// <summary>Picks a picture file; the field keeps its path.</summary>
    public class PictureHolderEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) { return UITypeEditorEditStyle.Modal; }
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            using (var dlg = new OpenFileDialog { Filter = "Images|*.bmp;*.png;*.gif;*.jpg;*.jpeg;*.ico|All files|*.*" })
                return dlg.ShowDialog() == DialogResult.OK ? dlg.FileName : value;
        }
    }
}

namespace C1.C1Report.Util
{
    /// <summary>Only so that the namespace exists: the program imports it and uses nothing from it.</summary>
    static class Units { }
}

namespace C1.C1Report.CustomFields
{
    /// <summary>A field filled with a horizontal gradient from BackColor (white when transparent) to ForeColor.</summary>
    [Description("Gradient Field")]
    public class Gradient : Field
    {
        public Gradient() { ForeColor = System.Drawing.Color.SteelBlue; Width = 1440; Height = 300; }
    }
}
