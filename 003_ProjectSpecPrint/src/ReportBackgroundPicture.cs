using System.ComponentModel;
using C1.C1Report;
using System.Drawing.Design;
using C1.C1Report.Design;

namespace ProjectSpecPrint
{
    /// <summary>
    /// Expandable grid node that forwards the background picture settings to the report layout.
    /// </summary>
    public class ReportBackgroundPicture
    {
        private C1Report _report;
        /// <summary>
        /// ReportBackgroundPicture class
        /// </summary>
        /// <param name="report"></param>
        public ReportBackgroundPicture(C1Report report)
        {
            this._report = report;
        }

        /// <summary>
        /// convert class to string
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Shown as the collapsed value in the property grid, for example an alignment, a scale
            // and the picture object joined by commas.
            return string.Format("{0}, {1}, {2}", this.PictureAlign, this.PictureScale, this.Picture);
        }

        /// <summary>
        /// Gets or sets how the report background pictures should be the aligned.
        /// </summary>
        [DefaultValue(PictureAlignEnum.ScaleToFitMaintainAspect)]
        [Description("Gets or sets how the report background pictures should be the aligned.")]
        [Editor(typeof(PictureAlignEditor), typeof(UITypeEditor))]
        public PictureAlignEnum PictureAlign
        {
            get
            {
                return _report.Layout.PictureAlign;
            }
            set
            {
                _report.Layout.PictureAlign = value;
            }
        }
        /// <summary>
        /// Gets or sets how the report background picture should be the scaled to fit within the report area.
        /// </summary>
        [Description("Gets or sets how the report background picture should be the scaled to fit within the report area.")]
        [DefaultValue(PictureScaleEnum.Min)]
        public PictureScaleEnum PictureScale
        {
            get
            {
                return _report.Layout.PictureScale;
            }
            set
            {
                _report.Layout.PictureScale = value;
            }
        }

        /// <summary>
        /// A picture to display on the report background.
        /// </summary>
        [DefaultValue(null)]
        [Description("A picture to display on the report background.")]
        [Editor(typeof(System.Drawing.Design.ImageEditor), typeof(UITypeEditor))]
        public object Picture
        {
            get
            {
                return _report.Layout.Picture;
            }
            set
            {
                _report.Layout.Picture = value;
            }
        }
        /// <summary>
        /// A picture show on pages.
        /// </summary>
        [DefaultValue(PictureShowEnum.jbCurrentPageOnly)]
        [Description("A picture show on pages.")]
        public PictureShowEnum PictureShow
        {
            get
            {
                return _report.Layout.PictureShow;
            }
            set
            {
                _report.Layout.PictureShow = value;
            }
        }
    }
}
