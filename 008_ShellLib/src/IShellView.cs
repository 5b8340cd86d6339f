using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace ShellLib
{
	/// <summary>
	/// Declarations mirror the native vtable order after the IOleWindow slots.
	/// </summary>
	[ComImport]
	[Guid("000214E3-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IShellView : IOleWindow
	{
		HRESULT TranslateAccelerator([In] ref Message pmsg);

		HRESULT EnableModeless([In] bool fEnable);

		HRESULT UIActivate([In] int uState);

		HRESULT Refresh();

		HRESULT CreateViewWindow([In] IShellView psvPrevious, [In] ref FOLDERSETTINGS pfs, [In] IShellBrowser psb, [In] IntPtr prcView, out IntPtr phWnd);

		HRESULT DestroyViewWindow();

		HRESULT GetCurrentInfo(out FOLDERSETTINGS pfs);

		HRESULT AddPropertySheetPages([In] int dwReserved, [In] AddPropsheetPage pfn, [In] IntPtr lparam);

		HRESULT SaveViewState();

		HRESULT SelectItem([In] IntPtr pidlItem, [In] int uFlags);

		HRESULT GetItemObject([In] int uItem, [In] ref Guid riid, out IntPtr ppv);
	}
}
