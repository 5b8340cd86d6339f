/*
 * Declares the callback signature that receives property sheet pages one by one, with a
 * caller-supplied value.
 */
using System;

namespace ShellLib
{
	public delegate bool AddPropsheetPage(IntPtr Sheet, IntPtr lParam);
}
