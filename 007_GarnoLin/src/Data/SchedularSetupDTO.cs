/*
 * Holds one row of scheduler settings in memory and turns its minute counts into times of day. A
 * DataRow is copied in through CreateItem, called either by the row constructor or later by a
 * caller, and every value is then read or replaced through plain get/set properties. The four
 * day-bound fields count minutes from midnight. StartTime, EndTime, PrimeStartTime and
 * PrimeEndTime multiply them by the ticks in one minute to build DateTime values on the first day
 * of the DateTime range, and DayLength subtracts the two prime bounds. Columns that hold DBNull
 * leave the field defaults in place.
 */
using System;
using System.Data;

namespace GarnoLin.Data
{
    /// <summary>
    /// The Data Transfer Object (DTO) for the SchedularSetup entity.
    /// </summary>
    internal class SchedularSetupDTO
    {
        #region Constants

        /// <summary>
        /// A read-only instance field rather than a const, holding TimeSpan.TicksPerMinute, which
        /// is 600,000,000 ticks. It is a long, so multiplying it by a short day-bound value is done
        /// in 64-bit arithmetic and cannot overflow for any short input.
        /// </summary>
        private readonly long TICKS_PER_MIN = TimeSpan.TicksPerMinute; //ticks in one minute

        #endregion

        #region Private Members

        private int _Id;
        /// <summary>
        /// Defaults to 0, which StartTime turns into 00:00 when the row leaves DSchedBegin null.
        /// </summary>
        private short _DSchedBegin;
        private short _ShowHistory;
        private short _ShowSummaryJobTotal;
        /// <summary>
        /// Defaults to 0 and is only stored; this class never interprets it.
        /// </summary>
        private int _DSchedRefreshRate;
        /// <summary>
        /// Every text field starts as string.Empty, so a DBNull column leaves an empty string
        /// rather than null. A caller can still put null in through the setter.
        /// </summary>
        private string _SchedField1 = string.Empty;
        private string _SchedField2 = string.Empty;
        private string _SchedField3 = string.Empty;
        private string _SchedField4 = string.Empty;
        private string _SchedField5 = string.Empty;
        private string _SchedField6 = string.Empty;
        private string _SchedField7 = string.Empty;
        private string _SchedField8 = string.Empty;
        private string _SchedField9 = string.Empty;
        /// <summary>
        /// 1439 minutes is 23 hours 59 minutes, so EndTime defaults to 23:59 when the row supplies
        /// no DSchedEnd.
        /// </summary>
        private short _DSchedEnd = 1439;
        /// <summary>
        /// 480 minutes is 8 hours, so PrimeStartTime defaults to 08:00.
        /// </summary>
        private short _DSchedPrimeBegin = 480;
        /// <summary>
        /// 1020 minutes is 17 hours, so PrimeEndTime defaults to 17:00 and DayLength defaults to
        /// 1020 - 480 = 540.
        /// </summary>
        private short _DSchedPrimeEnd = 1020;
        /// <summary>
        /// The nine waiting-list strings use the same empty-string default as the SchedField
        /// strings.
        /// </summary>
        private string _WaitingList1 = string.Empty;
        private string _WaitingList2 = string.Empty;
        private string _WaitingList3 = string.Empty;
        private string _WaitingList4 = string.Empty;
        private string _WaitingList5 = string.Empty;
        private string _WaitingList6 = string.Empty;
        private string _WaitingList7 = string.Empty;
        private string _WaitingList8 = string.Empty;
        private string _WaitingList9 = string.Empty;

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        public SchedularSetupDTO()
        {
        }

