using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace ShellLib
{
	[ComImport]
	[Guid("00000114-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IOleWindow
	{
		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT GetWindow(out IntPtr phwnd);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT ContextSensitiveHelp([In] bool fEnterMode);
	}
}
