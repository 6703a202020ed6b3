using System.Windows.Forms;

namespace ProjectSpecPrint.Forms
{
	static class DialogButtons
	{
		/// <summary>
		/// Adds OK and Cancel, right-aligned, as the last row of a dialog's two-column table.
		/// </summary>
		public static void Add(Form dialog, TableLayoutPanel table)
		{
			Button ok = new Button(), cancel = new Button();
			ok.Text = "OK";
			ok.DialogResult = DialogResult.OK;
			cancel.Text = "Cancel";
			cancel.DialogResult = DialogResult.Cancel;
			FlowLayoutPanel buttons = new FlowLayoutPanel();
			buttons.FlowDirection = FlowDirection.RightToLeft;
			buttons.AutoSize = true;
			buttons.Dock = DockStyle.Fill;
			buttons.Controls.AddRange(new Control[] { cancel, ok });
			table.Controls.Add(buttons);
			table.SetColumnSpan(buttons, 2);
			dialog.AcceptButton = ok;
			dialog.CancelButton = cancel;
		}
	}
}
