/*
 * Declares the site that receives a filter object, passed as IUnknown.
 */
using System;
using System.Runtime.InteropServices;

namespace ShellLib
{
	[ComImport]
	[Guid("C0A651F5-B48B-11d2-B5ED-006097C686F6")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IFolderFilterSite
	{
		[PreserveSig]
		int SetFilter([MarshalAs(UnmanagedType.Interface)] object punk);
	}
}
