/*
 * Exposes a date and time split into the eight fields of the Win32 SYSTEMTIME structure. Each
 * field is a 16-bit signed short read or written through its own IDispatch call. Because every
 * field is set separately, a new value is built up over several calls, and the native object holds
 * the partial states in between. Set all the fields that need to change before the object is used.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [ComImport]
    [Guid("C0DE1850-591D-4490-9AA3-BB3EDC274E29")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface CalendarSystemTime
    {
        /// <summary>
        /// short holds -32768 to 32767, so every four-digit year fits.
        /// </summary>
        [DispId(1)]
        short wYear
        {
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [DispId(2)]
        short wMonth
        {
            [DispId(2)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(2)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// In the SYSTEMTIME layout, the day of week runs from 0 for Sunday to 6 for Saturday and
        /// is a field of its own beside the day and month.
        /// </summary>
        [DispId(3)]
        short wDayOfWeek
        {
            [DispId(3)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(3)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [DispId(4)]
        short wDay
        {
            [DispId(4)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(4)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [DispId(5)]
        short wHour
        {
            [DispId(5)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(5)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [DispId(6)]
        short wMinute
        {
            [DispId(6)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(6)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [DispId(7)]
        short wSecond
        {
            [DispId(7)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(7)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// In the SYSTEMTIME layout, milliseconds run from 0 to 999, the finest resolution these
        /// eight fields carry.
        /// </summary>
        [DispId(8)]
        short wMilliseconds
        {
            [DispId(8)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(8)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }
    }
}
