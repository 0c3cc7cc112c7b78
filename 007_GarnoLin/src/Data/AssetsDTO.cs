/*
 * Maps one tblAssets row to an AssetID and an AName, keeping Guid.Empty and an empty string for
 * null columns.
 */
using System;
using System.Data;

namespace GarnoLin.Data
{
    /// <summary>
    /// One asset (tblAssets) shown as a schedule.
    /// </summary>
    class AssetsDTO
    {
        private Guid _AssetID = Guid.Empty;
        private string _AName = string.Empty;

        public AssetsDTO() { }
        public AssetsDTO(DataRow row)
        {
            // The id is parsed from its text form, so a value that is not a valid GUID makes new
            // Guid throw a FormatException.
            if (!row.IsNull("AssetID"))
                this._AssetID = new Guid(row["AssetID"].ToString());
            if (!row.IsNull("AName"))
                this._AName = Convert.ToString(row["AName"]);
        }

        public Guid AssetID
        {
            get { return _AssetID; }
            set { _AssetID = value; }
        }

        public string AName
        {
            get { return _AName; }
            set { _AName = value; }
        }
    }
}
