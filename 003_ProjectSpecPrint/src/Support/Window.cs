using System;
using ProjectSpecPrint.Util;

namespace ProjectSpecPrint
{
	/// <summary>
	/// Talks to the host program (the SIF program that starts SpecPrint).
	/// </summary>
	public static class Window
	{
		/// <summary>
		/// Tells the host program that SpecPrint's window has closed, so it can take over again.
		/// A host that cannot be told must not stop SpecPrint from closing.
		/// </summary>
		public static void closeSpecPrintWindow()
		{
			try
			{
				LanleVel.Host.SpecPrintHost.SpecPrintClosed(AppUtils.PrintFunction);
			}
			catch (Exception)
			{
			}
		}
	}
}
