/*
 * Declares the COM task allocator, whose methods allocate, resize, free and measure native memory
 * blocks.
 */
using System;
using System.Runtime.InteropServices;

namespace ShellLib
{
	[Guid("00000002-0000-0000-C000-000000000046")]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IMalloc
	{
		[PreserveSig]
		IntPtr Alloc(uint cb);

		[PreserveSig]
		IntPtr Realloc(IntPtr pv, uint cb);

		/// <summary>
		/// Any block returned by Alloc or Realloc must be freed through Free on the same allocator.
		/// </summary>
		[PreserveSig]
		void Free(IntPtr pv);

		[PreserveSig]
		uint GetSize(IntPtr pv);

		[PreserveSig]
		short DidAlloc(IntPtr pv);

		[PreserveSig]
		void HeapMinimize();
	}
}
