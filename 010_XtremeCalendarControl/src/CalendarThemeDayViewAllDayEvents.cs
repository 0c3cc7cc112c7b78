/*
 * Exposes the colors of a calendar theme's all-day events area in the day view as a COM dispatch
 * interface. Each property's getter and setter share one DispId, so both reach the same dispatch
 * member.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("C0DE1850-6F1D-4C02-A40B-406110635842")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface CalendarThemeDayViewAllDayEvents
	{
		/// <summary>
		/// OLE_COLOR holds 0x00BBGGRR, so pure red is 0x000000FF.
		/// </summary>
		[ComAliasName("stdole.OLE_COLOR")]
		[DispId(1)]
		uint BackgroundColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			set;
		}
		[ComAliasName("stdole.OLE_COLOR")]
		[DispId(2)]
		uint SelectedBackgroundColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			set;
		}
		[ComAliasName("stdole.OLE_COLOR")]
		[DispId(3)]
		uint BottomBorderColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			set;
		}
	}
}
