/*
 * Declares a COM dispatch interface for a resource image set. LoadFromFile takes a DLL name and an
 * INI name, and both names can be read back through getters only. GetColor looks up a color by
 * section and key.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[Guid("C0DE1850-FDDA-45CE-BBFB-C5E3EE3C4E7B")]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface ResourceImages
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		bool LoadFromFile([MarshalAs(UnmanagedType.BStr)] string DllFileName, [MarshalAs(UnmanagedType.BStr)] string IniFileName);

		[DispId(2)]
		string DllFileName { [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig), DispId(2)] [return: MarshalAs(UnmanagedType.BStr)] get; }

		[DispId(3)]
		string IniFileName { [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig), DispId(3)] [return: MarshalAs(UnmanagedType.BStr)] get; }

		/// <summary>
		/// The uint result carries the ComAliasName stdole.OLE_COLOR, so the type library sees a
		/// color type while managed code receives the raw 32-bit value.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		[return: ComAliasName("stdole.OLE_COLOR")]
		uint GetColor([MarshalAs(UnmanagedType.BStr)] string Section, [MarshalAs(UnmanagedType.BStr)] string KeyName);
	}
}
