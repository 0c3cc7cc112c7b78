/*
 * Describes one schedule as a dispatch interface with a read-write integer Id, a read-write string
 * Name and a read-only set of custom properties. Each property access is a separate IDispatch call
 * to the native object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("C0DE1850-A609-48C5-BF08-C4FCE7F42DD2")]
    public interface CalendarSchedule
    {
        [DispId(1)]
        int Id
        {
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [DispId(2)]
        string Name
        {
            [DispId(2)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(2)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Only a getter is declared, so callers change the returned CalendarCustomProperties
        /// object rather than replace it.
        /// </summary>
        [DispId(10)]
        CalendarCustomProperties CustomProperties
        {
            [DispId(10)]
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }
}
