using System;
using System.Net.Sockets;

namespace SytaZo.Net {
	/// <summary>
	/// ReadReplyCode class
	/// </summary>
	public enum ReadReplyCode
	{
		Ok					=	0,
		TimeOut				=	1,
		LengthExceeded		=	2, 
		SocketClosed		=	3,
		UnKnownError		=	4
	}

	
	/// <summary>
	/// SocketCallBackResult class
	/// </summary>
	public enum SocketCallBackResult
	{
		Ok					=	0,
		/// <summary>
		/// Numbering differs from ReadReplyCode, where LengthExceeded is 2; map between them by
		/// name, not integer cast.
		/// </summary>
		LengthExceeded		=	1, 
		SocketClosed		=	2,
		Exception		    =	3
	}
	
	
	/// <summary>
	/// User callback procedure
	/// </summary>
	public delegate void SocketCallBack(SocketCallBackResult result, long count, Exception x, object tag);
}
