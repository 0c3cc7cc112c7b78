/*
 * Declares COM dispatch interfaces that let .NET code read and set the calendar control's Office
 * 2007 day-view theme as a tree. The day-view root hands out header, event, time-scale and day
 * objects. The day hands out a group, and the group hands out all-day, cell and single- and
 * multi-day event parts. Every call is late-bound through IDispatch, so each member is found at
 * run time by its DispId, not by its position in the interface. Leaves are colors, flags and
 * strings with get and set, while branches are get-only, so a caller walks down by getters and
 * then sets values on the object reached.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	/// <summary>
	/// The Guid is the interface identifier the runtime requests from the COM object, so it must
	/// match the one the control exposes, or the cast to this type fails.
	/// </summary>
	[ComImport, Guid("C0DE1850-EE51-4DE3-B820-D336E11621DF"), TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface CalendarThemeOffice2007DayView
	{
		/// <summary>
		/// DispIds are looked up per interface, so Header reusing 10 on the day and group
		/// interfaces does not clash. Changing a number here sends the call to whatever member the
		/// object has under the new number, or to none.
		/// </summary>
		[DispId(10)]
		CalendarThemeOffice2007Header Header
		{
			// MarshalAs(UnmanagedType.Interface) has the returned pointer wrapped in a
			// runtime-callable wrapper of the declared type, so the result is usable directly as a
			// CalendarThemeOffice2007Header.
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(10)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(11)]
		CalendarThemeOffice2007DayViewEvent Event
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(11)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(12)]
		CalendarThemeDayViewTimeScale TimeScale
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(12)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(13)]
		CalendarThemeOffice2007DayViewDay Day
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(13)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	/// <summary>
	/// Day-level settings are two border colors and a header flag, plus the header and group
	/// sub-objects reached by getters.
	/// </summary>
	[ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("C0DE1850-3A4B-4843-9DE3-36074189087B")]
	public interface CalendarThemeOffice2007DayViewDay
	{
		/// <summary>
		/// OLE_COLOR packs a color as 0x00BBGGRR, so pure red is 0x000000FF (255) and pure blue is
		/// 0x00FF0000 (16711680). A high byte of 0x80 names a system color index instead.
		/// System.Drawing.ColorTranslator.ToOle and FromOle convert to and from Color.
		/// </summary>
		[DispId(1)]
		[ComAliasName("stdole.OLE_COLOR")]
		uint BorderColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			set;
		}

		/// <summary>
		/// The uint is passed through as given, so no range check on the color happens on the .NET
		/// side.
		/// </summary>
		[DispId(2)]
		[ComAliasName("stdole.OLE_COLOR")]
		uint TodayBorderColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			set;
		}

		/// <summary>
		/// A bool on a dispatch interface travels as VARIANT_BOOL, where true is -1 and false is 0,
		/// and interop converts it both ways.
		/// </summary>
		[DispId(3)]
		bool UseOffice2003HeaderFormat
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			set;
		}

		[DispId(10)]
		CalendarThemeOffice2007Header Header
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(10)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Group is the step from the day to the cell, all-day and per-kind event parts below it.
		/// </summary>
		[DispId(11)]
		CalendarThemeOffice2007DayViewDayGroup Group
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(11)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	/// <summary>
	/// A group holds a left border color and the parts drawn inside it, each a separate sub-object
	/// fetched by getter.
	/// </summary>
	[ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("C0DE1850-3499-45E1-8413-2ACE5446F76F"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface CalendarThemeOffice2007DayViewDayGroup
	{
		[ComAliasName("stdole.OLE_COLOR")]
		[DispId(1)]
		uint BorderLeftColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			set;
		}

		[DispId(10)]
		CalendarThemeOffice2007Header Header
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(10)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// DispIds 11 to 14 carry on from Header's 10, one per sub-part. Because lookup is by
		/// number, the order in which members are listed does not matter.
		/// </summary>
		[DispId(11)]
		CalendarThemeDayViewAllDayEvents AllDayEvents
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(11)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(12)]
		CalendarThemeDayViewCell Cell
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(12)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// The multi-day and single-day parts have different interfaces. Only the multi-day one
		/// adds date-format strings and an arrow flag ahead of the shared gripper, style and icon
		/// members.
		/// </summary>
		[DispId(13)]
		CalendarThemeOffice2007DayViewEventMultiDay MultiDayEvent
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(13)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(14)]
		CalendarThemeOffice2007DayViewEventSingleDay SingleDayEvent
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(14)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	/// <summary>
	/// DispIds 100, 101 and 110 to 113 recur with the same meaning in the single- and multi-day
	/// event interfaces. CalendarThemeOffice2007Event keeps only 100, 101, 110 and 111.
	/// </summary>
	[ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("C0DE1850-4B52-48B1-8936-57D56D0FC349")]
	public interface CalendarThemeOffice2007DayViewEvent
	{
		/// <summary>
		/// Gripper colors use the OLE_COLOR layout described on the day's BorderColor.
		/// </summary>
		[ComAliasName("stdole.OLE_COLOR")]
		[DispId(100)]
		uint GripperBorderColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(100)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(100)]
			set;
		}

		[ComAliasName("stdole.OLE_COLOR")]
		[DispId(101)]
		uint GripperBackgroundColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(101)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(101)]
			set;
		}

		/// <summary>
		/// Normal and Selected return the same type, so both states are styled through identical
		/// members and differ only in which object is reached.
		/// </summary>
		[DispId(110)]
		CalendarThemeOffice2007EventFontsColors Normal
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(110)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(111)]
		CalendarThemeOffice2007EventFontsColors Selected
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(111)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// HeightFormula and EventIconsToDraw have no setter, so they are changed only through the
		/// returned objects' own members.
		/// </summary>
		[DispId(112)]
		CalendarThemeFormulaMulDivC HeightFormula
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(112)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(113)]
		CalendarThemeEventIconsToDraw EventIconsToDraw
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(113)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	[ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("C0DE1850-8076-4C63-A1ED-F6B29E138E41")]
	public interface CalendarThemeOffice2007DayViewEventMultiDay
	{
		/// <summary>
		/// Format strings cross as BSTR on the dispatch call. Which pattern syntax they accept is
		/// up to the COM object and is not checked here.
		/// </summary>
		[DispId(1)]
		string DateFormatFrom
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			set;
		}

		[DispId(2)]
		string DateFormatTo
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			set;
		}

		/// <summary>
		/// DispIds 1 to 3 sit below the 100 block shared with the other event interfaces, so these
		/// extra members cannot collide with it.
		/// </summary>
		[DispId(3)]
		bool ShowFromToArrowTextAlways
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			set;
		}

		[ComAliasName("stdole.OLE_COLOR")]
		[DispId(100)]
		uint GripperBorderColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(100)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(100)]
			set;
		}

		[DispId(101)]
		[ComAliasName("stdole.OLE_COLOR")]
		uint GripperBackgroundColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(101)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(101)]
			set;
		}

		[DispId(110)]
		CalendarThemeOffice2007EventFontsColors Normal
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(110)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(111)]
		CalendarThemeOffice2007EventFontsColors Selected
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(111)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(112)]
		CalendarThemeFormulaMulDivC HeightFormula
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(112)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(113)]
		CalendarThemeEventIconsToDraw EventIconsToDraw
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(113)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	/// <summary>
	/// Has the same members, DispIds and types as the shared block of the multi-day interface,
	/// without its date-format and arrow settings.
	/// </summary>
	[ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("C0DE1850-8C7A-43E4-B132-7E6870174B8C")]
	public interface CalendarThemeOffice2007DayViewEventSingleDay
	{
		[ComAliasName("stdole.OLE_COLOR")]
		[DispId(100)]
		uint GripperBorderColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(100)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(100)]
			set;
		}

		[ComAliasName("stdole.OLE_COLOR")]
		[DispId(101)]
		uint GripperBackgroundColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(101)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(101)]
			set;
		}

		[DispId(110)]
		CalendarThemeOffice2007EventFontsColors Normal
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(110)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(111)]
		CalendarThemeOffice2007EventFontsColors Selected
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(111)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(112)]
		CalendarThemeFormulaMulDivC HeightFormula
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(112)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(113)]
		CalendarThemeEventIconsToDraw EventIconsToDraw
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(113)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	/// <summary>
	/// The narrowest event interface here, with gripper colors and the Normal and Selected styles
	/// but no height formula or icon list.
	/// </summary>
	[ComImport, Guid("C0DE1850-3769-4BBF-8329-DBECF92CBAB6"), TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface CalendarThemeOffice2007Event
	{
		[DispId(100)]
		[ComAliasName("stdole.OLE_COLOR")]
		uint GripperBorderColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(100)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(100)]
			set;
		}

		[DispId(101)]
		[ComAliasName("stdole.OLE_COLOR")]
		uint GripperBackgroundColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(101)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(101)]
			set;
		}

		[DispId(110)]
		CalendarThemeOffice2007EventFontsColors Normal
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(110)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(111)]
		CalendarThemeOffice2007EventFontsColors Selected
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(111)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}

	/// <summary>
	/// Styles one state of an event with a border color, a background gradient object and four text
	/// parts, each a CalendarThemeFontColor.
	/// </summary>
	[ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("C0DE1850-F7C0-4142-B54B-EB64A24BB244")]
	public interface CalendarThemeOffice2007EventFontsColors
	{
		[DispId(1)]
		[ComAliasName("stdole.OLE_COLOR")]
		uint BorderColor
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			set;
		}

		/// <summary>
		/// Background is an object, not an OLE_COLOR, so it is set through that object's members
		/// rather than assigned.
		/// </summary>
		[DispId(10)]
		CalendarThemeColorGradient Background
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(10)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Subject, Location, Body and StartEnd take DispIds 11 to 14. A caller invoking through
		/// IDispatch by number must use these values.
		/// </summary>
		[DispId(11)]
		CalendarThemeFontColor Subject
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(11)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(12)]
		CalendarThemeFontColor Location
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(12)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(13)]
		CalendarThemeFontColor Body
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(13)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(14)]
		CalendarThemeFontColor StartEnd
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(14)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}
}
