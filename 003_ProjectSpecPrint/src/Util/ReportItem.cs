using System.Windows.Forms;
using C1.C1Report;

namespace ProjectSpecPrint.Util
{
	/// <summary>
	/// An entry of the report list that holds its report. The item's text and ToString are the
	/// report's name.
	/// </summary>
	public class ReportItem : ListViewItem
	{
		public C1Report _report;

		public ReportItem(C1Report report)
			: base(report != null && report.ReportName != null ? report.ReportName : string.Empty)
		{
			_report = report;
		}

		/// <summary>
		/// Returns the report's current name, so a rename shows at once.
		/// </summary>
		public override string ToString()
		{
			return _report != null && _report.ReportName != null ? _report.ReportName : Text;
		}
	}
}
