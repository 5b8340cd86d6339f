using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace ShellLib
{
	/// <summary>
	/// Declarations mirror the native vtable order, the IOleWindow slots first: interop lays out no
	/// slots of a base interface, so they are declared again here. Reordering or removing a member
	/// shifts every later call. PreserveSig hands back the native HRESULT as it is.
	/// </summary>
	[ComImport]
	[Guid("000214E2-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IShellBrowser : IOleWindow
	{
		[PreserveSig]
		new HRESULT GetWindow(out IntPtr phwnd);

		[PreserveSig]
		new HRESULT ContextSensitiveHelp([In] bool fEnterMode);

		[PreserveSig]
		HRESULT InsertMenusSB([In] IntPtr hmenuShared, [In] [Out] ref OleMenuGroupWidths lpMenuWidths);

		[PreserveSig]
		HRESULT SetMenuSB([In] IntPtr hmenuShared, [In] IntPtr holemenuRes, [In] IntPtr hwndActiveObject);

		[PreserveSig]
		HRESULT RemoveMenusSB([In] IntPtr hmenuShared);

		[PreserveSig]
		HRESULT SetStatusTextSB([MarshalAs(UnmanagedType.BStr)] [In] string pszStatusText);

		[PreserveSig]
		HRESULT EnableModelessSB([In] bool fEnable);

		[PreserveSig]
		HRESULT TranslateAcceleratorSB([In] ref Message pmsg, [In] short wID);

		/// <summary>
		/// wFlags carries browse flags that control how and where pidl is opened.
		/// </summary>
		[PreserveSig]
		HRESULT BrowseObject([In] IntPtr pidl, [In] int wFlags);

		[PreserveSig]
		HRESULT GetViewStateStream([In] int grfMode, out IntPtr ppStrm);

		[PreserveSig]
		HRESULT GetControlWindow([In] int id, out IntPtr phwnd);

		[PreserveSig]
		HRESULT SendControlMsg([In] int id, [In] int uMsg, [In] int wParam, [In] IntPtr lParam, ref IntPtr pret);

		[PreserveSig]
		HRESULT QueryActiveShellView(ref IShellView ppshv);

		[PreserveSig]
		HRESULT OnViewWindowActive([In] IShellView pshv);

		[PreserveSig]
		HRESULT SetToolbarItems([In] ref TBBUTTON lpButtons, [In] int nButtons, [In] int uFlags);
	}
}
