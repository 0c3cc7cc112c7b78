/*
 * Creatable COM class for the Office 2007 calendar theme, with extern members forwarded to the COM
 * object. An image list, such as a CalendarThemeImageListClass instance, goes in through
 * SetCustomIcons as an IDispatch object and is read back through the read-only CustomIcons.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[Guid("C0DE1850-53E6-4486-A9A6-274A2DB3B82D")]
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class CalendarThemeOffice2007Class : ICalendarThemeOffice2007, CalendarThemeOffice2007
	{
		// Methods
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(100)]
		public virtual extern void RefreshMetrics();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(102)]
		public virtual extern void SetCustomIcons([MarshalAs(UnmanagedType.IDispatch)][In] object ImageList);
		/// <summary>
		/// DoPropExchange hands the theme a PropExchange object to exchange its properties with.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(103)]
		public virtual extern void DoPropExchange([MarshalAs(UnmanagedType.Interface)][In] PropExchange pPX);
		[DispId(101)]
		public virtual extern CalendarThemeImageList CustomIcons { [DispId(101), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
	}
}
