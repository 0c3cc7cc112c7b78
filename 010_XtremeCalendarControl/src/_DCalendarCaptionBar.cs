using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	/// <summary>
	/// FHidden hides this dispatch interface from type browsers. AttachToCalendar takes the
	/// calendar as an interface pointer.
	/// </summary>
	[Guid("C0DE1850-0C5A-4DEC-8140-3F8E7F3B1944")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden)]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface _DCalendarCaptionBar
	{
		[DispId(50)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void AttachToCalendar([MarshalAs(UnmanagedType.Interface)] CalendarControl Calendar);

		[DispId(51)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void DetachFromCalendar();

		/// <summary>
		/// Sets the title of the button at position iNumber.
		/// </summary>
		[DispId(54)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void ButtonTitle(int iNumber, [MarshalAs(UnmanagedType.BStr)] string sTitle);

		/// <summary>
		/// DispId -552 is the standard OLE AboutBox id.
		/// </summary>
		[DispId(-552)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void AboutBox();
	}
}
