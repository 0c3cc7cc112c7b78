/*
 * Wraps a COM object that holds an integer flags value, read and written as a whole through Flags
 * or tested, set and cleared one flag at a time through the three methods.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("C0DE1850-972D-41C0-93DB-0ECFEB85D536"), TypeLibType(TypeLibTypeFlags.FDispatchable), DefaultMember("Flags"), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarFlagsSet
    {
        /// <summary>
        /// Flags is the default property through DispId 0 and DefaultMember, so a late-bound read
        /// or write of the object itself reaches this integer.
        /// </summary>
        [DispId(0)]
        int Flags
        {
            [DispId(0), MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(0), MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool IsFlagSet(int nFlag);
        [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SetFlag(int nFlag);
        [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ResetFlag(int nFlag);
    }
}
