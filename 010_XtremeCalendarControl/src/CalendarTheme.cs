/*
 * Names the calendar themes as integers for the COM type library.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [Guid("C0DE1850-6923-4FD1-8624-AB9629C7AD9C")]
    public enum CalendarTheme
    {
        xtpCalendarThemeOffice2000 = 0,
        xtpCalendarThemeOfficeXP = 1,
        xtpCalendarThemeOffice2003 = 2,
        /// <summary>
        /// Several names share a value. Office2013 and Office2016 are both 3, and Resource,
        /// Office2007 and Office2010 are all 4. So ToString may print any name of such a value, and
        /// a switch can list only one name per value.
        /// </summary>
        xtpCalendarThemeOffice2013 = 3,
        xtpCalendarThemeOffice2016 = 3,
        xtpCalendarThemeResource = 4,
        xtpCalendarThemeVisualStudio2015 = 5,
        xtpCalendarThemeOffice2007 = 4,
        xtpCalendarThemeOffice2010 = 4
    }
}
