namespace ProjectSpecPrint
{
	/// <summary>
	/// Horizontal text alignment: the column index in MainForm's text-align matrix.
	/// </summary>
	public enum TextHorzAlign
	{
		Left = 0,
		Center = 1,
		Right = 2,
		Justify = 3
	}

	/// <summary>
	/// Vertical text alignment: the row index in MainForm's text-align matrix.
	/// </summary>
	public enum TextVertAlign
	{
		Top = 0,
		Bottom = 1,
		Middle = 2
	}
}
