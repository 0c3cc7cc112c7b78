/*
 * Holds one calendar entry as read from a scheduler result row, with typed fields for the schedule
 * times, assigned user, customer details, amounts and display state. CreateItem copies each column
 * into its field only when the value is not DBNull, so missing values keep the defaults set on the
 * fields: empty strings and guids, zero numbers, the current time for start and end, white for the
 * colour and Job for the type. A few properties are derived rather than stored: Duration and
 * SchDate come from the times, Locked merges two flags, and TimeStampColor maps the timestamp text
 * to a colour.
 */
using System;
using System.Data;
using System.Drawing;

namespace GarnoLin.Data
{
    public partial class EventData
    {
        /// <summary>
        /// Stays 0 when the row has no user id; CalendarDAO.Update sends this value unquoted.
        /// </summary>
        private int _SchedUserId;
        private bool _SchedCallAhead;
        private bool _SchedConfirmed;
        private Guid _CustomerID = Guid.Empty;
        /// <summary>
        /// The event id is the first value CalendarDAO.Update places in the update statement.
        /// </summary>
        private Guid _EventID = Guid.Empty;
        private string _SchedUser = string.Empty;
        /// <summary>
        /// Start and end both default to the moment the object is created, so an entry built
        /// without a row has a Duration of 0 minutes.
        /// </summary>
        private DateTime _SchedStart = DateTime.Now;
        private DateTime _SchedEnd = DateTime.Now;
        /// <summary>
        /// Stored as an OLE colour integer; a row's SchedColor replaces it as a plain integer with
        /// no conversion.
        /// </summary>
        private int _SchedColor = ColorTranslator.ToOle(Color.White);
        private string _SchedColorCategory = string.Empty;
        private string _CListID = string.Empty;
        private short _RecordType;
        private string _CSPostalCode = string.Empty;
        private string _CFullName = string.Empty;
        private string _UFullName = string.Empty;
        private string _CName = string.Empty;
        private string _CPhone = string.Empty;
        private string _CSCity = string.Empty;
        private short _SchedRecur;
        /// <summary>
        /// Entries default to the Job type unless the row carries a JobType value.
        /// </summary>
        private Enums.Event_Type _JobType = Enums.Event_Type.Job;
        private string _CClass = string.Empty;
        private string _CType = string.Empty;
        private string _CJobType = string.Empty;
        private string _CLocation = string.Empty;
        private string _CState = string.Empty;
        private string _CMapCode = string.Empty;
        /// <summary>
        /// CreateItem never fills ScheduleID; it stays 0 until the property is set.
        /// </summary>
        private int _ScheduleID;
        private decimal _Total;
        private int _Countof;
        private decimal _TaxableAmount;
        private decimal _NonTaxableAmount;
        private bool _locked;
        /// <summary>
        /// Sent by CalendarDAO.Update together with the event id; it stays Guid.Empty when the row
        /// has no AssetID.
        /// </summary>
        private Guid _AssetID = Guid.Empty;
        private string _subject = string.Empty;
        private string _body = string.Empty;
        private string _location = string.Empty;
        private Boolean _Linked;
        private string _TimeStampValue = string.Empty;


        /// <summary>
        /// Leaves every field at its default, for callers that fill the properties one by one.
        /// </summary>
        public EventData(){ }
        /// <summary>
        /// Goes straight through CreateItem, so a row that lacks any of the expected columns makes
        /// construction throw.
        /// </summary>
        public EventData(DataRow row)
        {
            CreateItem(row);
        }

