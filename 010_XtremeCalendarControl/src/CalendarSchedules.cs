/*
 * Declares the dispatch-only collection of CalendarSchedule objects, read by Count, index and
 * foreach. The indexer takes a position, but RemoveSchedule, GetScheduleName and SetScheduleName
 * take a ScheduleID argument, so passing an index where an id is expected addresses a different
 * number.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("C0DE1850-6EDB-4518-A246-48AC5E69FB7E")]
    public interface CalendarSchedules : IEnumerable
    {
        [DispId(-4)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();

        [DispId(100)]
        int Count
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(100)]
            get;
        }

        [DispId(0)]
        CalendarSchedule this[int Index]
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// A new schedule is requested by name alone. No id comes back, only a bool, so the new
        /// entry has to be found through the collection afterwards.
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool AddNewSchedule([MarshalAs(UnmanagedType.BStr)] string ScheduleName);

        [DispId(11)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool RemoveSchedule(int ScheduleID);

        /// <summary>
        /// The name marshals back as a BSTR and arrives as a .NET string.
        /// </summary>
        [DispId(12)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetScheduleName(int ScheduleID);

        /// <summary>
        /// The new name marshals as a BSTR alongside the id, and no result is returned.
        /// </summary>
        [DispId(13)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SetScheduleName(int ScheduleID, [MarshalAs(UnmanagedType.BStr)] string NewName);
    }
}
