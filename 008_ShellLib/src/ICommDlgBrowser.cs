using System;
using System.Runtime.InteropServices;

namespace ShellLib
{
	/// <summary>
	/// IncludeObject is asked once per item; S_OK keeps the item in the view, S_FALSE hides it.
	/// </summary>
	public interface ICommDlgBrowser
	{
		HRESULT IncludeObject([In] IShellView ppshv, [In] ref IntPtr pidl);

		HRESULT OnDefaultCommand([In] IShellView ppshv);

		HRESULT OnStateChange([In] IShellView ppshv, [In] CDBOSC uChange);
	}
}
