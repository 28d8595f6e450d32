namespace SytaZo.Net 
{
	/// <summary>
	/// CodePage class : contains supported code page,
	/// </summary>
	public enum CodePage
	{
		/// <summary>
		/// Values are Windows code page numbers, as Encoding.GetEncoding accepts.
		/// </summary>
		Big5			= 950,
		GB2312			= 936,
		Shift_JIS		= 932,
		UTF8			= 65001,

	}
}
