/*
 * Holds three read/write integers, Multiplier, Divisor and Constant, as returned by the time
 * scale's HeightFormula getter. The interface only stores them and does no arithmetic itself, so
 * how they combine is decided by the COM object.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[Guid("C0DE1850-B877-419C-9442-B7F82282A2B0")]
	public interface CalendarThemeFormulaMulDivC
	{
		[DispId(1)]
		int Multiplier
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			set;
		}
		[DispId(2)]
		int Divisor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			set;
		}
		[DispId(3)]
		int Constant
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