        /// <summary>
        /// Constructs an instance and immediately populates it from the
        /// passed DataRow.
        /// </summary>
        public SchedularSetupDTO(DataRow row)
        {
            // Delegates to CreateItem, so the same null rules apply. Any exception from a missing
            // column or a failed conversion leaves the constructor, and no instance is produced.
            CreateItem(row);
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// Copies each named column into the matching property, with one guarded assignment per
        /// column. A DBNull column is skipped and keeps the value the field already had. A second
        /// call therefore merges rather than resets: a null in the new row leaves the earlier value
        /// in place. The row must contain every column named here, because DataRow.IsNull throws
        /// ArgumentException for an unknown name.
        /// </summary>
        public void CreateItem(DataRow row)
        {
            // Convert.ToInt32 accepts any convertible value; for example, decimal 7.5 rounds to
            // even and gives 8. Non-numeric text throws FormatException and stops the copy with
            // the earlier fields already set.
            if (!row.IsNull("Id"))
                Id = Convert.ToInt32(row["Id"]);

            // Convert.ToString formats a non-string column value with the current culture, so a
            // number or date stored here comes back as culture-dependent text.
            if (!row.IsNull("SchedField1"))
                SchedField1 = Convert.ToString(row["SchedField1"]);

            if (!row.IsNull("SchedField2"))
                SchedField2 = Convert.ToString(row["SchedField2"]);

            if (!row.IsNull("SchedField3"))
                SchedField3 = Convert.ToString(row["SchedField3"]);

            if (!row.IsNull("SchedField4"))
                SchedField4 = Convert.ToString(row["SchedField4"]);

            if (!row.IsNull("SchedField5"))
                SchedField5 = Convert.ToString(row["SchedField5"]);

            if (!row.IsNull("SchedField6"))
                SchedField6 = Convert.ToString(row["SchedField6"]);

            if (!row.IsNull("SchedField7"))
                SchedField7 = Convert.ToString(row["SchedField7"]);

            if (!row.IsNull("SchedField8"))
                SchedField8 = Convert.ToString(row["SchedField8"]);

            if (!row.IsNull("SchedField9"))
                SchedField9 = Convert.ToString(row["SchedField9"]);

            // Convert.ToInt16 throws OverflowException outside -32768..32767. A negative value
            // within that range is stored, but StartTime then throws ArgumentOutOfRangeException
            // when it builds a DateTime from negative ticks.
            if (!row.IsNull("DSchedBegin"))
                DSchedBegin = Convert.ToInt16(row["DSchedBegin"]);

            // Any short is stored as it is; nothing checks that DSchedEnd lies after DSchedBegin
            // or below 1440.
            if (!row.IsNull("DSchedEnd"))
                DSchedEnd = Convert.ToInt16(row["DSchedEnd"]);

            if (!row.IsNull("DSchedPrimeBegin"))
                DSchedPrimeBegin = Convert.ToInt16(row["DSchedPrimeBegin"]);

            if (!row.IsNull("DSchedPrimeEnd"))
                DSchedPrimeEnd = Convert.ToInt16(row["DSchedPrimeEnd"]);

            // ShowHistory and ShowSummaryJobTotal are kept as shorts exactly as read, with no
            // range enforced.
            if (!row.IsNull("ShowHistory"))
                ShowHistory = Convert.ToInt16(row["ShowHistory"]);

            if (!row.IsNull("ShowSummaryJobTotal"))
                ShowSummaryJobTotal = Convert.ToInt16(row["ShowSummaryJobTotal"]);

            if (!row.IsNull("WaitingList1"))
                WaitingList1 = Convert.ToString(row["WaitingList1"]);

            if (!row.IsNull("WaitingList2"))
                WaitingList2 = Convert.ToString(row["WaitingList2"]);

            if (!row.IsNull("WaitingList3"))
                WaitingList3 = Convert.ToString(row["WaitingList3"]);

            if (!row.IsNull("WaitingList4"))
                WaitingList4 = Convert.ToString(row["WaitingList4"]);

            if (!row.IsNull("WaitingList5"))
                WaitingList5 = Convert.ToString(row["WaitingList5"]);

            if (!row.IsNull("WaitingList6"))
                WaitingList6 = Convert.ToString(row["WaitingList6"]);

            if (!row.IsNull("WaitingList7"))
                WaitingList7 = Convert.ToString(row["WaitingList7"]);

            if (!row.IsNull("WaitingList8"))
                WaitingList8 = Convert.ToString(row["WaitingList8"]);

            if (!row.IsNull("WaitingList9"))
                WaitingList9 = Convert.ToString(row["WaitingList9"]);

            // Read last and, unlike the day bounds, converted to a 32-bit int.
            if (!row.IsNull("DSchedRefreshRate"))
                DSchedRefreshRate = Convert.ToInt32(row["DSchedRefreshRate"]);
        }


        #endregion

        #region Properties

        /// <summary>
        /// Filled from the row's Id column; no computed property here uses it.
        /// </summary>
        public int Id
        {
            get
            {
                return _Id;
            }
            set
            {
                _Id = value;
            }
        }


        public string SchedField1
        {
            get
            {
                return _SchedField1;
            }
            set
            {
                _SchedField1 = value;
            }
        }


        public string SchedField2
        {
            get
            {
                return _SchedField2;
            }
            set
            {
                _SchedField2 = value;
            }
        }


        public string SchedField3
        {
            get
            {
                return _SchedField3;
            }
            set
            {
                _SchedField3 = value;
            }
        }


        public string SchedField4
        {
            get
            {
                return _SchedField4;
            }
            set
            {
                _SchedField4 = value;
            }
        }


        public string SchedField5
        {
            get
            {
                return _SchedField5;
            }
            set
            {
                _SchedField5 = value;
            }
        }


        public string SchedField6
        {
            get
            {
                return _SchedField6;
            }
            set
            {
                _SchedField6 = value;
            }
        }


        public string SchedField7
        {
            get
            {
                return _SchedField7;
            }
            set
            {
                _SchedField7 = value;
            }
        }


        public string SchedField8
        {
            get
            {
                return _SchedField8;
            }
            set
            {
                _SchedField8 = value;
            }
        }


        public string SchedField9
        {
            get
            {
                return _SchedField9;
            }
            set
            {
                _SchedField9 = value;
            }
        }


        /// <summary>
        /// Minutes from midnight for the general day start. StartTime derives from it on each read,
        /// so a change here shows at the next read.
        /// </summary>
        public short DSchedBegin
        {
            get
            {
                return _DSchedBegin;
            }
            set
            {
                _DSchedBegin = value;
            }
        }


        public short DSchedEnd
        {
            get
            {
                return _DSchedEnd;
            }
            set
            {
                _DSchedEnd = value;
            }
        }


        public short DSchedPrimeBegin
        {
            get
            {
                return _DSchedPrimeBegin;
            }
            set
            {
                _DSchedPrimeBegin = value;
            }
        }


        public short DSchedPrimeEnd
        {
            get
            {
                return _DSchedPrimeEnd;
            }
            set
            {
                _DSchedPrimeEnd = value;
            }
        }


        public short ShowHistory
        {
            get
            {
                return _ShowHistory;
            }
            set
            {
                _ShowHistory = value;
            }
        }


        public short ShowSummaryJobTotal
        {
            get
            {
                return _ShowSummaryJobTotal;
            }
            set
            {
                _ShowSummaryJobTotal = value;
            }
        }


        public string WaitingList1
        {
            get
            {
                return _WaitingList1;
            }
            set
            {
                _WaitingList1 = value;
            }
        }


        public string WaitingList2
        {
            get
            {
                return _WaitingList2;
            }
            set
            {
                _WaitingList2 = value;
            }
        }


        public string WaitingList3
        {
            get
            {
                return _WaitingList3;
            }
            set
            {
                _WaitingList3 = value;
            }
        }


        public string WaitingList4
        {
            get
            {
                return _WaitingList4;
            }
            set
            {
                _WaitingList4 = value;
            }
        }


        public string WaitingList5
        {
            get
            {
                return _WaitingList5;
            }
            set
            {
                _WaitingList5 = value;
            }
        }


        public string WaitingList6
        {
            get
            {
                return _WaitingList6;
            }
            set
            {
                _WaitingList6 = value;
            }
        }


        public string WaitingList7
        {
            get
            {
                return _WaitingList7;
            }
            set
            {
                _WaitingList7 = value;
            }
        }


        public string WaitingList8
        {
            get
            {
                return _WaitingList8;
            }
            set
            {
                _WaitingList8 = value;
            }
        }


        public string WaitingList9
        {
            get
            {
                return _WaitingList9;
            }
            set
            {
                _WaitingList9 = value;
            }
        }

        public int DSchedRefreshRate
        {
            get
            {
                return _DSchedRefreshRate;
            }
            set
            {
                _DSchedRefreshRate = value;
            }
        }

        /// <summary>
        /// Specific Prime Day Length property
        /// </summary>
        public int DayLength
        {
            get
            {
                // Computed fresh on each read as prime end minus prime begin, in minutes; with the
                // defaults, 1020 - 480 = 540, which is nine hours. The result is negative when
                // DSchedPrimeEnd is set below DSchedPrimeBegin, since the setters do not order the
                // two.
                return this.DSchedPrimeEnd - this.DSchedPrimeBegin;
            }
        }

        /// <summary>
        /// General Scheduler Day Start Time
        /// </summary>
        public DateTime StartTime
        {
            get
            {
                // Builds a DateTime whose ticks equal the minutes times TICKS_PER_MIN, so the
                // result falls on 1 January of year 1 and only its time of day matters;
                // DSchedBegin 90 gives 01:30. A value of 1440 or more rolls onto the following
                // days.
                return new DateTime(TICKS_PER_MIN * this.DSchedBegin);
            }
        }

        /// <summary>
        /// General Scheduler Day End Time 
        /// </summary>
        public DateTime EndTime
        {
            get
            {
                // Same conversion for DSchedEnd; the default 1439 gives 23:59, one minute before
                // the next day.
                return new DateTime(TICKS_PER_MIN * this.DSchedEnd);
            }
        }

        /// <summary>
        /// Prime Hour Start Time
        /// </summary>
        public DateTime PrimeStartTime
        {
            get
            {
                // Same conversion for DSchedPrimeBegin; 480 gives 08:00.
                return new DateTime(TICKS_PER_MIN * this.DSchedPrimeBegin);
            }
        }

        /// <summary>
        /// Prime Hour End Time
        /// </summary>
        public DateTime PrimeEndTime
        {
            get
            {
                // Same conversion for DSchedPrimeEnd; 1020 gives 17:00. Nothing keeps the prime
                // window inside the StartTime..EndTime window.
                return new DateTime(TICKS_PER_MIN * this.DSchedPrimeEnd);
            }
        }

        #endregion
    }
}
