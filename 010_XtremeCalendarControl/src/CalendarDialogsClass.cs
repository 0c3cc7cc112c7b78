/*
 * Declares a creatable COM class whose methods open calendar dialogs and create, show and close a
 * reminders window on the native side. ComImport with ClassInterfaceType.None means the class adds
 * no interface of its own. Constructing it asks COM to create the object registered under the Guid
 * below, and each extern virtual method forwards through its DispId to the native implementation.
 */
namespace XtremeCalendarControl {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// FCanCreate marks the coclass as creatable, which is what allows new CalendarDialogsClass()
    /// to succeed. If no class with this Guid is registered on the machine, construction throws a
    /// COMException.
    /// </summary>
    [ComImport]
    [Guid("C0DE1850-30E7-4833-91F5-6FC9A54281D4")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class CalendarDialogsClass : ICalendarDialogs, CalendarDialogs {
        /// <summary>
        /// Each method is extern and has no managed body; the runtime supplies the forwarding stub.
        /// Its bool result is whatever the native side returns, and nothing here interprets it.
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool ShowEditEvent([MarshalAs(UnmanagedType.Interface)] CalendarEvent Event);
        
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool ShowNewEvent();
        
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool ShowNewEvent2([MarshalAs(UnmanagedType.Interface)] CalendarEvent NewEvent);
        
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool ShowEditRecurrence([MarshalAs(UnmanagedType.Interface)] CalendarEvent MasterEvent);
        
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool ShowTimeScaleProperties();
        
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool CreateRemindersWindow();
        
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void ShowRemindersWindow();
        
        [DispId(17)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void CloseRemindersWindow();
    }
}
