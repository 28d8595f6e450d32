/*
 * Declares socket log entry kinds and the log event handler signature.
 */
namespace SytaZo.Net
{
	public enum SocketLogEntryType
	{
		ReadFromRemoteEP		=	0,
		SendToRemoteEP			=	1,
		FreeText				=	2
	}

	public delegate void LogEventHandler(object sender, Log_EventArgs e);
}
