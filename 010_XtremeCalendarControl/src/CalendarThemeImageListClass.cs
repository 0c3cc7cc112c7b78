/*
 * Creatable COM class for the theme's image list. Images go in by bitmap or icon handle or by file
 * path, each tagged with an integer nID that Remove later uses, and Count reports how many are
 * held. Every member is extern and has no body, so each call is forwarded to the COM object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{

	[ComImport]
	[Guid("C0DE1850-DF5D-4434-9690-788FD471CF5C")]
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class CalendarThemeImageListClass : ICalendarThemeImageList, CalendarThemeImageList
	{
		// Methods
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(1)]
		public virtual extern bool AddBitmap([MarshalAs(UnmanagedType.I4)][In][ComAliasName("stdole.OLE_HANDLE")] int Handle, [In][MarshalAs(UnmanagedType.I4)] int nID);
		/// <summary>
		/// LoadBitmap takes a file path marshaled as a BSTR instead of a handle, with the same nID
		/// tagging as AddBitmap and AddIcon.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(2)]
		public virtual extern bool LoadBitmap([MarshalAs(UnmanagedType.BStr)][In] string Path, [MarshalAs(UnmanagedType.I4)][In] int nID);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(3)]
		public virtual extern bool Remove([MarshalAs(UnmanagedType.I4)][In] int nID);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(4)]
		public virtual extern void RemoveAll();
		[DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool AddIcon([ComAliasName("stdole.OLE_HANDLE")] int hIcon, int nID);
		[DispId(6)]
		public virtual extern int Count { [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
	}
}
