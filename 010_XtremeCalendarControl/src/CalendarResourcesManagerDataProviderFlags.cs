/*
 * Names the data-provider flag bits that are OR-ed together and cast to int for the resources
 * manager's eDPFlags arguments; 0 means no flag.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [Guid("C0DE1850-981B-499C-96C3-3EE1C42950B6")]
    public enum CalendarResourcesManagerDataProviderFlags
    {
        xtpCalendarDPFUnknown = 0,
        xtpCalendarDPF_CreateIfNotExists = 1,
        xtpCalendarDPF_SaveOnDestroy = 16,
        xtpCalendarDPF_CloseOnDestroy = 32
    }
}
