/*
 * Groups a schedule's integer id, an item guid kept as text and a display name with a
 * CalendarDataProvider from the calendar control library; the class only holds these values.
 */
using XtremeCalendarControl;

namespace GarnoLin.Data
{
    class CalendarScheduleMap
    {
        int _scheduleID;
        string _itemGuid = string.Empty;
        string _displayName = string.Empty;
        private CalendarDataProvider _dataProvider;

        public int ScheduleID {
            get {return _scheduleID;}
            set {_scheduleID = value;}
        }

        public string ItemGuid 
        {
            get { return _itemGuid; }
            set { _itemGuid = value; }
        }

        public string DisplayName
        {
            get { return _displayName; }
            set { _displayName = value; }
        }

        public CalendarDataProvider DataProvider
        {
            get { return _dataProvider; }
            set { _dataProvider = value; }
        }

        public CalendarScheduleMap() { }
    }
}
