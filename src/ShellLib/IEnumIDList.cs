/*
 * Declares the COM enumerator that hands out item ID list pointers one batch at a time.
 */
using System;
using System.Runtime.InteropServices;

namespace ShellLib
{
	[ComImport]
	[Guid("000214F2-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IEnumIDList
	{
		/// <summary>
		/// rgelt is a single pointer, so callers should pass celt 1 and stop when the returned
		/// HRESULT is not S_OK.
		/// </summary>
		[PreserveSig]
		int Next(int celt, ref IntPtr rgelt, out int pceltFetched);

		void Skip(int celt);

		void Reset();

		void Clone(ref IEnumIDList ppenum);
	}
}
