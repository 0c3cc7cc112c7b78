/*
 * Reads the setup row from tblSetup and returns it as a SetupDTO. GetTop runs a fixed text query
 * through the inherited Connection and builds a DTO from each returned row. In its finally block
 * it disposes both the command and the inherited _connection, whether or not the query succeeded.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;

namespace GarnoLin.Data
{
    /// <summary>
    /// The Data Access Object (DAO) for the Setup entity.
    /// </summary>
    internal class SetupDAO : DataAccessObject
    {
        #region Constants

        /// <summary>
        /// Inline SQL rather than a procedure name. "top 1" without ORDER BY returns at most one
        /// row, and SQL Server decides which one.
        /// </summary>
        private const string SELECT_SP = "Select top 1 * from tblSetup";

        private const string CLASS_NAME = "SetupDAO";

        #endregion

        #region Constructors

        public SetupDAO(string Connectionstring)
            : base(Connectionstring)
        {

        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Select the Setup with the first SCounter column entry
        /// </summary>
        public SetupDTO GetTop()
        {
            // Stays null when the table has no rows or when its only row fails to convert, so
            // callers must handle a null result.
            SetupDTO loadedDTO = null;
            Console.WriteLine("GetTop requested Started on Server: {0}", CLASS_NAME);


            SqlCommand sqlcomm = null;
            try
            {
                sqlcomm = new SqlCommand(SELECT_SP);

                DataSet ds = this.Connection.Execute_DataSet(sqlcomm);

                // A DataSet with no tables is raised as ApplicationException. A table with no rows
                // instead falls through, and the method returns null.
                if (ds.Tables.Count > 0)
                {
                    foreach (DataRow row in ds.Tables[0].Rows)
                    {
                        try
                        {
                            // Each row overwrites the previous result, so with more than one row
                            // the last successful one would win; "top 1" caps this at one row.
                            loadedDTO = new SetupDTO(row);
                        }
                        catch (Exception ex)
                        {
                            //Log
                            Console.WriteLine("GetTop requested Error while Creating Data item. {0}", ex.Message);
                            Trace.WriteLine(ex.Message);
                        }
                    }
                }
                else
                {
                    throw new ApplicationException("InValidSQLStatement");
                }



                Console.WriteLine("GetTop requested Completed on Server: {0}", CLASS_NAME);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (sqlcomm != null)
                    sqlcomm.Dispose();

                // The inherited connection is disposed and the field set to null after every call,
                // whether it succeeded or failed.
                if (this._connection != null)
                {
                    _connection.Dispose();
                    _connection = null;
                }
            }

            return loadedDTO;
        }

        #endregion
    }
}
