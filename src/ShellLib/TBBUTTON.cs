/*
 * Mirrors one native toolbar button for marshalling; Sequential layout keeps the fields in
 * declaration order, with pointer-sized dwData and iString.
 */
using System;
using System.Runtime.InteropServices;

namespace ShellLib
{
	/// <summary>
	/// One toolbar button.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct TBBUTTON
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
