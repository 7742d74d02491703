/*
 * Win32 User32 clipboard functions exposed through P/Invoke, with 14 as the CF_ENHMETAFILE format
 * id passed to SetClipboardData.
 */
using System;
using System.Runtime.InteropServices;

internal class ClipboardNative
{
	public const int EnhancedMetafileFormat = 14;

	public ClipboardNative()
	{
	}

	/// <summary>
	/// Win32 requires OpenClipboard before EmptyClipboard and SetClipboardData, and CloseClipboard
	/// afterwards.
	/// </summary>
	[DllImport("User32.dll", EntryPoint = "SetClipboardData")]
	public static extern IntPtr SetClipboardData(int format, IntPtr data);

	[DllImport("User32.dll", EntryPoint = "OpenClipboard")]
	public static extern bool OpenClipboard(IntPtr owner);

	[DllImport("User32.dll", EntryPoint = "CloseClipboard")]
	public static extern bool CloseClipboard();

	[DllImport("User32.dll", EntryPoint = "EmptyClipboard")]
	public static extern bool EmptyClipboard();

	[DllImport("User32.dll", EntryPoint = "GetClipboardOwner")]
	public static extern IntPtr GetClipboardOwner();
}
