/*
 * Exposes one read-write Title string for print preview through a COM dispatch interface, tied to
 * the native object by DispId 1.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[Guid("C0DE1850-8BC5-4677-9999-0A29B44F3B23")]
	public interface XtremePrintPreviewOptions
	{
		[DispId(1)]
		string Title { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] set; }
	}
}
