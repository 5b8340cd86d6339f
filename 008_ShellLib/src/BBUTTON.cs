using System;
using System.Runtime.InteropServices;

namespace ShellLib
{
	/// <summary>
	/// The native TBBUTTON: one toolbar button.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct BBUTTON
	{
		public int iBitmap;
		public int idCommand;
		public byte fsState;
		public byte fsStyle;
		public short bReserved;
		public IntPtr dwData;
		public IntPtr iString;
	}
}
