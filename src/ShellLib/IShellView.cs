using System;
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
		[PreserveSig]
		new HRESULT GetWindow(out IntPtr phwnd);

		[PreserveSig]
		new HRESULT ContextSensitiveHelp([In] bool fEnterMode);

		[PreserveSig]
		HRESULT TranslateAccelerator([In] ref Message pmsg);

		[PreserveSig]
		HRESULT EnableModeless([In] bool fEnable);

		[PreserveSig]
		HRESULT UIActivate([In] int uState);

		[PreserveSig]
		HRESULT Refresh();

		[PreserveSig]
		HRESULT CreateViewWindow([In] IShellView psvPrevious, [In] ref FOLDERSETTINGS pfs, [In] IShellBrowser psb, [In] IntPtr prcView, out IntPtr phWnd);

		[PreserveSig]
		HRESULT DestroyViewWindow();

		[PreserveSig]
		HRESULT GetCurrentInfo(out FOLDERSETTINGS pfs);

		[PreserveSig]
		HRESULT AddPropertySheetPages([In] int dwReserved, [In] AddPropsheetPage pfn, [In] IntPtr lparam);

		[PreserveSig]
		HRESULT SaveViewState();

		[PreserveSig]
		HRESULT SelectItem([In] IntPtr pidlItem, [In] int uFlags);

		[PreserveSig]
		HRESULT GetItemObject([In] int uItem, [In] ref Guid riid, out IntPtr ppv);
	}
}
