/*
 * Declares the creatable COM collection of calendar resources. It is filled with Add, trimmed with
 * Remove or RemoveAll, read by Count and index, and walked with foreach. Each call is forwarded by
 * DispId to the native object.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("C0DE1850-B13E-400B-93A8-C3461B03E520")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class CalendarResourcesClass : ICalendarResources, CalendarResources, IEnumerable
    {
        /// <summary>
        /// The enumerator comes from DispId -4 through the IEnumVARIANT-to-IEnumerator marshaler,
        /// so foreach gives each resource as object, to be cast to CalendarResource.
        /// </summary>
        [DispId(-4)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();

        [DispId(10)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void Add([MarshalAs(UnmanagedType.Interface)] CalendarResource pResource);

        /// <summary>
        /// Remove takes a position, not a resource reference, so find the index through the indexer
        /// first.
        /// </summary>
        [DispId(11)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void Remove(int Index);

        [DispId(12)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void RemoveAll();

        [DispId(1)]
        public virtual extern int Count { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// DispId 0 makes the indexer the default member. Count here sits at DispId 1, not the 100
        /// used by the reminder and schedule collections.
        /// </summary>
        [DispId(0)]
        public virtual extern CalendarResource this[int Index] { [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
