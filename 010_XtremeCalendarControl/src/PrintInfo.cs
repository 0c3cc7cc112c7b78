/*
 * Declares a late-bound COM dispatch interface for the state of a print or preview run: whether to
 * continue, the page limit, the current page and the printable rectangle. Each property reaches
 * the native object through IDispatch by its DispId, so the numbers, not the names or their order,
 * decide which native member is called.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[Guid("C0DE1850-0E2C-47FC-BFB7-46E70C561AA8")]
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface PrintInfo
	{
		/// <summary>
		/// Readable and writable, like MaxPage. The members from DispId 3 on have only getters, so
		/// managed code cannot assign them.
		/// </summary>
		[DispId(1)]
		bool ContinuePrinting { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] set; }

		[DispId(2)]
		int MaxPage { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] set; }

		[DispId(3)]
		bool PreviewMode { [DispId(3), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] get; }

		[DispId(4)]
		int CurrentPage { [DispId(4), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] get; }

		/// <summary>
		/// The rectangle is four separate ints, and width and height are differences: Left 100 and
		/// Right 900 give a width of 800.
		/// </summary>
		[DispId(5)]
		int PrintRectLeft { [DispId(5), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] get; }

		[DispId(6)]
		int PrintRectTop { [DispId(6), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] get; }

		[DispId(7)]
		int PrintRectRight { [DispId(7), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] get; }

		[DispId(8)]
		int PrintRectBottom { [DispId(8), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] get; }
	}
}
