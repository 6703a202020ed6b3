/*
 * Exposes a report field's four inner margins as editable numbers, with each property passing
 * reads and writes directly to the matching margin on the wrapped C1Report field. The attributes
 * supply descriptions, zero defaults and a page-unit converter for a property grid. ToString lists
 * the margins in one line.
 */
using System.ComponentModel;

namespace ProjectSpecPrint
{
    public class FieldMargins
    {
        /// <summary>
        /// Held by reference without a null check, so edits land on the shared field.
        /// </summary>
        C1.C1Report.Field _field;
        public FieldMargins(C1.C1Report.Field field)
        {
            _field = field;
        }

        public override string ToString()
        {
            // Order is Left, Top, Right, Bottom, unlike the bounds summary which ends with Width
            // and Height.
            return string.Format("{0}, {1}, {2}, {3}", Left, Top, Right, Bottom);
        }

        [Description("The Field left in twips."), DefaultValue(0.0), TypeConverter(typeof(C1.C1Report.Design.PageUnitConverter))]
        public double Left
        {
            // Left here maps to MarginLeft, not the field's position.
            get { return _field.MarginLeft; }
            set { _field.MarginLeft = value; }
        }
        [Description("The Field top in twips."), DefaultValue(0.0), TypeConverter(typeof(C1.C1Report.Design.PageUnitConverter))]
        public double Top
        {
            get { return _field.MarginTop; }
            set { _field.MarginTop = value; }
        }
        [Description("The Field right in twips."), DefaultValue(0.0), TypeConverter(typeof(C1.C1Report.Design.PageUnitConverter))]
        public double Right
        {
            get { return _field.MarginRight; }
            set { _field.MarginRight = value; }
        }
        [Description("The Field bottom in twips."), DefaultValue(0.0), TypeConverter(typeof(C1.C1Report.Design.PageUnitConverter))]
        public double Bottom
        {
            get { return _field.MarginBottom; }
            set { _field.MarginBottom = value; }
        }
    }
}
