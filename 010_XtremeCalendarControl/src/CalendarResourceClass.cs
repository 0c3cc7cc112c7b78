/*
 * Declares the creatable COM class for a calendar resource. new CalendarResourceClass() asks COM
 * to create the object from its class Guid, and the runtime forwards each extern member to that
 * object. A resource is bound to storage through SetDataProvider, which takes an existing provider
 * object, or through SetDataProvider2, which takes a connection string. It then exposes Name,
 * DataProvider, ScheduleIDs and per-day event retrieval.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("C0DE1850-3FA6-4067-93EA-6EC67A6466D3")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class CalendarResourceClass : ICalendarResource, CalendarResource
    {
        [DispId(12)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetDataProvider([MarshalAs(UnmanagedType.Interface)] CalendarDataProvider DataProvider, bool bCloseDataProviderWhenDestroy);

        /// <summary>
        /// The connection string marshals as a BSTR. The bool marshals as a VARIANT_BOOL, the
        /// default for COM signatures.
        /// </summary>
        [DispId(16)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetDataProvider2([MarshalAs(UnmanagedType.BStr)] string ConnectionString, bool bCloseDataProviderWhenDestroy);

        /// <summary>
        /// Both arguments are passed as they stand, and the answer comes back as a VARIANT_BOOL
        /// mapped to bool.
        /// </summary>
        [DispId(13)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool ExistsScheduleID(int ScheduleID, bool bReturnTrueIfSchedulesSetEmpty);

        [DispId(14)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool IsSchedulesSetEmpty();

        /// <summary>
        /// Day crosses to the native side as an OLE DATE, which carries no time zone or
        /// DateTimeKind.
        /// </summary>
        [DispId(15)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern CalendarEvents RetrieveDayEvents(DateTime Day);

        /// <summary>
        /// Name has both a getter and a setter under one DispId and travels as a BSTR either way.
        /// </summary>
        [DispId(1)]
        public virtual extern string Name { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(2)]
        public virtual extern CalendarDataProvider DataProvider { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(3)]
        public virtual extern CalendarScheduleIDs ScheduleIDs { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
