using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace ShellLib
{
	/// <summary>
	/// PreserveSig keeps the native return values, since these methods do not return HRESULTs.
	/// </summary>
	[Guid("00000002-0000-0000-C000-000000000046")]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IMalloc
	{
		/// <summary>
		/// Returns zero when the allocation fails.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig)]
		IntPtr Alloc(uint cb);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		IntPtr Realloc(IntPtr pv, uint cb);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		void Free(IntPtr pv);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		uint GetSize(IntPtr pv);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		short DidAlloc(IntPtr pv);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		void HeapMinimize();
	}
}
