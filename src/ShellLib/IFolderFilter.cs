/*
 * Declares the filter that a folder host asks whether each item should be shown.
 */
using System;
using System.Runtime.InteropServices;

namespace ShellLib
{
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	[Guid("9CC22886-DC8E-11d2-B1D0-00C04F8EEB3E")]
	public interface IFolderFilter
	{
		/// <summary>
		/// ShouldShow returns an HRESULT; S_OK shows the item.
		/// </summary>
		[PreserveSig]
		int ShouldShow([MarshalAs(UnmanagedType.Interface)] object psf, IntPtr pidlFolder, IntPtr pidlItem);

		[PreserveSig]
		int GetEnumFlags([MarshalAs(UnmanagedType.Interface)] object psf, IntPtr pidlFolder, IntPtr phwnd, out uint pgrfFlags);
	}
}
