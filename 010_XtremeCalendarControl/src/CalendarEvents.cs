/*
 * Wraps a COM collection of calendar events as a dispatch interface: callers enumerate it, read
 * items by position, read Count, and add or remove events. Add takes an existing CalendarEvent
 * object while Remove takes a position, so removing a known event means finding its index first.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("C0DE1850-0FDB-4A59-94D3-DBBDCEDFE038")]
    public interface CalendarEvents : IEnumerable
    {
        [DispId(-4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// IndexerName renames the C# indexer to Event, so languages without indexers see an Event
        /// property that takes the position.
        /// </summary>
        [IndexerName("Event"), DispId(0)]
        CalendarEvent this[int nIndex] { [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1)]
        int Count { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Add([MarshalAs(UnmanagedType.Interface)] CalendarEvent Event);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        void Remove(int nIndex);
    }
}
