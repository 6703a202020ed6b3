/*
 * Exposes the four page margins of a C1Report layout as one expandable object, so that a property
 * grid can edit them as a group. It keeps no values of its own: every getter and setter goes
 * straight to _report.Layout. Changes therefore apply to the wrapped report at once, and any other
 * wrapper over the same report sees them. ToString joins Left, Top, Right and Bottom into the text
 * shown on the collapsed grid row.
 */
using System.ComponentModel;
using C1.C1Report;
using C1.C1Report.Design;

namespace ProjectSpecPrint
{
    public class ReportMargin
    {
        /// <summary>
        /// Set only by the constructor; it must not be null, because every property dereferences
        /// its Layout.
        /// </summary>
        private C1Report _report;
        /// <summary>
        /// ReportMargin Constructor
        /// </summary>
        /// <param name="report"></param>
        public ReportMargin(C1Report report)
        {
            this._report = report;
        }

        /// <summary>
        /// convert class to string
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Margins of 720, 720, 1440 and 1440 show as "720, 720, 1440, 1440": the raw twip
            // values, without the PageUnitConverter formatting.
            return string.Format("{0}, {1}, {2}, {3}", this.Left, this.Top, this.Right, this.Bottom);
            
        }
        /// <summary>
        /// Gets or sets the report left.
        /// </summary>
        [DefaultValue(typeof(double), "0")]
        [Description("The report left in twips.")]
        [TypeConverter(typeof(PageUnitConverter))]
        public double Left
        {
            // The grid treats 0 as the default, so it marks any nonzero left margin as changed.
            get
            {
                return _report.Layout.MarginLeft;
            }
            set
            {
                _report.Layout.MarginLeft = value;
            }
        }

        /// <summary>
        /// Gets or sets the report top.
        /// </summary>
        [DefaultValue(typeof(double), "0")]
        [Description("The report top in twips.")]
        [TypeConverter(typeof(PageUnitConverter))]
        public double Top
        {
            get
            {
                return _report.Layout.MarginTop;
            }
            set
            {
                _report.Layout.MarginTop = value;
            }
        }

        /// <summary>
        ///  Gets or sets the report right.
        /// </summary>
        [DefaultValue(typeof(double), "0")]
        [Description("The report right in twips.")]
        [TypeConverter(typeof(PageUnitConverter))]
        public double Right
        {
            get
            {
                return _report.Layout.MarginRight;
            }
            set
            {
                _report.Layout.MarginRight = value;
            }
        }
        /// <summary>
        /// Gets or sets the report bottom.
        /// </summary>
        [DefaultValue(typeof(double), "0")]
        [Description("The report bottom in twips.")]
        [TypeConverter(typeof(PageUnitConverter))]
        public double Bottom
        {
            get
            {
                return _report.Layout.MarginBottom;
            }
            set
            {
                _report.Layout.MarginBottom = value;
            }
        }

    }
}
