/*
 * Holds one row of general setup values in memory: counters, a license expiry date, company
 * contact text, default reference strings and many short-valued settings. SetupDAO.GetTop passes
 * its DataRow to the row constructor, which runs CreateItem to copy each non-null column into the
 * matching property. Every value is then exposed through plain get/set properties with no
 * validation and no computed members. Text fields default to string.Empty, numbers to zero and
 * SLicenseExpires to the local time the instance was created, and these defaults remain for any
 * column that the row holds as DBNull.
 */
using System;
using System.Data;

namespace GarnoLin.Data
{
    /// <summary>
    /// The Data Transfer Object (DTO) for the Setup entity.
    /// </summary>
    internal class SetupDTO
    {
        #region Private Members

        /// <summary>
        /// Numeric fields default to 0 and keep that value for any null column. Each field's width
        /// matches the Convert call used for it in CreateItem, so a stored value beyond that width
        /// makes the conversion throw OverflowException.
        /// </summary>
        private int _SCounter;
        private int _SWorkstations;
        /// <summary>
        /// An int, unlike most of the switch-like settings below, which are shorts; it is read with
        /// Convert.ToInt32.
        /// </summary>
        private int _SLicenseDemo;
        private short _DCJobStatus;
        private short _DSchedStart;
        private short _DSchedDuration;
        private short _DSchedTimeUnits;
        private short _DSchedSmartPane;
        private short _WOType;
        private short _WOEquipment;
        private short _WOAdds;
        private short _WOCover;
        private short _WOPrice;
        private short _WOBalance;
        private short _WOCUDF;
        private short _WOJUDF;
        private short _WOIPM;
        private short _WOGenInvoice;
        /// <summary>
        /// Only stored here; nothing in this class advances it.
        /// </summary>
        private int _NextJobNum;
        private short _WOLineQtyAndPrice;
        /// <summary>
        /// _DCJobBillType and _ESTType are ints, while the neighbouring settings are shorts.
        /// </summary>
        private int _DCJobBillType;
        private int _ESTType;
        private short _ESTLineQtyAndPrice;
        private short _SQBOrganization;
        private short _SWebInterface;
        private short _WOInActivateOnPost;
        private short _PostToQB;
        private short _ToBePrinted;
        private short _ToBePrintedBatch;
        private short _SCustomForms;
        /// <summary>
        /// Initialised from DateTime.Now in local time when the instance is constructed. A null
        /// SLicenseExpires column therefore leaves the moment the object was built, not a fixed or
        /// minimum date.
        /// </summary>
        private DateTime _SLicenseExpires = DateTime.Now;
        /// <summary>
        /// Every text field starts as string.Empty, so a DBNull column leaves an empty string
        /// rather than null. A setter can still store null later.
        /// </summary>
        private string _SQBUSorCA = string.Empty;
        private string _SCompany = string.Empty;
        private string _SAddress1 = string.Empty;
        private string _SAddress2 = string.Empty;
        private string _SCity = string.Empty;
        private string _SState = string.Empty;
        private string _SZip = string.Empty;
        private string _SPhone1 = string.Empty;
        private string _SPhone2 = string.Empty;
        private string _SEMail = string.Empty;
        private string _SWebSite = string.Empty;
        private string _DCClass = string.Empty;
        private string _DCTypeRef = string.Empty;
        private string _DCTermsRef = string.Empty;
        private string _DCSalesRepRef = string.Empty;
        private string _DCSalesTaxCodeRef = string.Empty;
        private string _DCItemSalesTaxRef = string.Empty;
        private string _DCJobTypeRef = string.Empty;
        private string _DSchedView = string.Empty;
        private string _WOHeader = string.Empty;
        private string _WONote1 = string.Empty;
        private string _WONote2 = string.Empty;
        private string _WOSummaryNotes = string.Empty;
        private string _QBCheck = string.Empty;
        private string _JobNaming = string.Empty;
        private string _ESTHeader = string.Empty;
        private string _ESTNote1 = string.Empty;
        private string _ESTNote2 = string.Empty;

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        public SetupDTO()
        {
        }

