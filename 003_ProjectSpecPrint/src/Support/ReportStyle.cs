using System;
using System.Drawing;
using C1.C1Report;

namespace ProjectSpecPrint
{
	/// <summary>
	/// A look for reports: a font and the colours of the title (report header), the column
	/// headings (page header), the detail and the footers. Apply sets the report's default font,
	/// its sections' back colours and the fonts and colours of its fields.
	/// </summary>
	public class ReportStyle
	{
		/// <summary>
		/// The style for new reports. Callers skip null entries.
		/// </summary>
		public static readonly ReportStyle[] StyleList =
		{
			new ReportStyle("Example", "Arial", 16, Color.Navy, Color.White, Color.White, Color.SteelBlue, Color.Black, Color.DimGray, Color.SteelBlue),
		};

		readonly string _fontName;
		readonly float _titleSize;
		readonly Color _titleFore, _titleBack, _headingFore, _headingBack, _detailFore, _footerFore, _lineColor;

		public ReportStyle(string name, string fontName, float titleSize, Color titleFore, Color titleBack,
			Color headingFore, Color headingBack, Color detailFore, Color footerFore, Color lineColor)
		{
			Name = name;
			_fontName = fontName;
			_titleSize = titleSize;
			_titleFore = titleFore;
			_titleBack = titleBack;
			_headingFore = headingFore;
			_headingBack = headingBack;
			_detailFore = detailFore;
			_footerFore = footerFore;
			_lineColor = lineColor;
		}

		public string Name { get; private set; }

		public void Apply(C1Report report)
		{
			if (report == null)
				return;
			if (report.Font != null)
				report.Font.Name = _fontName;

			foreach (SectionTypeEnum type in Enum.GetValues(typeof(SectionTypeEnum)))
			{
				Section s = report.Sections[type];
				if (s != null)
					s.BackColor = type == SectionTypeEnum.Header ? _titleBack
						: type == SectionTypeEnum.PageHeader ? _headingBack : Color.White;
			}

			foreach (Field f in report.Fields)
			{
				// lines and boxes take the line colour; pictures and subreports keep their look
				if (f.BorderStyle != BorderStyleEnum.Transparent || f.LineSlant != LineSlantEnum.NoSlant)
					f.BorderColor = _lineColor;
				if (f.Picture != null || f.Subreport != null)
					continue;
				if (f.Font == null)
					f.Font = new FontHolder();
				f.Font.Name = _fontName;
				switch (f.Section)
				{
					case SectionTypeEnum.Header:
						f.Font.Size = _titleSize;
						f.Font.Bold = true;
						f.ForeColor = _titleFore;
						break;
					case SectionTypeEnum.PageHeader:
						f.Font.Bold = true;
						f.ForeColor = _headingFore;
						break;
					case SectionTypeEnum.Detail:
						f.ForeColor = _detailFore;
						break;
					default:
						f.Font.Italic = true;
						f.ForeColor = _footerFore;
						break;
				}
			}
		}

		public override string ToString()
		{
			return Name;
		}
	}
}
