/*
 * Holds one employee's id, initials and full name, filled from a result row by CreateItem or set
 * through the properties.
 */
using System;
using System.Data;

namespace GarnoLin.Data
{
    class EmployeeDTO
    {
        private int _UserId;
        private string _UInitial = string.Empty;
        private string _UFullName = string.Empty;

        public EmployeeDTO(){ }
        public EmployeeDTO(DataRow row)
        {
            CreateItem(row);
        }

        /// <summary>
        /// A DBNull column leaves the default of 0 or an empty string; a column missing from the
        /// row's table makes IsNull throw.
        /// </summary>
        public void CreateItem(DataRow row)
        {

            if (!row.IsNull("UserId"))
                this._UserId = Convert.ToInt32(row["UserId"]);
            if (!row.IsNull("UInitial"))
                this._UInitial = Convert.ToString(row["UInitial"]);
            if (!row.IsNull("UFullName"))
                this._UFullName = Convert.ToString(row["UFullName"]);
        }

        public int UserId
        {
            get { return _UserId; }
            set { _UserId = value; }
        }

        public string UInitial
        {
            get { return _UInitial; }
            set { _UInitial = value; }
        }

        public string UFullName
        {
            get { return _UFullName; }
            set { _UFullName = value; }
        }

    }
}
