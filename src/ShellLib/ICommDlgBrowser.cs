/*
 * Declares the callbacks that a shell view makes to a common dialog host to filter items, handle
 * the default command and report state changes.
 */
using System;
using System.Runtime.InteropServices;

namespace ShellLib
{
	[ComImport]
	[Guid("000214F1-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface ICommDlgBrowser
	{
		/// <summary>
		/// PreserveSig makes returning S_FALSE differ from S_OK without throwing.
		/// </summary>
		[PreserveSig]
		HRESULT IncludeObject([In] IShellView ppshv, [In] IntPtr pidl);

		[PreserveSig]
		HRESULT OnDefaultCommand([In] IShellView ppshv);

		[PreserveSig]
		HRESULT OnStateChange([In] IShellView ppshv, [In] CDBOSC uChange);
	}
}
