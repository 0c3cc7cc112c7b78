/*
 * Supplies read-only details about one day view cell: its view group, index, start time, selection
 * state and whether it is a work cell. Each value is fetched from the COM object on each read.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("C0DE1850-83F7-4448-A641-50676DC87C35")]
	public interface CalendarThemeDayViewCellParams
	{
		[DispId(10)]
		CalendarViewGroup ViewGroup
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(10)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		[DispId(11)]
		int Index
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(11)]
			get;
		}
		/// <summary>
		/// BeginTime comes back already converted to a .NET DateTime by dispatch marshaling.
		/// </summary>
		[DispId(12)]
		DateTime BeginTime
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(12)]
			get;
		}
		[DispId(13)]
		bool Selected
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(13)]
			get;
		}
		/// <summary>
		/// WorkCell here is a bool, unlike the WorkCell colors object on CalendarThemeDayViewCell,
		/// which shares the name but not the type.
		/// </summary>
		[DispId(14)]
		bool WorkCell
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(14)]
			get;
		}
	}
}
