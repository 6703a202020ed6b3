/*
 * Defines the grid wrappers for text-bearing fields as a chain. LabelField adds text and font
 * settings to SolidAreaField, and CalculatedField locks the text and adds a format. RtfField and
 * the NoFontField subclasses for checkboxes and barcodes narrow it further, while SubreportField
 * sits beside them. Constructors write flags onto the wrapped field, so wrapping a field changes
 * it. Properties that don't apply ignore assignments and report fixed values, and the checkbox and
 * barcode wrappers reject None so the field keeps the kind Create chose.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Design;
using System.Drawing.Printing;
using Drawing = System.Drawing;
using C1.C1Report;
using C1.C1Report.Design;
using C1.C1Report.Util;

namespace ProjectSpecPrint
{
    //
    // Wraps subreport fields.
    //
    public class SubreportField : SolidAreaField
    {
        // construction
        public SubreportField(Field field) : base(field)
        {
            // Marks the wrapped field Calculated the moment it is wrapped, whatever it was before.
            i.Calculated = true;
        }

        // specific to field
        #region Appearance
        [
        Category("Subreport"),
        TypeConverter(typeof(SubreportFieldConverter)),
        DefaultValue(null),
        Description("The subreport to render into the field.")
        ]
        public C1Report Subreport
        {
            get { return i.Subreport; }
            set { i.Subreport = value; }
        }
        #endregion
    }

    //
    // Serves as the base for all fields that can display a boxed text.
    //
    public class LabelField : SolidAreaField
    {
        // construction
        public LabelField(Field field) : base(field) { }

        // specific to field
        #region Layouts
        [
        Category("Layout"),
        DefaultValue(false),
        Browsable(false)
        ]
        public virtual bool KeepTogether
        {
            // Virtual so that NoFontField can pin it to false and ignore assignments.
            get { return i.KeepTogether; }
            set { i.KeepTogether = value; }
        }

        #endregion

        #region Appearance
        [
        Category("Appearance"),
        DefaultValue(null),
        Description("The field's text.")
        ]
        public virtual string Text
        {
            get { return i.Text; }
            set { i.Text = value; }
        }

        [
        Category("Appearance"),
        Description("The field's font. ")
        ]
        public virtual FontHolder Font
        {
            // Forwards the field's FontHolder. NoFontField keeps this getter but drops
            // assignments.
            get { return i.Font; }
            set { i.Font = value; }
        }

        [
        Category("Appearance"),
        DefaultValue(typeof(Color), "Black"),
        Description("The field's foreground color.")
        ]
        public Color ForeColor
        {
            get { return i.ForeColor; }
            set { i.ForeColor = value; }
        }

        [
        Category("Appearance"),
        DefaultValue(true),
        Description("Specifies whether the field's contents should be allowed to wrap within the field rectangle.")
        ]
        public virtual bool WordWrap
        {
            get { return i.WordWrap; }
            set { i.WordWrap = value; }
        }

        [
        Category("Appearance"),
        DefaultValue(TextDirectionEnum.Normal),
        Description("Gets or sets the direction of the text within the field.")
        ]
        public virtual TextDirectionEnum TextDirection
        {
            get { return i.TextDirection; }
            set { i.TextDirection = value; }
        }

        [
        Category("Appearance"),
        DefaultValue(FieldAlignEnum.General),
        Description("Gets or sets how text is aligned within the field."),
        Editor(typeof(TextAlignEditor), typeof(UITypeEditor))
        ]
        public FieldAlignEnum Align
        {
            get { return i.Align; }
            set { i.Align = value; }
        }
        #endregion
    }

    //
    // Wraps a calculated field with label characteristics.
    //
    public class CalculatedField : LabelField
    {
        // construction
        public CalculatedField(Field field) : base(field)
        {
            // Every subclass (RtfField, CheckBoxField, BarCodeField) also runs this, so wrapping a
            // checkbox or barcode field marks it Calculated too.
            i.Calculated = true;
        }

        // specific to field
        #region Appearance
        [
        Category("Data"),
        DefaultValue(null),
        Description("The field's text. Can not be changed")
        ]
        public override string Text
        {
            get { return i.Text; }
            // The setter writes the current text back, so any assigned value is dropped and the
            // expression can't be edited from the grid.
            set { i.Text = i.Text; }
        }
		#endregion

        #region Data
        [
        Category("Data"),
        DefaultValue(true),
        Description("Specifies whether the Text property should be interpreted as a literal value or as a calculated expression."),
        Browsable(false)
        ]
        public virtual bool Calculated
        {
            // Hidden from the grid but still settable in code; the constructor's true holds only
            // until something assigns false.
            get { return i.Calculated; }
            set { i.Calculated = value; }
        }
        #endregion

        #region Appearance
        [
        Category("Appearance"),
        DefaultValue(null),
        Description("A string used to format the field value."),
        TypeConverter(typeof(FormatConverter))
        ]
        public string Format
        {
            get { return i.Format; }
            set { i.Format = value; }
        }
        #endregion
    }

    //
    // Wraps RTF fields.
    //
    public class RtfField : CalculatedField
    {
        // construction
        public RtfField(Field field) : base(field)
        {
            // Sets RTF on top of the Calculated flag already set by the base constructor.
            i.RTF = true;
        }
        #region Appearance
        [
        Description("Gets or sets the direction of the text within the field."),
        Browsable(false)
        ]
        public override TextDirectionEnum TextDirection
        {
            // Always reports Normal and ignores assignments, whatever direction the field itself
            // holds.
            get { return TextDirectionEnum.Normal; }
            set { }
        }
        #endregion
    }

    //
    // Only serves as a base class.
    //
    public abstract class NoFontField : CalculatedField
    {
        // construction
        public NoFontField(Field field) : base(field) { }

        // specific to field
        #region Appearance
        [
        Browsable(false),
        Description("The field's font. ")
        ]
        public override FontHolder Font
        {
            // The getter still returns the field's font; only assignments are discarded, and
            // Browsable(false) hides it from the grid.
            get { return i.Font; }
            set { }
        }

        [
        Browsable(false),
        Description("Specifies whether the field's contents should be allowed to wrap within the field rectangle.")
        ]
        public override bool WordWrap
        {
            // Reports false even if the wrapped field wraps text; the field's own value is never
            // changed here.
            get { return false; }
            set { }
        }

        [
        Browsable(false)
        ]
        public override bool KeepTogether
        {
            get { return false; }
            set { }
        }

        [
        Description("Gets or sets the direction of the text within the field."),
        Browsable(false)
        ]
        public override TextDirectionEnum TextDirection
        {
            get { return TextDirectionEnum.Normal; }
            set { }
        }
        #endregion
    }
    //
    // Wraps checkbox fields.
    //
    public class CheckBoxField : NoFontField
    {
        // construction
        public CheckBoxField(Field field) : base(field) { }

        // specific to field
		#region Appearance
        [
        Category("Appearance"),
        DefaultValue(CheckBoxEnum.CheckBox)
        ]
        public CheckBoxEnum CheckBox
        {
            get { return i.CheckBox; }
            set
            {
                // None is ignored because Create picked this wrapper only when CheckBox was not
                // None. Accepting None would leave a CheckBoxField over a field Create would no
                // longer classify as a checkbox.
                if (value != CheckBoxEnum.None)
                {
                    i.CheckBox = value;
                }
            }
        }
        #endregion
    }

    //
    // Wraps barcode fields.
    //
    public class BarCodeField : NoFontField
    {
        // construction
        public BarCodeField(Field field) : base(field) { }

        // specific to field
		#region Appearance
        [
        Category("Appearance"),
        DefaultValue(BarCodeEnum.None),
        Description("Allows fields to be rendered in barcode format.")
        ]
        public BarCodeEnum BarCode
        {
            get { return i.BarCode; }
            set
            {
                // Same rule as CheckBoxField.CheckBox: None is rejected, so the field stays a
                // barcode.
                if (value != BarCodeEnum.None)
                {
                    i.BarCode = value;
                }
            }
        }

        [
        Category("Appearance"),
        DefaultValue(null),
        Description("A string used to format the field value."),
        Browsable(false),
        TypeConverter(typeof(FormatConverter))
        ]
        public string Format
        {
            // Settable in code but hidden from the grid, unlike the browsable
            // CalculatedField.Format. This declaration hides the base property rather than
            // overriding it.
            get { return i.Format; }
            set { i.Format = value; }
        }

        #endregion
    }
}
