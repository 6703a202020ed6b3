using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using C1.C1Report;

namespace ProjectSpecPrint.Forms
{
	/// <summary>
	/// Edits a copy of a report's ReportInfo: a text box for each of its text properties, and
	/// ApplyToAll to ask for the same information in every report.
	/// </summary>
	public class ReportInfoForm : Form
	{
		readonly Dictionary<PropertyDescriptor, TextBox> _boxes = new Dictionary<PropertyDescriptor, TextBox>();
		readonly CheckBox _applyToAll = new CheckBox();
		ReportInfo _info = new ReportInfo();

		public ReportInfoForm()
		{
			Text = "Report Info";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			AutoSize = true;
			AutoSizeMode = AutoSizeMode.GrowAndShrink;

			TableLayoutPanel table = new TableLayoutPanel();
			table.ColumnCount = 2;
			table.AutoSize = true;
			table.Padding = new Padding(8);
			table.Dock = DockStyle.Fill;
			foreach (PropertyDescriptor p in TypeDescriptor.GetProperties(typeof(ReportInfo)))
			{
				if (p.PropertyType != typeof(string) || p.IsReadOnly || !p.IsBrowsable)
					continue;
				Label l = new Label();
				l.Text = p.DisplayName + ":";
				l.AutoSize = true;
				l.Anchor = AnchorStyles.Left;
				TextBox box = new TextBox();
				box.Width = 300;
				table.Controls.Add(l);
				table.Controls.Add(box);
				_boxes.Add(p, box);
			}
			_applyToAll.Text = "Apply to all reports";
			_applyToAll.AutoSize = true;
			table.Controls.Add(_applyToAll);
			table.SetColumnSpan(_applyToAll, 2);

			DialogButtons.Add(this, table);
			Controls.Add(table);
		}

		/// <summary>
		/// The edited information; after OK it holds the text boxes' values.
		/// </summary>
		public ReportInfo ReportInfo
		{
			get { return _info; }
			set
			{
				_info = value ?? new ReportInfo();
				foreach (KeyValuePair<PropertyDescriptor, TextBox> pair in _boxes)
					pair.Value.Text = (string)pair.Key.GetValue(_info) ?? string.Empty;
			}
		}

		public bool ApplyToAll
		{
			get { return _applyToAll.Checked; }
		}

		/// <summary>
		/// Shows a copy of the report's information; the report itself is not changed.
		/// </summary>
		public DialogResult ShowDialog(C1Report report)
		{
			ReportInfo = report != null && report.ReportInfo != null ? report.ReportInfo.Clone() : new ReportInfo();
			if (report != null)
				Text = "Report Info - " + report.ReportName;
			DialogResult result = ShowDialog();
			if (result == DialogResult.OK)
			{
				foreach (KeyValuePair<PropertyDescriptor, TextBox> pair in _boxes)
					pair.Key.SetValue(_info, pair.Value.Text);
			}
			return result;
		}
	}
}
