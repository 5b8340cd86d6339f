/*
 * Declares the COM interface IOleWindow by its IID; with PreserveSig each method returns its
 * HRESULT instead of throwing.
 */
using System;
using System.Runtime.InteropServices;

namespace ShellLib
{
	[ComImport]
	[Guid("00000114-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IOleWindow
	{
		[PreserveSig]
		HRESULT GetWindow(out IntPtr phwnd);

		[PreserveSig]
		HRESULT ContextSensitiveHelp([In] bool fEnterMode);
	}
}
