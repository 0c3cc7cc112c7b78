/*
 * Declares the dispatch interface for caption bar notifications. It covers an expand-button click,
 * a cancellable notice before an item is clicked (in two signatures), and a re-creation notice.
 * Each method has a delegate type in this namespace with the same parameters.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("C0DE1850-1617-41DB-BFFF-2F842AAF02DA")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface _DCalendarCaptionBarEvents
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void ExpandButtonClick();

		/// <summary>
		/// bCancelOperation is in/out, so a handler can set it to true and the caller sees the new
		/// value after the call returns.
		/// </summary>
		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void BeforeItemClick([In] CalendarCaptionBarThemeObject objectID, [In][Out] ref bool bCancelOperation);

		/// <summary>
		/// A hidden counterpart of BeforeItemClick that carries the cancel flag as a VARIANT, since
		/// an object marshaled as Struct becomes a VARIANT.
		/// </summary>
		[TypeLibFunc(TypeLibFuncFlags.FHidden)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		[DispId(102)]
		void BeforeItemClickV([In] CalendarCaptionBarThemeObject objectID, [In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object CancelOperation);

		[DispId(10001000)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void ReCreated();
	}
}
