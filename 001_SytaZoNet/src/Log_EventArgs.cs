using System;

namespace SytaZo.Net
{
	/// <summary>
	/// Carries one log entry to a LogEventHandler.
	/// </summary>
	public class Log_EventArgs : EventArgs
	{
	}
}
