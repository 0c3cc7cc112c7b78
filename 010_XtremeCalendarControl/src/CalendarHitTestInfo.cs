/*
 * Reports the result of a hit test as a COM dispatch object: the view event, group and day under
 * the point, the CalendarHitTestCode bits, the date and time there, and a TimePartValid flag.
 * Every member is read-only, so a caller can inspect a result but not change it.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("C0DE1850-344D-4925-BC7E-690DDDAF1196"), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarHitTestInfo
    {
        [DispId(1)]
        CalendarViewEvent ViewEvent
        {
            [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(6)]
        CalendarViewGroup ViewGroup
        {
            [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(2)]
        CalendarViewDay ViewDay
        {
            [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// HitCode can carry several bits at once, such as 0x4004, so match it with &amp; against
        /// the masks in CalendarHitTestCode rather than only with ==.
        /// </summary>
        [DispId(3)]
        CalendarHitTestCode HitCode
        {
            [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }

        [DispId(4)]
        DateTime HitDateTime
        {
            [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }

        [DispId(5)]
        bool TimePartValid
        {
            [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
    }
}
