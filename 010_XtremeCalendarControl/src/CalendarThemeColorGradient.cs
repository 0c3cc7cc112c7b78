/*
 * Describes a two-color gradient as a dispatch interface: a light color, a dark color, a float
 * gradient factor, and SetSolidColor, which takes a single color.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [Guid("C0DE1850-71A3-4549-A620-CBF203B45478")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarThemeColorGradient
    {
        /// <summary>
        /// ComAliasName marks the uint as an OLE_COLOR, laid out as 0x00BBGGRR for plain RGB
        /// colors, so pure red is 0x000000FF. ColorTranslator.ToOle can produce such a value from a
        /// .NET Color, cast to uint.
        /// </summary>
        [DispId(1)]
        [ComAliasName("stdole.OLE_COLOR")]
        uint ColorLight
        {
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [DispId(2)]
        [ComAliasName("stdole.OLE_COLOR")]
        uint ColorDark
        {
            [DispId(2)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(2)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        [DispId(3)]
        float GradientFactor
        {
            [DispId(3)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(3)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Takes one OLE_COLOR in the same 0x00BBGGRR layout as ColorLight and ColorDark.
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SetSolidColor([ComAliasName("stdole.OLE_COLOR")] uint clrColor);
    }
}
