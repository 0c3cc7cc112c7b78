/*
 * Describes a page header or footer as COM dispatch properties: a font, a format string, and three
 * text slots for left, center and right, plus a Clear call. Every member is bound by DispId, so
 * each number must match the native type library.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("C0DE1850-E75C-4A50-A908-F36D35F098D2")]
	[ComImport]
	public interface PrintPageHeaderFooter
	{
		/// <summary>
		/// -512 is the standard stock Font dispatch id, which is why this property has a negative
		/// id while the others count up from 1.
		/// </summary>
		[DispId(-512)]
		stdole.StdFont Font { [DispId(-512), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(-512), MethodImpl(MethodImplOptions.InternalCall)] set; }

		[DispId(1)]
		string FormatString { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] set; }

		[DispId(2)]
		string TextLeft { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] set; }

		[DispId(3)]
		string TextCenter { [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] set; }

		[DispId(4)]
		string TextRight { [DispId(4), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(4), MethodImpl(MethodImplOptions.InternalCall)] set; }

		[DispId(50)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void Clear();
	}
}
