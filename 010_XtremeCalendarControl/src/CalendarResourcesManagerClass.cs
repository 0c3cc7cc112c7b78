/*
 * Declares the creatable COM object that manages two index-addressed lists and applies them to a
 * calendar. The first holds data providers, named by connection string. The second holds resource
 * descriptions. Providers are added, replaced, looked up and removed. Resources are added,
 * fetched, moved and removed. The whole configuration can be exchanged through a PropExchange,
 * saved to or loaded from a file, and pushed into a CalendarControl with ApplyToCalendar.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("C0DE1850-6091-4CE5-BB25-19F7BAB4F960")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class CalendarResourcesManagerClass : ICalendarResourcesManager, CalendarResourcesManager
    {
        /// <summary>
        /// eDPFlags is a plain int, so CalendarResourcesManagerDataProviderFlags values must be
        /// cast, and they can be combined with OR. For example, CreateIfNotExists with
        /// CloseOnDestroy gives 1 | 32 = 33.
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool AddDataProvider([MarshalAs(UnmanagedType.BStr)] string ConnectionString, int eDPFlags);

        /// <summary>
        /// Takes the same connection string and flag arguments as AddDataProvider, plus the index
        /// of the entry to address.
        /// </summary>
        [DispId(11)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SetDataProvider(int Index, [MarshalAs(UnmanagedType.BStr)] string ConnectionString, int eDPFlags);

        [DispId(14)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void RemoveDataProvider(int Index);

        [DispId(15)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern CalendarDataProvider GetDataProvider([MarshalAs(UnmanagedType.BStr)] string ConnectionString);

        /// <summary>
        /// Maps a connection string to an index that the index-based provider methods accept.
        /// GetDataProviderConnStr maps back the other way.
        /// </summary>
        [DispId(16)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int GetDataProviderIndex([MarshalAs(UnmanagedType.BStr)] string ConnectionString);

        [DispId(17)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetDataProviderConnStr(int Index);

        [DispId(20)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool AddResource([MarshalAs(UnmanagedType.BStr)] string Name, bool Enabled);

        /// <summary>
        /// SpecialName marks this as the getter of an indexed Resource property. C# cannot declare
        /// a named property with an argument, so callers invoke get_Resource(index) as a method.
        /// </summary>
        [DispId(22)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern CalendarResourceDescription get_Resource(int Index);

        [DispId(23)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void RemoveResource(int Index);

        /// <summary>
        /// Both arguments are positions in the resource list, as with get_Resource and
        /// RemoveResource.
        /// </summary>
        [DispId(24)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void MoveResource(int Index, int NewIndex);

        [DispId(30)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void DoExchangeCfg([MarshalAs(UnmanagedType.Interface)] PropExchange PX);

        /// <summary>
        /// The file name marshals as a BSTR, and success comes back as a VARIANT_BOOL mapped to
        /// bool; LoadCfg follows the same pattern.
        /// </summary>
        [DispId(31)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool SaveCfg([MarshalAs(UnmanagedType.BStr)] string strFileName);

        [DispId(32)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool LoadCfg([MarshalAs(UnmanagedType.BStr)] string strFileName);

        /// <summary>
        /// Takes the calendar as an interface reference, so the configuration built up by the calls
        /// above is handed to that control.
        /// </summary>
        [DispId(33)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void ApplyToCalendar([MarshalAs(UnmanagedType.Interface)] CalendarControl pCalendar);

        [DispId(34)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void RemoveAll();
    }
}
