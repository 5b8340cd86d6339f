using System.Runtime.InteropServices;

namespace ShellLib
{
	/// <summary>
	/// The native OLEMENUGROUPWIDTHS: six menu group widths.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct OleMenuGroupWidths
	{
		[MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
		public int[] width;
	}
}
