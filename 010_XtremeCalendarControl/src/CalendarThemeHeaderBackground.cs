/*
 * Describes a header background built from a bitmap. BitmapID picks an image by integer id, and
 * BitmapBorders, a CalendarThemeRect, is read and written as a whole through DispId 2.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("C0DE1850-1165-4B99-ACB2-E5B472108A01")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface CalendarThemeHeaderBackground
	{
		[DispId(1)]
		int BitmapID
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			set;
		}
		[DispId(2)]
		CalendarThemeRect BitmapBorders
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			set;
		}
	}
}
