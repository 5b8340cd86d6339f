/*
 * Lists the state changes a shell view can report to a common dialog browser.
 */
namespace ShellLib
{
	public enum CDBOSC
	{
		SETFOCUS,
		KILLFOCUS,
		SELCHANGE,
		RENAME,
		STATECHANGE
	}
}
