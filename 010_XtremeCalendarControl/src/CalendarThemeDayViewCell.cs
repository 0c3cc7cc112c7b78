/*
 * Groups the day view cell theme into one hatch color plus separate color sets for work and
 * non-work cells, and both sets use the same colors interface.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[Guid("C0DE1850-DAFB-4FE2-9F7D-DE114E7F7804")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface CalendarThemeDayViewCell
	{
		[ComAliasName("stdole.OLE_COLOR")]
		[DispId(1)]
		uint HatchBrushColorDyn
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			set;
		}
		/// <summary>
		/// Read-only: there is no setter, so a cell's colors change by setting properties on the
		/// returned object rather than by replacing it.
		/// </summary>
		[DispId(10)]
		CalendarThemeDayViewCellColors WorkCell
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(10)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		[DispId(11)]
		CalendarThemeDayViewCellColors NonWorkCell
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(11)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}
}
