/*
 * A read-only COM collection of CalendarTimeZone items that can be counted, indexed by position
 * and walked with foreach.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("C0DE1850-7AAE-4CD8-978A-15F861E52D14"), TypeLibType(0x1000), InterfaceType((short) 2)]
    public interface CalendarTimeZones : IEnumerable
    {
        /// <summary>
        /// DispId -4 is DISPID_NEWENUM; the custom marshaller wraps the native IEnumVARIANT
        /// enumerator as an IEnumerator, which lets C# foreach walk the collection.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(-4)]
        IEnumerator GetEnumerator();
        [DispId(100)]
        int Count { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(100)] get; }

        [DispId(0)]
        CalendarTimeZone this[int nIndex] { [return: MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0)] get; }
    }
}
