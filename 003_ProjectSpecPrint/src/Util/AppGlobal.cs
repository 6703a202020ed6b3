namespace ProjectSpecPrint.Util
{
	/// <summary>
	/// Names shared across the program: the lists kept in the settings file and the field name
	/// and tag of the item line number.
	/// </summary>
	public static class AppGlobal
	{
		// names of the lists kept by AppSettings
		public const string recentFiles = "recentfiles";               // template files opened lately
		public const string recentReports = "recentreports";           // "template*report" entries

		/// <summary>
		/// Name of the item line number field; the item scripts refer to it by this name.
		/// </summary>
		public const string ItemLineNumber = "Item";

		/// <summary>
		/// Tag of the item line number field, so it is not taken for a plain label.
		/// </summary>
		public const string ItemLineTag = "ItemLineNumber";

		/// <summary>
		/// Shared record counter used by RecordNumber.
		/// </summary>
		public static int RecNumber;
	}
}
