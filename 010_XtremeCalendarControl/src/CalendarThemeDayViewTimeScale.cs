/*
 * Themes the day view's time scale column with four settable values (background, line and now-line
 * colors, and a ShowMinutes flag) and six read-only sub-objects for the now-line gradient, caption
 * and time texts, and the height formula. Settable values use DispIds 1 to 4, and the sub-objects
 * use 10 to 15. The sub-objects are changed by setting properties on what their getters return.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("C0DE1850-DC4C-4B93-9AA1-9AB57D420EDF")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface CalendarThemeDayViewTimeScale
	{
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
		[DispId(2)]
		[ComAliasName("stdole.OLE_COLOR")]
		uint LineColor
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
		uint NowLineColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			set;
		}
		[DispId(4)]
		bool ShowMinutes
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(4)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(4)]
			set;
		}
		[DispId(10)]
		CalendarThemeColorGradient NowLineBackground
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(10)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		/// <summary>
		/// Caption, AmPmText, TimeTextSmall and TimeTextBigBase all return the same font-and-color
		/// interface, so each text style is tuned by setting Font and Color on its own returned
		/// object.
		/// </summary>
		[DispId(11)]
		CalendarThemeFontColor Caption
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(11)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		[DispId(12)]
		CalendarThemeFontColor AmPmText
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(12)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		[DispId(13)]
		CalendarThemeFontColor TimeTextSmall
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(13)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		[DispId(14)]
		CalendarThemeFontColor TimeTextBigBase
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(14)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
		/// <summary>
		/// Returns the object holding the three integers Multiplier, Divisor and Constant. Nothing
		/// here shows how those values combine into a height.
		/// </summary>
		[DispId(15)]
		CalendarThemeFormulaMulDivC HeightFormula
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(15)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}
}
