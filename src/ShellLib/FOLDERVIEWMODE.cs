/*
 * Lists the folder view modes. FVM_FIRST is 0, so FVM_ICON through FVM_THUMBSTRIP run from 1 to 7.
 */
namespace ShellLib
{
	public enum FOLDERVIEWMODE
	{
		FVM_NONE = -1,
		FVM_FIRST,
		FVM_ICON = 1,
		FVM_SMALLICON,
		FVM_LIST,
		FVM_DETAILS,
		FVM_THUMBNAIL,
		FVM_TILE,
		FVM_THUMBSTRIP,
		FVM_LAST = 8
	}
}
