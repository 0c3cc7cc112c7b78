/*
 * Switches individual event icons on or off for a calendar theme: reminder, occurrence, exception,
 * meeting and private. Each is a read/write bool with its own DispId, from 1 to 5.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("C0DE1850-8A74-49B8-B719-2AFC094AD4AA")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface CalendarThemeEventIconsToDraw
	{
		/// <summary>
		/// Each get and set here is a separate IDispatch call into the COM object, so a value read
		/// earlier can be out of date if the object has since been changed.
		/// </summary>
		[DispId(1)]
		bool ShowReminder
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1)]
			set;
		}
		[DispId(2)]
		bool ShowOccurrence
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			set;
		}
		[DispId(3)]
		bool ShowException
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			set;
		}
		[DispId(4)]
		bool ShowMeeting
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(4)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(4)]
			set;
		}
		[DispId(5)]
		bool ShowPrivate
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(5)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(5)]
			set;
		}
	}
}
