/*
 * Declares the hidden COM dispatch interface of a calendar caption bar. It is tied to a
 * CalendarControl and shaped by boolean visibility switches, colors, four border widths, a theme
 * and per-button titles. It reports a minimum width and height that callers can only read. A
 * caller binds it either with AttachToCalendar or by setting Calendar, and DetachFromCalendar
 * takes no argument. Every member is resolved by DispId through IDispatch, so each number must
 * equal the one in the native type library.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	/// <summary>
	/// FHidden keeps the interface out of object browsers, and FDispatchable marks it as callable
	/// through IDispatch.
	/// </summary>
	[Guid("C0DE1850-0C5A-4DEC-8140-3F8E7F3B1944")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden)]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface _DCalendarCaptionBar
	{
		/// <summary>
		/// The calendar crosses the COM boundary as an interface pointer, as the Interface
		/// marshaling states, not as a variant.
		/// </summary>
		[DispId(50)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void AttachToCalendar([MarshalAs(UnmanagedType.Interface)] CalendarControl Calendar);

		/// <summary>
		/// Takes no argument, so the caller never names which calendar is dropped.
		/// </summary>
		[DispId(51)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void DetachFromCalendar();

		/// <summary>
		/// Sets the title of one button, chosen by the integer iNumber, with the text marshaled as
		/// a BSTR.
		/// </summary>
		[DispId(54)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void ButtonTitle(int iNumber, [MarshalAs(UnmanagedType.BStr)] string sTitle);

		/// <summary>
		/// -552 is the standard AboutBox dispatch id used by ActiveX controls.
		/// </summary>
		[DispId(-552)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void AboutBox();
		// The caption bar's properties, as AxCalendarCaptionBar passes them through.
		[DispId(1)]
		bool ShowSwitchViewButtons { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(2)]
		bool ShowScrollDateButtons { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(3)]
		bool ShowDateLabel { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(4)]
		bool ShowExpandButton { [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		/// <summary>
		/// Colors travel as uint values aliased to stdole.OLE_COLOR rather than as
		/// System.Drawing.Color, so callers pass and receive raw 32-bit color values.
		/// </summary>
		[DispId(5)] [ComAliasName("stdole.OLE_COLOR")]
		uint BackgroundColor { [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(6)] [ComAliasName("stdole.OLE_COLOR")]
		uint BorderColor { [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		/// <summary>
		/// The four sides are separate int properties with DispIds 7 to 10, so setting a uniform
		/// border takes four assignments.
		/// </summary>
		[DispId(7)]
		int BorderWidthLeft { [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(8)]
		int BorderWidthTop { [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(9)]
		int BorderWidthRight { [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(10)]
		int BorderWidthBottom { [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(11)]
		bool ExpandButtonChecked { [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(12)]
		CalendarTheme VisualTheme { [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(13)]
		bool ShowTimelineButton { [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(14)]
		bool ShowMultiColumnsButton { [DispId(14), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(14), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		[DispId(15)]
		bool OneLineCaptionBar { [DispId(15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		/// <summary>
		/// Both gettable and settable, alongside the AttachToCalendar and DetachFromCalendar
		/// methods. The getter marshals the control back as an interface pointer.
		/// </summary>
		[DispId(49)]
		CalendarControl Calendar { [DispId(49), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; [DispId(49), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
		/// <summary>
		/// MinWidth and MinHeight have only getters, so they report a size and cannot be assigned.
		/// </summary>
		[DispId(52)]
		int MinWidth { [DispId(52), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
		[DispId(53)]
		int MinHeight { [DispId(53), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
		/// <summary>
		/// Its DispId lies far above every other id in this interface, but like them it must match
		/// the native number exactly.
		/// </summary>
		[DispId(10002000)]
		bool ReCreateReparented { [DispId(10002000), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(10002000), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
	}
}
