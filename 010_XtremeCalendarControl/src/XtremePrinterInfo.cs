/*
 * Reports the selected printer's device name, driver name and port name as read-only properties on
 * a COM dispatch interface.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("C0DE1850-ED8F-4CE1-9E36-403876BEE557")]
	public interface XtremePrinterInfo
	{
		/// <summary>
		/// None of the three properties declares a setter. Each getter returns a native BSTR, which
		/// is marshaled back as a managed string.
		/// </summary>
		[DispId(1)]
		string DeviceName { [DispId(1), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] [return: MarshalAs(UnmanagedType.BStr)] get; }

		[DispId(2)]
		string DriverName { [DispId(2), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] [return: MarshalAs(UnmanagedType.BStr)] get; }

		[DispId(3)]
		string PortName { [DispId(3), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] [return: MarshalAs(UnmanagedType.BStr)] get; }
	}
}
