using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace ProjectSpecPrint.Util
{
	/// <summary>
	/// Program-wide values read at start (ini path, template folder, function) and small helpers:
	/// message boxes, embedded images and the recent-reports list.
	/// </summary>
	public static class AppUtils
	{
		/// <summary>
		/// Most entries kept in the recent-reports list.
		/// </summary>
		public const int cMaxRecentFilesCount = 10;

		/// <summary>
		/// Path of PSwin4.ini, which the host program writes.
		/// </summary>
		public static string IniFilePath = string.Empty;

		/// <summary>
		/// Folder of the default templates, ending with a separator.
		/// </summary>
		public static string defaultTemplatePath = string.Empty;

		/// <summary>
		/// The ini's Function: "1" template picker, "2" print preview, else the designer.
		/// </summary>
		public static string PrintFunction = string.Empty;

		public static void MsgBox(string text, string caption)
		{
			MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Information);
		}

		public static void Warn(string text, string caption)
		{
			MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
		}

		public static DialogResult Ask(string text, MessageBoxButtons buttons, string caption)
		{
			return MessageBox.Show(text, caption, buttons, MessageBoxIcon.Question);
		}

		/// <summary>
		/// Loads an image embedded in the program. Returns null when there is none.
		/// </summary>
		public static Image LoadResourceImage(string name)
		{
			return LoadResourceImage(Assembly.GetExecutingAssembly(), name);
		}

		/// <summary>
		/// Loads the manifest resource of an assembly whose name is the given name or ends with
		/// "." and the name (case ignored). Returns null when absent or not an image.
		/// </summary>
		public static Image LoadResourceImage(Assembly asm, string name)
		{
			if (asm == null || string.IsNullOrEmpty(name))
				return null;
			try
			{
				foreach (string res in asm.GetManifestResourceNames())
				{
					if (!res.Equals(name, StringComparison.OrdinalIgnoreCase)
						&& !res.EndsWith("." + name, StringComparison.OrdinalIgnoreCase))
						continue;
					using (Stream s = asm.GetManifestResourceStream(res))
					{
						if (s == null)
							continue;
						// a copy, because an image read from a stream needs the stream kept open
						using (Image img = Image.FromStream(s))
							return new Bitmap(img);
					}
				}
			}
			catch (Exception)
			{
				// dynamic assemblies and data that is not an image give no image
			}
			return null;
		}

		/// <summary>
		/// Puts a "template*report" entry first in the recent-reports list, drops its repeats,
		/// keeps at most cMaxRecentFilesCount entries and saves the list. An entry without both a
		/// template and a report is ignored, because the start code splits every entry at '*'.
		/// </summary>
		public static void AddRecentReports(string entry, ArrayList list)
		{
			if (entry == null)
				return;
			int pos = entry.IndexOf('*');
			if (pos <= 0 || pos == entry.Length - 1)
				return;
			if (list == null)
				list = new ArrayList();

			for (int i = list.Count - 1; i >= 0; i--)
			{
				if (string.Equals(list[i] as string, entry, StringComparison.Ordinal))
					list.RemoveAt(i);
			}
			list.Insert(0, entry);
			while (list.Count > cMaxRecentFilesCount)
				list.RemoveAt(list.Count - 1);

			AppSettings.SaveList(AppGlobal.recentReports, list, false);
		}
	}
}
