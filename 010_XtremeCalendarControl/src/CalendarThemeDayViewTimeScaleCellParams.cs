/*
 * Gives read-only details about one cell of the day view time scale: which scale, its index, its
 * start time and a minute count. Each is read through its own DispId, from 10 to 13.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[Guid("C0DE1850-386B-4219-A34C-9C6C99900B85")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface CalendarThemeDayViewTimeScaleCellParams
	{
		[DispId(10)]
		int TimeScale
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(10)]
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
		/// BeginTime arrives as a .NET DateTime converted from the COM date value by dispatch
		/// marshaling.
		/// </summary>
		[DispId(12)]
		DateTime BeginTime
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(12)]
			get;
		}
		[DispId(13)]
		int Minutes
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(13)]
			get;
		}
	}
}
