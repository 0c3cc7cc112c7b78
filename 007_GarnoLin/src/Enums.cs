using System;

namespace GarnoLin
{
    /// <summary>
    /// The enumerations of the calendar driver.
    /// </summary>
    public class Enums
    {
        /// <summary>
        /// Kind of a calendar entry: the JobType column of uspGetScheduler, numbered as that
        /// procedure's comment lists them.
        /// </summary>
        public enum Event_Type
        {
            None = 0,
            Job = 1,
            AdditionalEmpoyee = 2,
            CustomDate = 3,
            AdditionalCustomDate = 4,
            History = 5,
            Reminder = 6,
            PhoneCall = 7,
            AssetUsage = 8,
            AssetUsageCustomDate = 9,
            ProspectJob = 10
        }

        /// <summary>
        /// What the events are coloured by. The value is the ColorType of the colours in
        /// tblSetupSchedulerColor (0 holds the custom colours uspGetScheduler reads).
        /// </summary>
        public enum ColorSchemeEnum
        {
            Custom = 0,
            By_Class = 1,
            By_Type = 2,
            By_JobType = 3,
            By_TimeStamp = 4
        }

        public enum MessageTypes
        {
            Information = 0,
            Exclamation = 1,
            Error = 2
        }

        /// <summary>
        /// Custom icon ids; the numbers are those CalendarDriver.LoadIcons registers.
        /// </summary>
        public enum IconType
        {
            CallAhead = 1,
            Confirmed = 2,
            Linked = 3,
            Prospect = 4,
            PhoneCall = 5,
            Reminder = 6,
            History = 7
        }
    }
}