        /// <summary>
        /// Every listed column must exist in the row's table, because DataRow.IsNull by name throws
        /// for an unknown column; only DBNull values are skipped. The checks run in order and stop
        /// at the first failure, which leaves the earlier fields already set.
        /// </summary>
        public void CreateItem(DataRow row)
        {

            if (!row.IsNull("CustomerID"))
                this._CustomerID = new Guid(row["CustomerID"].ToString());
            if (!row.IsNull("EventID"))
                this._EventID = new Guid(row["EventID"].ToString());
            if (!row.IsNull("SchedUser"))
                this._SchedUser = Convert.ToString(row["SchedUser"]);
            // Dates use Convert.ToDateTime, which takes a DateTime value directly or parses a
            // string in the current culture.
            if (!row.IsNull("SchedStart"))
                this._SchedStart = Convert.ToDateTime(row["SchedStart"]);
            if (!row.IsNull("SchedEnd"))
                this._SchedEnd = Convert.ToDateTime(row["SchedEnd"]);
            if (!row.IsNull("SchedUserId"))
                this._SchedUserId = Convert.ToInt32(row["SchedUserId"]);
            // Boolean columns go through Convert.ToBoolean, which accepts bit values and the
            // strings True and False but throws on other text.
            if (!row.IsNull("SchedCallAhead"))
                this._SchedCallAhead = Convert.ToBoolean(row["SchedCallAhead"]);
            if (!row.IsNull("SchedConfirmed"))
                this._SchedConfirmed = Convert.ToBoolean(row["SchedConfirmed"]);
            if (!row.IsNull("SchedColor"))
                this._SchedColor = Convert.ToInt32(row["SchedColor"]);
            if (!row.IsNull("SchedColorCategory"))
                this._SchedColorCategory = Convert.ToString(row["SchedColorCategory"]);
            if (!row.IsNull("CListID"))
                this._CListID = Convert.ToString(row["CListID"]);
            // RecordType and SchedRecur are narrowed to short, so a stored value above 32767
            // throws OverflowException from Convert.ToInt16.
            if (!row.IsNull("RecordType"))
                this._RecordType = Convert.ToInt16(row["RecordType"]);
            if (!row.IsNull("CSPostalCode"))
                this._CSPostalCode = Convert.ToString(row["CSPostalCode"]);
            if (!row.IsNull("CFullName"))
                this._CFullName = Convert.ToString(row["CFullName"]);
            if (!row.IsNull("UFullName"))
                this._UFullName = Convert.ToString(row["UFullName"]);
            if (!row.IsNull("CName"))
                this._CName = Convert.ToString(row["CName"]);
            if (!row.IsNull("CPhone"))
                this._CPhone = Convert.ToString(row["CPhone"]);
            if (!row.IsNull("CSCity"))
                this._CSCity = Convert.ToString(row["CSCity"]);
            if (!row.IsNull("SchedRecur"))
                this._SchedRecur = Convert.ToInt16(row["SchedRecur"]);
            if (!row.IsNull("JobType"))
                this._JobType =(Enums.Event_Type)Convert.ToInt32(row["JobType"]);
            if (!row.IsNull("CClass"))
                this._CClass = Convert.ToString(row["CClass"]);
            // Several properties read columns under another name: CType comes from CTypeRef,
            // CJobType from CJobTypeRef and CState from CSState.
            if (!row.IsNull("CTypeRef"))
                this._CType = Convert.ToString(row["CTypeRef"]);
            if (!row.IsNull("CJobTypeRef"))
                this._CJobType = Convert.ToString(row["CJobTypeRef"]);
            if (!row.IsNull("CLocation"))
                this._CLocation = Convert.ToString(row["CLocation"]);
            if (!row.IsNull("CSState"))
                this._CState = Convert.ToString(row["CSState"]);
            if (!row.IsNull("CMapCode"))
                this._CMapCode = Convert.ToString(row["CMapCode"]);
            if (!row.IsNull("Body"))
                this._body = Convert.ToString(row["Body"]);
            if (!row.IsNull("Subject"))
                this._subject = Convert.ToString(row["Subject"]);
            if (!row.IsNull("Location"))
                this._location = Convert.ToString(row["Location"]);
            // This sets only the raw lock flag; the Locked property also reports true when
            // SchedConfirmed is set.
            if (!row.IsNull("Locked"))
                this._locked = Convert.ToBoolean(row["Locked"]);
            if (!row.IsNull("AssetID"))
                this._AssetID = new Guid(row["AssetID"].ToString());
            if (!row.IsNull("Countof"))
                this._Countof = Convert.ToInt32(row["CountOf"]);
            if (!row.IsNull("Total"))
                this._Total = Convert.ToDecimal(row["Total"]);
            if (!row.IsNull("NonTaxableAmount"))
                this._NonTaxableAmount = Convert.ToDecimal(row["NonTaxableAmount"]);
            if (!row.IsNull("TaxableAmount"))
                this._TaxableAmount = Convert.ToDecimal(row["TaxableAmount"]);
            if (!row.IsNull("Linked"))
                this._Linked = Convert.ToBoolean(row["Linked"]);
            // Kept as text; TimeStampColor compares it against fixed labels.
            if (!row.IsNull("TimeStampValue"))
                this._TimeStampValue = row["TimeStampValue"].ToString();
        }



        public Guid CustomerID
        {
            get { return _CustomerID; }
            set { _CustomerID = value; }
        }
                
        public Guid EventID
        {
            get { return _EventID; }
            set { _EventID = value; }
        }
                
        public string SchedUser
        {
            get { return _SchedUser; }
            set { _SchedUser = value; }
        }
                
        public DateTime SchedStart
        {
            get { return _SchedStart; }
            set { _SchedStart = value; }
        }

        /// <summary>
        /// Whole days, hours and minutes are counted, so a 25h30m entry gives 1530. Seconds are
        /// dropped, and a negative span gives a negative result.
        /// </summary>
        public double Duration
        {
            get 
            {
                TimeSpan Duration = _SchedEnd.Subtract(_SchedStart);
                return ((Duration.Days * 24 + Duration.Hours) * 60) + Duration.Minutes;
            }
        }

        public DateTime SchedEnd
        {
            get { return _SchedEnd; }
            set { _SchedEnd = value; }
        }
                
        public int SchedUserId
        {
            get { return _SchedUserId; }
            set { _SchedUserId = value; }
        }
                
        public bool SchedCallAhead
        {
            get { return _SchedCallAhead; }
            set { _SchedCallAhead = value; }
        }
                
        public bool SchedConfirmed
        {
            get { return _SchedConfirmed; }
            set { _SchedConfirmed = value; }
        }
                
