namespace ShellLib
{
	/// <summary>
	/// Shell declarations. SHCNE names the kinds of shell change notices, with their Windows values.
	/// </summary>
	public class ShellApi
	{
		public enum SHCNE
		{
			SHCNE_RENAMEITEM = 0x1,
			SHCNE_CREATE = 0x2,
			SHCNE_DELETE = 0x4,
			SHCNE_MKDIR = 0x8,
			SHCNE_RMDIR = 0x10,
			SHCNE_UPDATEDIR = 0x1000,
			SHCNE_UPDATEITEM = 0x2000,
			SHCNE_RENAMEFOLDER = 0x20000
		}
	}
}
