using System;

namespace ShellLib
{
	/// <summary>
	/// What a shell change notice tells: its kind.
	/// </summary>
	public struct NotifyInfos
	{
		public ShellApi.SHCNE Notification;

		public NotifyInfos(ShellApi.SHCNE notification)
		{
			Notification = notification;
		}
	}

	/// <summary>
	/// Arguments of a shell change notice.
	/// </summary>
	public class NotifyEventArgs : EventArgs
	{
		public NotifyInfos infos;

		public NotifyEventArgs(NotifyInfos infos)
		{
			this.infos = infos;
		}
	}
}
