/*
 * Wraps a native time-zone record in a dispatch-only COM interface: the offsets are plain ints,
 * the transition dates are CalendarSystemTime objects and the names are strings. Every getter,
 * setter and the comparison is dispatched through IDispatch by DispId.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("C0DE1850-4857-425E-A864-00909CD0B7BF"), TypeLibType(0x1000), InterfaceType((short) 2)]
    public interface CalendarTimeZone
    {
        [DispId(3)]
        CalendarSystemTime StandardDate { [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] set; }

        [DispId(6)]
        CalendarSystemTime DaylightDate { [MethodImpl(MethodImplOptions.InternalCall), DispId(6)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(6)] set; }

        /// <summary>
        /// This property has a getter only, and the string comes back as a BSTR, which the
        /// marshaller copies into a managed string and then frees.
        /// </summary>
        [DispId(100)]
        string DisplayString { [return: MarshalAs(UnmanagedType.BStr)] [DispId(100), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }

        [DispId(4)]
        int StandardBias { [DispId(4), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(4), MethodImpl(MethodImplOptions.InternalCall)] set; }

        [DispId(5)]
        string DaylightName { [MethodImpl(MethodImplOptions.InternalCall), DispId(5)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(5)] set; }

        [DispId(2)]
        string StandardName { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] set; }

        [DispId(1)]
        int Bias { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] set; }

        [DispId(7)]
        int DaylightBias { [MethodImpl(MethodImplOptions.InternalCall), DispId(7)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(7)] set; }

        /// <summary>
        /// The other zone is passed as a COM interface pointer, so the comparison runs inside the
        /// native object and the answer comes back as a bool.
        /// </summary>
        [DispId(0x65), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool IsEqual([MarshalAs(UnmanagedType.Interface)] CalendarTimeZone pTZI2);
    }
}
