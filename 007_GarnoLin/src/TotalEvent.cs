using System;

namespace GarnoLin
{
    /// <summary>
    /// The tally of one schedule's day, shown as the all-day "Total" event.
    /// </summary>
    public class TotalEvent
    {
        // Set for every total by the two-argument form, as GetSchedule makes one before counting.
        private static int _dayLength;
        private static short _showSummaryJobTotal;

        public string ID = string.Empty;
        public DateTime SchDate;
        public Guid AssetID = Guid.Empty;
        public int EmpID;
        public int Count;
        public int JobCount;
        public int ProspectJobCount;
        public int PhoneCount;
        public int ReminderCount;
        public decimal JobTotal;
        public decimal ProspectJobTotal;
        public double Duration;
        public int Label;

        public TotalEvent() { }

        /// <param name="dayLength">minutes of the prime day (tblSetupScheduler)</param>
        /// <param name="showSummaryJobTotal">nonzero shows the money totals</param>
        public TotalEvent(int dayLength, short showSummaryJobTotal)
        {
            _dayLength = dayLength;
            _showSummaryJobTotal = showSummaryJobTotal;
        }

        /// <summary>
        /// The counts of the day, with the totals where the setup shows them, and the hours booked.
        /// </summary>
        public string Subject
        {
            get
            {
                string s = string.Format("Jobs: {0}", JobCount);
                if (_showSummaryJobTotal != 0) s += string.Format(" {0:C}", JobTotal);
                if (ProspectJobCount > 0)
                {
                    s += string.Format(", Prospects: {0}", ProspectJobCount);
                    if (_showSummaryJobTotal != 0) s += string.Format(" {0:C}", ProspectJobTotal);
                }
                if (PhoneCount > 0) s += string.Format(", Calls: {0}", PhoneCount);
                if (ReminderCount > 0) s += string.Format(", Reminders: {0}", ReminderCount);
                s += string.Format(", {0:0.##} of {1:0.##} h", Duration / 60, _dayLength / 60.0);
                return s;
            }
        }
    }
}
