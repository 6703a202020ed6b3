using System;
using C1.C1Report;
using ProjectSpecPrint.Util;

namespace ProjectSpecPrint
{
	/// <summary>
	/// The fields of the Common Fields menu. The menu's items are named by Infos; the chosen
	/// item's text reaches SetupField as the info.
	/// </summary>
	public static class CommonFields
	{
		public const string ItemLineNumber = "Item Line Number";
		public const string PageNumber = "Page Number";
		public const string TotalPages = "Total Pages";
		public const string PageNofM = "Page N of M";
		public const string Date = "Date";
		public const string Time = "Time";
		public const string DateAndTime = "Date and Time";

		/// <summary>
		/// The Common Fields menu's items, in menu order.
		/// </summary>
		public static readonly string[] Infos = { ItemLineNumber, PageNumber, TotalPages, PageNofM, Date, Time, DateAndTime };

		/// <summary>
		/// Sets up a newly created field for the chosen info. The item line number is named
		/// AppGlobal.ItemLineNumber, because the item scripts refer to it by that name, and the
		/// two item scripts are appended to the Header and Detail OnFormat unless already there.
		/// Any other info is taken as an expression for a calculated field.
		/// </summary>
		public static void SetupField(C1Report report, ref Field field, string info, string headerScript, string detailScript)
		{
			if (field == null || string.IsNullOrEmpty(info))
				return;

			field.Calculated = true;
			field.Format = null;
			if (Is(info, ItemLineNumber))
			{
				field.Name = AppGlobal.ItemLineNumber;
				field.Tag = AppGlobal.ItemLineTag;
				field.Text = "#";
				field.Calculated = false;
				field.Align = FieldAlignEnum.RightTop;
				if (report != null)
				{
					AppendScript(report.Sections.Header, headerScript);
					AppendScript(report.Sections.Detail, detailScript);
				}
			}
			else if (Is(info, PageNumber))
				field.Text = "Page";
			else if (Is(info, TotalPages))
				field.Text = "Pages";
			else if (Is(info, PageNofM))
				field.Text = "\"Page \" & [Page] & \" of \" & [Pages]";
			else if (Is(info, Date))
				SetNow(field, "Long Date");
			else if (Is(info, Time))
				SetNow(field, "Long Time");
			else if (Is(info, DateAndTime))
				SetNow(field, "General Date");
			else
				field.Text = info;
		}

		static bool Is(string info, string name)
		{
			return string.Equals(info.Trim(), name, StringComparison.OrdinalIgnoreCase);
		}

		static void SetNow(Field field, string format)
		{
			field.Text = "Now()";
			field.Format = format;
		}

		static void AppendScript(Section section, string script)
		{
			if (section == null || string.IsNullOrEmpty(script))
				return;
			string current = section.OnFormat ?? string.Empty;
			if (current.Contains(script))
				return;
			if (current.Length > 0 && !current.EndsWith("\n"))
				current += "\r\n";
			section.OnFormat = current + script;
		}
	}
}
