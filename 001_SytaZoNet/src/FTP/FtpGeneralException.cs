using System;

namespace SytaZo.Net.FTP
{
	/// <summary>
	/// An FTP server's error reply.
	/// </summary>
	public class FtpGeneralException : Exception
	{
		public FtpGeneralException(string message) : base(message)
		{
		}
	}
}
