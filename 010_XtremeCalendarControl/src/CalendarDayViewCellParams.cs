/*
 * Declares a COM dispatch interface describing one day-view cell: a read-write background colour
 * plus a read-only group, index, begin time and selected flag. Calls bind through IDispatch by
 * DispId, and BackgroundColor is the only member with a setter, so it is the only value a caller
 * can change.
 */
namespace XtremeCalendarControl {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("C0DE1850-1E84-4107-9EA1-70BFCCE2DC2E")]
    public interface CalendarDayViewCellParams {
        /// <summary>
        /// ComAliasName OLE_COLOR tags the uint as an OLE colour in the type library, while managed
        /// code sees a plain 32-bit number. Callers must pass an encoded OLE colour value here, not
        /// a managed Color.
        /// </summary>
        [ComAliasName("stdole.OLE_COLOR")]
        [DispId(1)]
        uint BackgroundColor {
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(10)]
        CalendarViewGroup ViewGroup {
            [DispId(10)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        [DispId(11)]
        int Index {
            [DispId(11)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(12)]
        DateTime BeginTime {
            [DispId(12)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(13)]
        bool Selected {
            [DispId(13)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
    }
}
