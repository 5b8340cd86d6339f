using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace ShellLib
{
	/// <summary>
	/// Declarations mirror the native vtable order after the IOleWindow slots, so reordering or
	/// removing a member shifts every later call.
	/// </summary>
	[ComImport]
	[Guid("000214E2-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IShellBrowser : IOleWindow
	{
		HRESULT InsertMenusSB([In] IntPtr hmenuShared, [In] [Out] ref OleMenuGroupWidths lpMenuWidths);

		HRESULT SetMenuSB([In] IntPtr hmenuShared, [In] IntPtr holemenuRes, [In] IntPtr hwndActiveObject);

		HRESULT RemoveMenusSB([In] IntPtr hmenuShared);

		HRESULT SetStatusTextSB([MarshalAs(UnmanagedType.BStr)] [In] string pszStatusText);

		HRESULT EnableModelessSB([In] bool fEnable);

		HRESULT TranslateAcceleratorSB([In] Message pmsg, [In] short wID);

		/// <summary>
		/// wFlags carries browse flags that control how and where pidl is opened.
		/// </summary>
		HRESULT BrowseObject([In] IntPtr pidl, [In] int wFlags);

		HRESULT GetViewStateStream([In] int grfMode, [Out] IntPtr ppStrm);

		HRESULT GetControlWindow([In] int id, [Out] IntPtr phwnd);

		HRESULT SendControlMsg([In] int id, [In] int uMsg, [In] int wParam, [In] IntPtr lParam, ref IntPtr pret);

		HRESULT QueryActiveShellView(ref IShellView ppshv);

		HRESULT OnViewWindowActive([In] ref IShellView pshv);

		HRESULT SetToolbarItems([In] BBUTTON lpButtons, [In] int nButtons, [In] int uFlags);
	}
}
