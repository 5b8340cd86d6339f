/*
 * Pairs a folder view mode with folder flags into one settings value.
 */
namespace ShellLib
{
	public struct FOLDERSETTINGS
	{
		public FOLDERVIEWMODE ViewMode;

		public FOLDERFLAGS fFlags;
	}
}
