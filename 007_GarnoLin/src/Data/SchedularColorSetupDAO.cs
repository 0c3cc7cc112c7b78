/*
 * Loads the colours set up for one scheme into a key-sorted map from ColorKey to ColorValue. It
 * runs one parameterised select and always disposes the connection afterwards.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using MiroRia.Data;

namespace GarnoLin.Data
{
    /// <summary>
    /// Reads the colours set up per key for a colour scheme (tblSetupSchedulerColor).
    /// </summary>
    class SchedularColorSetupDAO : DataAccessObject
    {
        public SchedularColorSetupDAO(string Connectionstring) : base(Connectionstring) { }

        /// <summary>
        /// ColorKey to ColorValue for the scheme's ColorType.
        /// </summary>
        public SortedDictionary<string, int> GetSetupColor(Enums.ColorSchemeEnum scheme)
        {
            SortedDictionary<string, int> colors = new SortedDictionary<string, int>();
            try
            {
                SqlCommand sqlCommand = new SqlCommand("select ColorKey, ColorValue from dbo.tblSetupSchedulerColor where ColorType = @ColorType");
                // The enum is sent as its short value, e.g. By_Type gives ColorType 2.
                sqlCommand.Parameters.AddWithValue("@ColorType", (short)scheme);
                DataSet dataSet = Connection.Execute_DataSet(sqlCommand);
                if (dataSet.Tables.Count > 0)
                {
                    foreach (DataRow row in dataSet.Tables[0].Rows)
                    {
                        // The indexer assignment lets a later row with the same key replace an
                        // earlier one instead of throwing. A DBNull ColorKey becomes an empty
                        // string through Convert.ToString, and a DBNull ColorValue makes
                        // Convert.ToInt32 throw.
                        colors[Convert.ToString(row["ColorKey"])] = Convert.ToInt32(row["ColorValue"]);
                    }
                }
            }
            finally
            {
                if (_connection != null)
                {
                    _connection.Dispose();
                    _connection = null;
                }
            }
            return colors;
        }
    }
}
