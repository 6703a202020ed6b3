using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace ProjectSpecPrint.Forms
{
	/// <summary>
	/// Shows the program's name and version (and copyright, when the assembly has one).
	/// </summary>
	public class AboutForm : Form
	{
		const string cProgramName = "ProjectSpec Print";

		public AboutForm()
		{
			Assembly asm = Assembly.GetExecutingAssembly();
			AssemblyCopyrightAttribute copyright = (AssemblyCopyrightAttribute)Attribute.GetCustomAttribute(asm, typeof(AssemblyCopyrightAttribute));
			string name = cProgramName;

			Text = "About " + name;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			AutoSize = true;
			AutoSizeMode = AutoSizeMode.GrowAndShrink;

			FlowLayoutPanel panel = new FlowLayoutPanel();
			panel.FlowDirection = FlowDirection.TopDown;
			panel.AutoSize = true;
			panel.Padding = new Padding(16);
			// Keeps the panel at least 260 pixels wide, so a short title still gives a usable
			// dialog under GrowAndShrink.
			panel.MinimumSize = new Size(260, 0);
			panel.Dock = DockStyle.Fill;
			Label title = AddLabel(panel, name);
			title.Font = new Font(Font.FontFamily, 14, FontStyle.Bold);
			AddLabel(panel, "Version " + asm.GetName().Version);
			if (copyright != null && copyright.Copyright.Length > 0)
				AddLabel(panel, copyright.Copyright);

			Button ok = new Button();
			ok.Text = "OK";
			ok.DialogResult = DialogResult.OK;
			ok.Anchor = AnchorStyles.Right;
			ok.Margin = new Padding(3, 12, 3, 3);
			panel.Controls.Add(ok);
			// The same button is both accept and cancel, so Enter and Esc both close the dialog
			// with DialogResult.OK.
			AcceptButton = CancelButton = ok;
			Controls.Add(panel);
		}

		static Label AddLabel(Control parent, string text)
		{
			Label l = new Label();
			l.Text = text;
			l.AutoSize = true;
			parent.Controls.Add(l);
			return l;
		}
	}
}
