/*
 * Declares a dispatch-only collection of integer schedule ids, the type that
 * CalendarResourceClass.ScheduleIDs returns. Count, indexed reads, foreach, Add, Remove and
 * RemoveAll are all routed through IDispatch by DispId.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [Guid("C0DE1850-1151-42EF-87EF-BF37E2A19483")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarScheduleIDs : IEnumerable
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

        /// <summary>
        /// Unlike the other indexers here, this default member yields a plain int id. foreach
        /// yields each id boxed as object.
        /// </summary>
        [DispId(0)]
        int this[int Index]
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(0)]
            get;
        }

        [DispId(10)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Add(int ScheduleID);

        /// <summary>
        /// Remove takes a position in the list, while Add takes the schedule id itself, so look up
        /// the id's index through the indexer before removing it.
        /// </summary>
        [DispId(11)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Remove(int Index);

        [DispId(12)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RemoveAll();
    }
}
