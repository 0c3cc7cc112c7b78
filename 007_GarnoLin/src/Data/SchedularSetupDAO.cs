/*
 * Reads the single scheduler setup row from tblSetupScheduler and wraps it in a SchedularSetupDTO,
 * disposing the inherited connection when done.
 */
using System;
using System.Data;
using System.Linq;
using MiroRia.Data;
using System.Data.SqlClient;

using GarnoLin.Data;

namespace GarnoLin.Data
{
    class SchedularSetupDAO : DataAccessObject
    {
        #region SQL Statements
        const string SELECT_SP = @"Select top 1 * from tblSetupScheduler";
        #endregion

        const string CLASS_NAME = "SchedularSetupDAO";

        public SchedularSetupDAO(string Connectionstring) : base(Connectionstring) { }

        /// <summary>
        /// Returns null when the table has no rows or when the row fails to convert; conversion
        /// errors are logged, not thrown. A result with no tables throws ApplicationException
        /// instead.
        /// </summary>
        public SchedularSetupDTO GetTop()
        {
            SchedularSetupDTO data = null;

            System.Console.WriteLine("GetTop requested Started on Server: {0}", CLASS_NAME);

            try
            {
                DataSet dataSet = Connection.Execute_DataSet(SELECT_SP);
                if (dataSet.Tables.Count > 0)
                {
                    // The loop keeps the last row it converts; with top 1 there is at most one
                    // row, so this is that row.
                    foreach (DataRow row in dataSet.Tables[0].Rows)
                    {
                        try
                        {
                            data = new SchedularSetupDTO(row);
                        }
                        catch (Exception ex)
                        {
                            System.Console.WriteLine("GetTop requested Error while Creating Data item. {0}", ex.Message);
                            System.Diagnostics.Trace.WriteLine(ex.Message);
                        }
                    }
                }
                else
                {
                    throw new ApplicationException("InValidSQLStatement");
                }

                System.Console.WriteLine("GetTop requested Completed on Server: {0}", CLASS_NAME);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // Clearing the field lets a later call on the same object reconnect, which also
                // re-reads the command timeout from this same table.
                if (_connection != null)
                {
                    _connection.Dispose();
                    _connection = null;
                }
            }

            return data;
        }

    }
}
