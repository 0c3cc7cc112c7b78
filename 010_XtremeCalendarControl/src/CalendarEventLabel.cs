/*
 * Exposes one calendar event label to .NET as a late-bound COM dispatch interface: an integer ID,
 * an OLE color and a name, each read or written through IDispatch by its DispId.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("C0DE1850-2327-49F0-947A-2B36FAEC730A"), DefaultMember("LabelID"), TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarEventLabel
    {
        /// <summary>
        /// DispId 0 together with DefaultMember makes LabelID the default property, so a late-bound
        /// read of the label object itself yields this ID.
        /// </summary>
        [DispId(0)]
        int LabelID
        {
            [DispId(0), MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(0), MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [ComAliasName("stdole.OLE_COLOR"), DispId(1)]
        uint Color
        {
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [DispId(2)]
        string Name
        {
            [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }
    }
}