        public int SchedColor
        {
            get { return _SchedColor; }
            set { _SchedColor = value; }
        }
                
        public string SchedColorCategory
        {
            get { return _SchedColorCategory; }
            set { _SchedColorCategory = value; }
        }
                
        public string CListID
        {
            get { return _CListID; }
            set { _CListID = value; }
        }
                
        public short RecordType
        {
            get { return _RecordType; }
            set { _RecordType = value; }
        }
                
        public string CSPostalCode
        {
            get { return _CSPostalCode; }
            set { _CSPostalCode = value; }
        }
                
        public string CFullName
        {
            get { return _CFullName; }
            set { _CFullName = value; }
        }
                
        public string UFullName
        {
            get { return _UFullName; }
            set { _UFullName = value; }
        }

        public string CName
        {
            get { return _CName; }
            set { _CName = value; }
        }

        public string CPhone
        {
            get { return _CPhone; }
            set { _CPhone = value; }
        }

        public string CSCity
        {
            get { return _CSCity; }
            set { _CSCity = value; }
        }

        public short SchedRecur
        {
            get { return _SchedRecur; }
            set { _SchedRecur = value; }
        }

        /// <summary>
        /// CalendarDAO.Update sends this value through Convert.ToInt16, so its underlying number
        /// must fit in a short.
        /// </summary>
        public Enums.Event_Type JobType
        {
            get { return _JobType; }
            set { _JobType = value; }
        }

        public int ScheduleID
        {
            get { return _ScheduleID; }
            set { _ScheduleID = value; }
        }

        public string CClass
        {
            get { return _CClass; }
            set { _CClass = value; }
        }

        public string CType
        {
            get { return _CType; }
            set { _CType = value; }
        }

        public string CJobType
        {
            get { return _CJobType; }
            set { _CJobType = value; }
        }

        public string CLocation
        {
            get { return _CLocation; }
            set { _CLocation = value; }
        }

        public string CState
        {
            get { return _CState; }
            set { _CState = value; }
        }

        public Guid AssetID
        {
            get { return _AssetID; }
            set { _AssetID = value; }
        }

        public string CMapCode
        {
            get { return _CMapCode; }
            set { _CMapCode = value; }
        }

        public string Subject
        {
            get { return _subject; }
            set { _subject = value; }
        }

        public string Body
        {
            get { return _body; }
            set { _body = value; }
        }

        public string Location
        {
            get { return _location; }
            set { _location = value; }
        }
        /// <summary>
        /// Start date with the time of day cut off: 14:30 on a given day becomes midnight of that
        /// same day.
        /// </summary>
        public DateTime SchDate
        {
            get { return SchedStart.Date; }
        }

        public bool Locked
        {
            // Locked if locked or confirmed == true
            get { return (_locked || _SchedConfirmed); }
            // Writing false clears only the stored flag, so a confirmed entry still reads as
            // locked because the getter ORs in SchedConfirmed.
            set { _locked = value; }
        }

        /// <summary>
        /// Total, taxable and non-taxable amounts are each read on their own; nothing here checks
        /// that the two parts add up to Total.
        /// </summary>
        public decimal Total
        {
            get { return _Total; }
            set { _Total = value; }
        }

        public decimal NonTaxableAmount
        {
            get { return _NonTaxableAmount; }
            set { _NonTaxableAmount = value; }
        }

        public decimal TaxableAmount
        {
            get { return _TaxableAmount; }
            set { _TaxableAmount = value; }
        }

        public int CountOf
        {
            get { return _Countof; }
            set { _Countof = value; }
        }

        public bool Linked
        {
            get { return _Linked; }
            set { _Linked = value; }
        }

        public string TimeStampValue
        {
            get { return _TimeStampValue; }
            set { _TimeStampValue = value; }
        }

        /// <summary>
        /// Maps TimeStampValue to a display colour by an exact, case-sensitive match on nine
        /// labels; any other text, including an empty string, gives white 0xFFFFFF. The values use
        /// blue-green-red byte order, the same as the OLE value in SchedColor, which is why
        /// 0x0000FF is labelled red and 0x4080FF orange.
        /// </summary>
        public int TimeStampColor
        {
            get
            {
                int Color = 0xFFFFFF;

                switch (_TimeStampValue)
                {
                    case "Other End":
                        Color = 0x4080FF; // orange
                        break;
                    case "Other Start":
                        Color = 0x6FB7FF; // light orange
                        break;
                    case "Job End":
                        Color = 0x00FF00; // green
                        break;
                    case "Job Start":
                        Color = 0xAAFFAA; // light green (aqua)
                        break;
                    case "Travel End":
                        Color = 0x00E8E8; // dark yellow
                        break;
                    case "Travel Start":
                        Color = 0xAAFFFF; // light yellow
                        break;
                    case "Schedule Ended":
                        Color = 0x0000C6; // red
                        break;
                    case "Schedule Start":
                        Color = 0xA6A6FF; // light red
                        break;
                    case "Schedule Ending":
                        Color = 0x0000FF; // full red
                        break;
                    default:
                        Color = 0xFFFFFF; // white
                        break;
                }

                return Color;
            }
        }

    }


}
