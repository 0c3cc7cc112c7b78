/*
 * Declares the creatable COM class for calendar global settings; new CalendarGlobalSettingsClass()
 * makes the runtime create the COM object from this Guid, and CreatePropExchange calls it by
 * DispId 0x6b.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("C0DE1850-BECB-4A1B-88C0-2BCF8C0A9890"), ComImport, TypeLibType(TypeLibTypeFlags.FAppObject | TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FPreDeclId), ClassInterface(ClassInterfaceType.None)]
    public class CalendarGlobalSettingsClass : ICalendarGlobalSettings, CalendarGlobalSettings
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x6b)]
        public virtual extern PropExchange CreatePropExchange();
    }
}
