/*
 * Provides four font-and-color styles for header text, one for each state: normal, selected,
 * today, and today while selected. Each getter is read-only and returns a CalendarThemeFontColor
 * whose Font and Color are set in place.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("C0DE1850-30A0-4AF5-9239-8518F134FF44")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface CalendarThemeHeaderText
	{
		[DispId(1)]
		CalendarThemeFontColor Normal
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(1)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		[DispId(2)]
		CalendarThemeFontColor Selected
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(2)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		[DispId(3)]
		CalendarThemeFontColor Today
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(3)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		/// <summary>
		/// DispIds run 1 to 4 in the same order as the states, and dispatch binds by these ids
		/// rather than by the property names.
		/// </summary>
		[DispId(4)]
		CalendarThemeFontColor TodaySelected
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(4)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}
}
