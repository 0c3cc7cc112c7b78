using System;

namespace GarnoLin
{
    /// <summary>
    /// The selected time slot handed to the front end (Get_Selected_TimeSlot, ShowNewMenu).
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class CalendarReturn : ICalendarReturn
    {
        public DateTime SchedDate { get; set; }
        public Int32 UserId { get; set; }
        public Int16 StartTime { get; set; }
        public Int16 EndTime { get; set; }
        public string AssetId { get; set; }
        public string CustomerId { get; set; }
        public string HistoryId { get; set; }
    }
}
