/*
 * Exposes a report field's position and size as four editable numbers, reading and writing
 * straight through to the wrapped C1Report field, so a change here changes the field itself. The
 * attributes give each value a description, a zero default and a page-unit converter for display
 * in a property grid. ToString joins the four values into one summary line.
 */
using System.ComponentModel;

namespace ProjectSpecPrint
{
    public class FieldBounds
    {
        /// <summary>
        /// Held by reference and never checked for null, so a null field fails only on first
        /// property access.
        /// </summary>
        C1.C1Report.Field _field;
        public FieldBounds(C1.C1Report.Field field)
        {
            _field = field;
        }

        public override string ToString()
        {
            // Order is Left, Top, Width, Height, so a field at 720, 1440 sized 2880 by 360 shows
            // "720, 1440, 2880, 360".
            return string.Format("{0}, {1}, {2}, {3}", Left, Top, Width, Height);
        }

        [Description("The Field left in twips."), DefaultValue(0.0), TypeConverter(typeof(C1.C1Report.Design.PageUnitConverter))]
        public double Left
        {
            get { return _field.Left; }
            set { _field.Left = value; }
        }
        [Description("The Field top in twips."), DefaultValue(0.0), TypeConverter(typeof(C1.C1Report.Design.PageUnitConverter))]
        public double Top
        {
            get { return _field.Top; }
            set { _field.Top = value; }
        }
        [Description("The Field width in twips."), DefaultValue(0.0), TypeConverter(typeof(C1.C1Report.Design.PageUnitConverter))]
        public double Width
        {
            get { return _field.Width; }
            set { _field.Width = value; }
        }
        [Description("The Field height in twips."), DefaultValue(0.0), TypeConverter(typeof(C1.C1Report.Design.PageUnitConverter))]
        public double Height
        {
            get { return _field.Height; }
            set { _field.Height = value; }
        }
    }
}
