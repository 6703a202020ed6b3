// Stands in for the host program that starts SpecPrint (the SIF program: it writes PSwin4.ini and
// the SIF to print, starts SpecPrint and waits for its notice that SpecPrint's window closed).
// The host is absent here, so the notice is only recorded: a counter a test can read, and a line
// appended to a log file.
using System;
using System.IO;

namespace LanleVel.Host
{
	public static class SpecPrintHost
	{
		static int _closedCount;

		/// <summary>
		/// How many close notices arrived in this process.
		/// </summary>
		public static int ClosedCount
		{
			get { return _closedCount; }
		}

		/// <summary>
		/// The file each notice is appended to: SpecPrintHost.log beside PSwin4.ini
		/// (CommonApplicationData\LanleVel).
		/// </summary>
		static readonly string LogFile = Path.Combine(Path.Combine(
			Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "LanleVel"), "SpecPrintHost.log");

		/// <summary>
		/// Receives SpecPrint's notice that its window closed.
		/// </summary>
		public static void SpecPrintClosed(string function)
		{
			_closedCount++;
			try
			{
				File.AppendAllText(LogFile, string.Format("{0:yyyy-MM-dd HH:mm:ss} SpecPrint closed (Function {1})\n",
					DateTime.Now, function));
			}
			catch (IOException)
			{
			}
			catch (UnauthorizedAccessException)
			{
			}
		}
	}
}
