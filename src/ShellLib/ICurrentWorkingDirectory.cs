/*
 * Declares the COM interface that reads and sets a working directory path as a wide string.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace ShellLib
{
	[ComImport]
	[Guid("91956D21-9276-11D1-921A-006097DF5BD4")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface ICurrentWorkingDirectory
	{
		/// <summary>
		/// The StringBuilder must have at least cchSize characters of capacity, or native code may
		/// write past it.
		/// </summary>
		[PreserveSig]
		int GetDirectory([MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwzPath, uint cchSize);

		[PreserveSig]
		int SetDirectory([MarshalAs(UnmanagedType.LPWStr)] string pwzPath);
	}
}
