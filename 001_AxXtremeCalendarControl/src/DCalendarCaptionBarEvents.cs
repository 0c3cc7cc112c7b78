/*
 * Declares two handler delegate types for caption bar item clicks, differing only in argument
 * type.
 */
namespace AxXtremeCalendarControl {
    public delegate void _DCalendarCaptionBarEvents_BeforeItemClickEventHandler(object sender, _DCalendarCaptionBarEvents_BeforeItemClickEvent e);

    public delegate void _DCalendarCaptionBarEvents_BeforeItemClickVEventHandler(object sender, _DCalendarCaptionBarEvents_BeforeItemClickVEvent e);
}
