/*
 * Declares the reminders collection as a dispatch-only COM interface, so each member call goes
 * through IDispatch by its DispId rather than through a vtable, and those numbers must match the
 * component's type library. Callers read Count, fetch a reminder through the indexer, walk the
 * reminders with foreach, or call DismissAll.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [Guid("C0DE1850-BACB-441A-9D37-E1B089FB040C")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarReminders : IEnumerable
    {
        /// <summary>
        /// DispId -4 is the standard new-enumerator id. The custom marshaler wraps the native
        /// IEnumVARIANT as an IEnumerator, and new hides IEnumerable.GetEnumerator, so foreach uses
        /// this enumerator and yields each reminder as object.
        /// </summary>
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
        /// DispId 0 makes the indexer the default member of the dispatch interface.
        /// </summary>
        [DispId(0)]
        CalendarReminder this[int nIndex]
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(1)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void DismissAll();
    }
}
