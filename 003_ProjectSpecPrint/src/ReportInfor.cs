using System.ComponentModel;
using C1.C1Report;
using C1.C1Report.Design;

namespace ProjectSpecPrint
{
    /// <summary>
    /// Adds the report information block to the base wrapper; this is the type that
    /// ReportWrappers.Create returns.
    /// </summary>
    public class ReportInfor : ReportWrappers
    {
        /// <summary>
        /// ReportInfor Constructor
        /// </summary>
        /// <param name="report"></param>
        public ReportInfor(C1Report report)
            : base(report)
        {
        }

        #region Properties
        /// <summary>
        /// Gets or sets information associated with the report.
        /// </summary>
        [Category("Design")]
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public virtual ReportInfo ReportInfo
        {
            get
            {
                return _report.ReportInfo;
            }
            set
            {
                _report.ReportInfo = value;
            }
        }
        #endregion
    }
}
