using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace ShellLib
{
	/// <summary>
	/// Declarations mirror the native vtable order, the IOleWindow slots first: interop lays out no
	/// slots of a base interface, so they are declared again here.
	/// </summary>
	[ComImport]
	[Guid("000214E3-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IShellView : IOleWindow
	{
		[MethodImpl(MethodImplOptions.PreserveSig)]
		new HRESULT GetWindow(out IntPtr phwnd);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		new HRESULT ContextSensitiveHelp([In] bool fEnterMode);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT TranslateAccelerator([In] ref Message pmsg);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT EnableModeless([In] bool fEnable);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT UIActivate([In] int uState);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT Refresh();

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT CreateViewWindow([In] IShellView psvPrevious, [In] ref FOLDERSETTINGS pfs, [In] IShellBrowser psb, [In] IntPtr prcView, out IntPtr phWnd);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT DestroyViewWindow();

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT GetCurrentInfo(out FOLDERSETTINGS pfs);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT AddPropertySheetPages([In] int dwReserved, [In] AddPropsheetPage pfn, [In] IntPtr lparam);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT SaveViewState();

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT SelectItem([In] IntPtr pidlItem, [In] int uFlags);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		HRESULT GetItemObject([In] int uItem, [In] ref Guid riid, out IntPtr ppv);
	}
}
