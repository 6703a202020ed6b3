using System.Drawing;
using System.ComponentModel;
using System.Drawing.Design;
using System.Drawing.Printing;
using C1.C1Report;
using C1.C1Report.Design;
using C1.C1Report.Util;

namespace ProjectSpecPrint
{
    /// <summary>
    /// Summary description for Report.
    /// </summary>
    public class ReportWrappers
    {
        /// <summary>
        /// Every property reads and writes straight through to this report, so grid edits change
        /// the live report at once.
        /// </summary>
        protected C1Report _report;

        private ReportMargin _mrg;
        private ReportBackgroundPicture _rptPic;

        /// <summary>
        /// Creates a report wrapper instance
        /// </summary>
        /// <param name="report"></param>
        public ReportWrappers(C1Report report)
        {
            this._report = report;
        }

        /// <summary>
        /// Create a report warppers object
        /// </summary>
        /// <param name="report"></param>
        /// <returns></returns>
        public static object Create(C1Report report)
        {
            // Returns the ReportInfor subclass rather than this base type, so the property grid
            // also shows the ReportInfo property.
            return new ReportInfor(report);
        }

        /// <summary>
        /// Gets the underlying report.
        /// </summary>
        public static implicit operator C1Report(ReportWrappers wrapper)
        {
            // Lets a wrapper be passed wherever a C1Report is expected without unwrapping by hand.
            return wrapper._report;
        }

        #region Design
        /// <summary>
        /// Gets the root report.
        /// </summary>
        [Browsable(false)]
        public C1Report ParentReport
        {
            get
            {
                return _report.ParentReport;
            }
        }

        /// <summary>
        /// Gets or sets the report name.
        /// </summary>
        [Category("Design")]
        [ParenthesizePropertyName(true)]
        [MergableProperty(false)]
        [DefaultValue(null)]
        [Description("The report's name.")]
        public string ReportName
        {
            get
            {
                return _report.ReportName;
            }

            set
            {
                _report.ReportName = value;
            }
        }
        #endregion


        #region Appearance
        /// <summary>
        /// Gets or sets the default font for new reports.
        /// </summary>
        [Category("Appearance")]
        [Description("The default font for new reports.")]
        public virtual FontHolder Font
        {
            get
            {
                return _report.Font;
            }

            set
            {
                _report.Font = value;
            }
        }
        #endregion

        #region Behavior
        /// <summary>
        /// Gets or sets a value indicating whether the report should use the
        /// printer resolution for measurement. 
        /// </summary>
        [Category("Behavior")]
        public bool UsePrinterResolution
        {
            get
            {
                return _report.UsePrinterResolution;
            }

            set
            {
                _report.UsePrinterResolution = value;
            }
        }

        /// <summary>
        /// Gets or sets the maximum number of records to be printed on a page.
        /// This property can be used to simplify the preparation of several
        /// custom reports.
        /// </summary>
        [Category("Behavior")]
        public int RecordsPerPage
        {
            get
            {
                return _report.RecordsPerPage;
            }

            set
            {
                _report.RecordsPerPage = value;
            }
        }

        /// <summary>
        /// Gets or sets the maximum number of pages to render. Usually this
        /// property is used to limit the overall number of pages rendered in
        /// cases when processing of a whole report is not required.
        /// </summary>
        [Category("Behavior")]
        [Browsable(false)]
        public int MaxPage
        {
            // MaxPage maps to the report's MaxPages property; it is hidden from the grid.
            get
            {
                return _report.MaxPages;
            }

            set
            {
                _report.MaxPages = value;
            }
        }
        #endregion

        #region Layout
        /// <summary>
        /// Gets or sets Margions
        /// </summary>
        [Category("Layout")]
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public ReportMargin Margion
        {
            get
            {
                // Created lazily and cached; the wrapper holds no copy of the margins, so the
                // cached object always reflects the report's current layout.
                if (_mrg == null)
                {
                    _mrg = new ReportMargin(this._report);
                }
                return _mrg;
            }
            set
            {
                // Replacing this object does not copy its values into the report; only edits
                // through its own properties reach the layout.
                _mrg = value;
            }
        }

        /// <summary>
        /// Gets or sets the paper orientation.
        /// </summary>
        [Category("Layout")]
        public OrientationEnum Orientation
        {
            get
            {
                return _report.Layout.Orientation;
            }
            set
            {
                _report.Layout.Orientation = value;
            }
        }

        /// <summary>
        /// Gets or sets the paper size.
        /// </summary>
        [Category("Layout")]
        public PaperKind PaperSize
        {
            get
            {
                return _report.Layout.PaperSize;
            }
            set
            {
                _report.Layout.PaperSize = value;
            }
        }

        /// <summary>
        /// Gets or sets the picture to display on the report background.
        /// </summary>
        [Category("Layout")]
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public ReportBackgroundPicture BackgroundPicture
        {
            get
            {
                // Same lazy pattern as the margins; this property has no setter, so the grid can
                // only edit the picture's sub-properties.
                if (_rptPic == null)
                {
                    _rptPic = new ReportBackgroundPicture(this._report);
                }
                return _rptPic;

            }
        }
        #endregion
    }
}