        /// <summary>
        /// Constructs an instance and immediately populates it from the
        /// passed DataRow.
        /// </summary>
        public SetupDTO(DataRow row)
        {
            // Any exception from CreateItem, such as a missing column or a failed conversion,
            // leaves the constructor and no instance is produced. SetupDAO.GetTop catches such an
            // exception for each row and logs its message.
            CreateItem(row);
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// Copies every named column into its property in a fixed order, skipping DBNull values so
        /// the current field value stays. Nothing is reset first, so a second call on the same
        /// instance overlays only the non-null columns of the new row. The row must carry every
        /// column name read here, because DataRow.IsNull throws ArgumentException for an unknown
        /// column. An exception partway through leaves the earlier properties already filled.
        /// </summary>
        public void CreateItem(DataRow row)
        {
            // Convert.ToInt32 rounds a fractional numeric value to the nearest even integer; for
            // example, 2.5 becomes 2. It throws FormatException for non-numeric text.
            if (!row.IsNull("SCounter"))
                SCounter = Convert.ToInt32(row["SCounter"]);

            if (!row.IsNull("SWorkstations"))
                SWorkstations = Convert.ToInt32(row["SWorkstations"]);

            // Convert.ToDateTime returns a DateTime column value unchanged but parses a text value
            // with the current culture. The same text can therefore yield different dates under
            // different regional settings.
            if (!row.IsNull("SLicenseExpires"))
                SLicenseExpires = Convert.ToDateTime(row["SLicenseExpires"]);

            if (!row.IsNull("SLicenseDemo"))
                SLicenseDemo = Convert.ToInt32(row["SLicenseDemo"]);

            // Text columns go through Convert.ToString, which formats a non-string value using the
            // current culture.
            if (!row.IsNull("SQBUSorCA"))
                SQBUSorCA = Convert.ToString(row["SQBUSorCA"]);

            if (!row.IsNull("SCompany"))
                SCompany = Convert.ToString(row["SCompany"]);

            if (!row.IsNull("SAddress1"))
                SAddress1 = Convert.ToString(row["SAddress1"]);

            if (!row.IsNull("SAddress2"))
                SAddress2 = Convert.ToString(row["SAddress2"]);

            if (!row.IsNull("SCity"))
                SCity = Convert.ToString(row["SCity"]);

            if (!row.IsNull("SState"))
                SState = Convert.ToString(row["SState"]);

            if (!row.IsNull("SZip"))
                SZip = Convert.ToString(row["SZip"]);

            if (!row.IsNull("SPhone1"))
                SPhone1 = Convert.ToString(row["SPhone1"]);

            if (!row.IsNull("SPhone2"))
                SPhone2 = Convert.ToString(row["SPhone2"]);

            if (!row.IsNull("SEMail"))
                SEMail = Convert.ToString(row["SEMail"]);

            if (!row.IsNull("SWebSite"))
                SWebSite = Convert.ToString(row["SWebSite"]);

            if (!row.IsNull("DCClass"))
                DCClass = Convert.ToString(row["DCClass"]);

            if (!row.IsNull("DCTypeRef"))
                DCTypeRef = Convert.ToString(row["DCTypeRef"]);

            if (!row.IsNull("DCTermsRef"))
                DCTermsRef = Convert.ToString(row["DCTermsRef"]);

            if (!row.IsNull("DCSalesRepRef"))
                DCSalesRepRef = Convert.ToString(row["DCSalesRepRef"]);

            if (!row.IsNull("DCSalesTaxCodeRef"))
                DCSalesTaxCodeRef = Convert.ToString(row["DCSalesTaxCodeRef"]);

            if (!row.IsNull("DCItemSalesTaxRef"))
                DCItemSalesTaxRef = Convert.ToString(row["DCItemSalesTaxRef"]);

            if (!row.IsNull("DCJobTypeRef"))
                DCJobTypeRef = Convert.ToString(row["DCJobTypeRef"]);

            // Convert.ToInt16 accepts -32768 to 32767 and throws OverflowException beyond that; a
            // stored 40000, for example, would stop the copy here.
            if (!row.IsNull("DCJobStatus"))
                DCJobStatus = Convert.ToInt16(row["DCJobStatus"]);

            // DSchedStart, DSchedDuration and DSchedTimeUnits are read as shorts and stored
            // without any range check or unit conversion.
            if (!row.IsNull("DSchedStart"))
                DSchedStart = Convert.ToInt16(row["DSchedStart"]);

            if (!row.IsNull("DSchedDuration"))
                DSchedDuration = Convert.ToInt16(row["DSchedDuration"]);

            // Text, unlike the neighbouring scheduler settings, which are shorts.
            if (!row.IsNull("DSchedView"))
                DSchedView = Convert.ToString(row["DSchedView"]);

            if (!row.IsNull("DSchedTimeUnits"))
                DSchedTimeUnits = Convert.ToInt16(row["DSchedTimeUnits"]);

            if (!row.IsNull("DSchedSmartPane"))
                DSchedSmartPane = Convert.ToInt16(row["DSchedSmartPane"]);

            if (!row.IsNull("WOHeader"))
                WOHeader = Convert.ToString(row["WOHeader"]);

            if (!row.IsNull("WONote1"))
                WONote1 = Convert.ToString(row["WONote1"]);

            if (!row.IsNull("WONote2"))
                WONote2 = Convert.ToString(row["WONote2"]);

            // WOType through WOGenInvoice are each read as a short. If a column arrives as a bool,
            // Convert.ToInt16 turns true into 1 and false into 0.
            if (!row.IsNull("WOType"))
                WOType = Convert.ToInt16(row["WOType"]);

            if (!row.IsNull("WOEquipment"))
                WOEquipment = Convert.ToInt16(row["WOEquipment"]);

            if (!row.IsNull("WOAdds"))
                WOAdds = Convert.ToInt16(row["WOAdds"]);

            if (!row.IsNull("WOCover"))
                WOCover = Convert.ToInt16(row["WOCover"]);

            if (!row.IsNull("WOPrice"))
                WOPrice = Convert.ToInt16(row["WOPrice"]);

            if (!row.IsNull("WOBalance"))
                WOBalance = Convert.ToInt16(row["WOBalance"]);

            if (!row.IsNull("WOCUDF"))
                WOCUDF = Convert.ToInt16(row["WOCUDF"]);

            if (!row.IsNull("WOJUDF"))
                WOJUDF = Convert.ToInt16(row["WOJUDF"]);

            if (!row.IsNull("WOIPM"))
                WOIPM = Convert.ToInt16(row["WOIPM"]);

            if (!row.IsNull("WOGenInvoice"))
                WOGenInvoice = Convert.ToInt16(row["WOGenInvoice"]);

            // Back to text columns. WOSummaryNotes, QBCheck and JobNaming use the same
            // empty-string default when null.
            if (!row.IsNull("WOSummaryNotes"))
                WOSummaryNotes = Convert.ToString(row["WOSummaryNotes"]);

            if (!row.IsNull("QBCheck"))
                QBCheck = Convert.ToString(row["QBCheck"]);

            if (!row.IsNull("JobNaming"))
                JobNaming = Convert.ToString(row["JobNaming"]);

            // Copied as an int; building this object neither reserves nor changes the number in
            // the table.
            if (!row.IsNull("NextJobNum"))
                NextJobNum = Convert.ToInt32(row["NextJobNum"]);

            if (!row.IsNull("WOLineQtyAndPrice"))
                WOLineQtyAndPrice = Convert.ToInt16(row["WOLineQtyAndPrice"]);

            // Uses Convert.ToInt32, so it accepts values above 32767 that would overflow the short
            // settings around it.
            if (!row.IsNull("DCJobBillType"))
                DCJobBillType = Convert.ToInt32(row["DCJobBillType"]);

            if (!row.IsNull("ESTHeader"))
                ESTHeader = Convert.ToString(row["ESTHeader"]);

            if (!row.IsNull("ESTNote1"))
                ESTNote1 = Convert.ToString(row["ESTNote1"]);

            if (!row.IsNull("ESTNote2"))
                ESTNote2 = Convert.ToString(row["ESTNote2"]);

            // ESTType also uses Convert.ToInt32, to match its int field, while ESTLineQtyAndPrice
            // just below is a short.
            if (!row.IsNull("ESTType"))
                ESTType = Convert.ToInt32(row["ESTType"]);

            if (!row.IsNull("ESTLineQtyAndPrice"))
                ESTLineQtyAndPrice = Convert.ToInt16(row["ESTLineQtyAndPrice"]);

            // SQBOrganization through ToBePrintedBatch follow the same short conversion and
            // overflow rule as the WO settings.
            if (!row.IsNull("SQBOrganization"))
                SQBOrganization = Convert.ToInt16(row["SQBOrganization"]);

            if (!row.IsNull("SWebInterface"))
                SWebInterface = Convert.ToInt16(row["SWebInterface"]);

            if (!row.IsNull("WOInActivateOnPost"))
                WOInActivateOnPost = Convert.ToInt16(row["WOInActivateOnPost"]);

            if (!row.IsNull("PostToQB"))
                PostToQB = Convert.ToInt16(row["PostToQB"]);

            if (!row.IsNull("ToBePrinted"))
                ToBePrinted = Convert.ToInt16(row["ToBePrinted"]);

            if (!row.IsNull("ToBePrintedBatch"))
                ToBePrintedBatch = Convert.ToInt16(row["ToBePrintedBatch"]);

            // The last column read. Any other columns in the row are ignored.
            if (!row.IsNull("SCustomForms"))
                SCustomForms = Convert.ToInt16(row["SCustomForms"]);

 
        }


        #endregion

        #region Properties

        /// <summary>
        /// Filled from the SCounter column. Nothing in this class reads it back or derives a value
        /// from it.
        /// </summary>
        public int SCounter
        {
            get
            {
                return _SCounter;
            }
            set
            {
                _SCounter = value;
            }
        }


        public int SWorkstations
        {
            get
            {
                return _SWorkstations;
            }
            set
            {
                _SWorkstations = value;
            }
        }


        /// <summary>
        /// Holds either the converted column value or the DateTime.Now default taken at
        /// construction. The setter replaces it without any range check.
        /// </summary>
        public DateTime SLicenseExpires
        {
            get
            {
                return _SLicenseExpires;
            }
            set
            {
                _SLicenseExpires = value;
            }
        }


        public int SLicenseDemo
        {
            get
            {
                return _SLicenseDemo;
            }
            set
            {
                _SLicenseDemo = value;
            }
        }


        /// <summary>
        /// Read as text with an empty-string default, and passed through unchanged.
        /// </summary>
        public string SQBUSorCA
        {
            get
            {
                return _SQBUSorCA;
            }
            set
            {
                _SQBUSorCA = value;
            }
        }


        public string SCompany
        {
            get
            {
                return _SCompany;
            }
            set
            {
                _SCompany = value;
            }
        }


        public string SAddress1
        {
            get
            {
                return _SAddress1;
            }
            set
            {
                _SAddress1 = value;
            }
        }


        public string SAddress2
        {
            get
            {
                return _SAddress2;
            }
            set
            {
                _SAddress2 = value;
            }
        }


        public string SCity
        {
            get
            {
                return _SCity;
            }
            set
            {
                _SCity = value;
            }
        }


        public string SState
        {
            get
            {
                return _SState;
            }
            set
            {
                _SState = value;
            }
        }


        public string SZip
        {
            get
            {
                return _SZip;
            }
            set
            {
                _SZip = value;
            }
        }


        public string SPhone1
        {
            get
            {
                return _SPhone1;
            }
            set
            {
                _SPhone1 = value;
            }
        }


        public string SPhone2
        {
            get
            {
                return _SPhone2;
            }
            set
            {
                _SPhone2 = value;
            }
        }


        public string SEMail
        {
            get
            {
                return _SEMail;
            }
            set
            {
                _SEMail = value;
            }
        }


        public string SWebSite
        {
            get
            {
                return _SWebSite;
            }
            set
            {
                _SWebSite = value;
            }
        }


        public string DCClass
        {
            get
            {
                return _DCClass;
            }
            set
            {
                _DCClass = value;
            }
        }


        public string DCTypeRef
        {
            get
            {
                return _DCTypeRef;
            }
            set
            {
                _DCTypeRef = value;
            }
        }


        public string DCTermsRef
        {
            get
            {
                return _DCTermsRef;
            }
            set
            {
                _DCTermsRef = value;
            }
        }


        public string DCSalesRepRef
        {
            get
            {
                return _DCSalesRepRef;
            }
            set
            {
                _DCSalesRepRef = value;
            }
        }


        public string DCSalesTaxCodeRef
        {
            get
            {
                return _DCSalesTaxCodeRef;
            }
            set
            {
                _DCSalesTaxCodeRef = value;
            }
        }


        public string DCItemSalesTaxRef
        {
            get
            {
                return _DCItemSalesTaxRef;
            }
            set
            {
                _DCItemSalesTaxRef = value;
            }
        }


        public string DCJobTypeRef
        {
            get
            {
                return _DCJobTypeRef;
            }
            set
            {
                _DCJobTypeRef = value;
            }
        }


        public short DCJobStatus
        {
            get
            {
                return _DCJobStatus;
            }
            set
            {
                _DCJobStatus = value;
            }
        }


        /// <summary>
        /// Stored as read. No property here turns it into a DateTime, unlike the day bounds in
        /// SchedularSetupDTO.
        /// </summary>
        public short DSchedStart
        {
            get
            {
                return _DSchedStart;
            }
            set
            {
                _DSchedStart = value;
            }
        }


        public short DSchedDuration
        {
            get
            {
                return _DSchedDuration;
            }
            set
            {
                _DSchedDuration = value;
            }
        }


        /// <summary>
        /// Text with an empty-string default. The setter accepts any string, including null.
        /// </summary>
        public string DSchedView
        {
            get
            {
                return _DSchedView;
            }
            set
            {
                _DSchedView = value;
            }
        }


        public short DSchedTimeUnits
        {
            get
            {
                return _DSchedTimeUnits;
            }
            set
            {
                _DSchedTimeUnits = value;
            }
        }


        public short DSchedSmartPane
        {
            get
            {
                return _DSchedSmartPane;
            }
            set
            {
                _DSchedSmartPane = value;
            }
        }


        public string WOHeader
        {
            get
            {
                return _WOHeader;
            }
            set
            {
                _WOHeader = value;
            }
        }


        public string WONote1
        {
            get
            {
                return _WONote1;
            }
            set
            {
                _WONote1 = value;
            }
        }


        public string WONote2
        {
            get
            {
                return _WONote2;
            }
            set
            {
                _WONote2 = value;
            }
        }


        public short WOType
        {
            get
            {
                return _WOType;
            }
            set
            {
                _WOType = value;
            }
        }


        public short WOEquipment
        {
            get
            {
                return _WOEquipment;
            }
            set
            {
                _WOEquipment = value;
            }
        }


        public short WOAdds
        {
            get
            {
                return _WOAdds;
            }
            set
            {
                _WOAdds = value;
            }
        }


        public short WOCover
        {
            get
            {
                return _WOCover;
            }
            set
            {
                _WOCover = value;
            }
        }


        public short WOPrice
        {
            get
            {
                return _WOPrice;
            }
            set
            {
                _WOPrice = value;
            }
        }


        public short WOBalance
        {
            get
            {
                return _WOBalance;
            }
            set
            {
                _WOBalance = value;
            }
        }


        public short WOCUDF
        {
            get
            {
                return _WOCUDF;
            }
            set
            {
                _WOCUDF = value;
            }
        }


        public short WOJUDF
        {
            get
            {
                return _WOJUDF;
            }
            set
            {
                _WOJUDF = value;
            }
        }


        public short WOIPM
        {
            get
            {
                return _WOIPM;
            }
            set
            {
                _WOIPM = value;
            }
        }


        public short WOGenInvoice
        {
            get
            {
                return _WOGenInvoice;
            }
            set
            {
                _WOGenInvoice = value;
            }
        }


        public string WOSummaryNotes
        {
            get
            {
                return _WOSummaryNotes;
            }
            set
            {
                _WOSummaryNotes = value;
            }
        }


        public string QBCheck
        {
            get
            {
                return _QBCheck;
            }
            set
            {
                _QBCheck = value;
            }
        }


        public string JobNaming
        {
            get
            {
                return _JobNaming;
            }
            set
            {
                _JobNaming = value;
            }
        }


        /// <summary>
        /// Setting this changes only the in-memory copy; nothing in this class writes it back to
        /// tblSetup.
        /// </summary>
        public int NextJobNum
        {
            get
            {
                return _NextJobNum;
            }
            set
            {
                _NextJobNum = value;
            }
        }


        public short WOLineQtyAndPrice
        {
            get
            {
                return _WOLineQtyAndPrice;
            }
            set
            {
                _WOLineQtyAndPrice = value;
            }
        }


        /// <summary>
        /// Int-typed like ESTType. Keep this type in step with the Convert.ToInt32 call in
        /// CreateItem, or assignment from the converted value stops compiling.
        /// </summary>
        public int DCJobBillType
        {
            get
            {
                return _DCJobBillType;
            }
            set
            {
                _DCJobBillType = value;
            }
        }


        public string ESTHeader
        {
            get
            {
                return _ESTHeader;
            }
            set
            {
                _ESTHeader = value;
            }
        }


        public string ESTNote1
        {
            get
            {
                return _ESTNote1;
            }
            set
            {
                _ESTNote1 = value;
            }
        }


        public string ESTNote2
        {
            get
            {
                return _ESTNote2;
            }
            set
            {
                _ESTNote2 = value;
            }
        }


        public int ESTType
        {
            get
            {
                return _ESTType;
            }
            set
            {
                _ESTType = value;
            }
        }


        public short ESTLineQtyAndPrice
        {
            get
            {
                return _ESTLineQtyAndPrice;
            }
            set
            {
                _ESTLineQtyAndPrice = value;
            }
        }


        public short SQBOrganization
        {
            get
            {
                return _SQBOrganization;
            }
            set
            {
                _SQBOrganization = value;
            }
        }


        public short SWebInterface
        {
            get
            {
                return _SWebInterface;
            }
            set
            {
                _SWebInterface = value;
            }
        }


        public short WOInActivateOnPost
        {
            get
            {
                return _WOInActivateOnPost;
            }
            set
            {
                _WOInActivateOnPost = value;
            }
        }


        public short PostToQB
        {
            get
            {
                return _PostToQB;
            }
            set
            {
                _PostToQB = value;
            }
        }


        public short ToBePrinted
        {
            get
            {
                return _ToBePrinted;
            }
            set
            {
                _ToBePrinted = value;
            }
        }


        public short ToBePrintedBatch
        {
            get
            {
                return _ToBePrintedBatch;
            }
            set
            {
                _ToBePrintedBatch = value;
            }
        }


        /// <summary>
        /// Like the other settings, it stores any short without checks.
        /// </summary>
        public short SCustomForms
        {
            get
            {
                return _SCustomForms;
            }
            set
            {
                _SCustomForms = value;
            }
        }


        #endregion
    }
}
