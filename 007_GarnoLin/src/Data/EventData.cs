using System;
using System.Data;

namespace GarnoLin.Data
{
    /// <summary>
    /// The rest of EventData (CalendarDTO.cs): what CalendarDriver and CalendarDAO keep with each
    /// calendar event.
    /// </summary>
    public partial class EventData
    {
        private string _ConnectionString = string.Empty;

        /// <summary>
        /// A scheduler result row, read with the connection it came from.
        /// </summary>
        public EventData(DataRow row, string ConnectionString) : this(row)
        {
            _ConnectionString = ConnectionString;
            if (row.Table.Columns.Contains("OtherID") && !row.IsNull("OtherID"))
                OtherGuid = new Guid(row["OtherID"].ToString());
        }

        /// <summary>
        /// The data of a day's total event: the schedule's display name, the day and the employee.
        /// </summary>
        public EventData(string display, DateTime schDate, int empId)
        {
            SchedUser = display;
            SchedStart = schDate;
            SchedEnd = schDate;
            SchedUserId = empId;
            JobType = Enums.Event_Type.None;
        }

        /// <summary>
        /// Id of the calendar event showing this entry; 0 until the control has stored the event.
        /// </summary>
        public int ID { get; set; }

        public Enums.Event_Type EventType
        {
            get { return JobType; }
        }

        /// <summary>
        /// The schedule the entry belongs to, as CalendarDriver lists schedules: the asset's id for
        /// an asset, else the employee's user id.
        /// </summary>
        public string SchedId
        {
            get { return AssetID != Guid.Empty ? AssetID.ToString() : SchedUserId.ToString(); }
        }

        public string LoginUser { get; set; }

        /// <summary>
        /// The second record an entry may stand for (uspUpdateScheduler's @OtherID).
        /// </summary>
        public Guid OtherGuid { get; set; }
    }
}
