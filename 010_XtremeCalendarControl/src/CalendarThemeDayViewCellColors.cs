/*
 * Holds the four OLE_COLOR settings of one kind of day view cell. It is reached from the WorkCell
 * and NonWorkCell getters, so one interface serves both cell kinds with separate values.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[Guid("C0DE1850-3F5C-4896-B16D-898F1CB5019F")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface CalendarThemeDayViewCellColors
	{
		[DispId(1)]
		[ComAliasName("stdole.OLE_COLOR")]
		uint BackgroundColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			set;
		}
		/// <summary>
		/// BorderBottomInHourColor (DispId 2) and BorderBottomHourColor (DispId 3) differ only by
		/// "In". Keep each DispId paired with the right name, since dispatch binds by id and not by
		/// name.
		/// </summary>
		[DispId(2)]
		[ComAliasName("stdole.OLE_COLOR")]
		uint BorderBottomInHourColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			set;
		}
		[DispId(3)]
		[ComAliasName("stdole.OLE_COLOR")]
		uint BorderBottomHourColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			set;
		}
		[ComAliasName("stdole.OLE_COLOR")]
		[DispId(4)]
		uint SelectedColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(4)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(4)]
			set;
		}
	}
}
