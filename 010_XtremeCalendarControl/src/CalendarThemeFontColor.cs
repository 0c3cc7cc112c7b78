/*
 * Pairs a font with an OLE_COLOR for one text style of the theme. StdFont comes from the stdole
 * library, so callers pass an OLE font object rather than a System.Drawing.Font.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using stdole;

namespace XtremeCalendarControl
{

	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("C0DE1850-8ABD-48E2-B1E9-8D82859D6EC6")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface CalendarThemeFontColor
	{
		[DispId(1)]
		StdFont Font
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			set;
		}
		[DispId(2)]
		[ComAliasName("stdole.OLE_COLOR")]
		uint Color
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
