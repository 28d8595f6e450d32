using System;
using System.Text;
using System.Net.Sockets;

namespace SytaZo.Net.FTP.Client
{                                                                                       
    /// <summary>
    /// Reports a message.
    /// </summary>
    public delegate void GotMsg(string strMsg);

    /// <summary>
    /// Reports progress of upload and download.
    /// </summary>
    public delegate void Progress(string  Reply);

	/// <summary>
	/// Ascii is zero, so an unset TransferMode field defaults to Ascii.
	/// </summary>
	internal enum TransferMode
	{
		Ascii = 0,
		Binary = 1
	}
}
