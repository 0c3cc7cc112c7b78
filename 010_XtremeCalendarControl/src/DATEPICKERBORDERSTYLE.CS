namespace XtremeCalendarControl
{
using System;
using System.Runtime.InteropServices;

    [Guid("C0DE1850-009E-46BE-B9CC-8713882F333A")]
    public enum DatePickerBorderStyle
    {
        xtpDatePickerBorderNone,
        xtpDatePickerBorder3D,
        xtpDatePickerBorderOffice,
        xtpDatePickerBorderStatic,
    }
}
