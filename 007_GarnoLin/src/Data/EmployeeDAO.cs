/*
 * Loads employee rows through the uspSchedEmployee procedure and turns them into EmployeeDTO
 * objects, either for everyone, for one name, or for a string passed as @Techs. The three methods
 * share one pattern: build a SqlCommand holding only the statement text, hand it to the inherited
 * Connection, and convert each row of the first result table. The command and the connection are
 * then disposed in finally, so the next call reconnects.
 */
using System;
using System.Collections.Generic;
using System.Data;
using MiroRia.Data;
using System.Data.SqlClient;


namespace GarnoLin.Data
{
    class EmployeeDAO : DataAccessObject
    {
        #region SQL Statements
        /// <summary>
        /// Runs the procedure with no parameters; GetAllData uses it for the unfiltered list.
        /// </summary>
        const string SELECT_SP = @"exec uspSchedEmployee";
        #endregion

        const string CLASS_NAME = "EmployeeDAO";

        public EmployeeDAO(string Connectionstring) : base(Connectionstring) { }

        public List<EmployeeDTO> GetDataByName(string EmployeeName)
        {
            System.Console.WriteLine("GetData requested Started on Server: {0}", CLASS_NAME);

            List<EmployeeDTO> DataList = new List<EmployeeDTO>();
            SqlCommand sqlCommand = null;

            int count = 0;

            try
            {
                // The command is created with text only; no connection or parameters are attached
                // to it here.
                sqlCommand = new SqlCommand(@"exec uspSchedEmployee @EmployeeName = '" + EscapeSqlLiteral(EmployeeName) + "'");
                DataSet dataSet = Connection.Execute_DataSet(sqlCommand);
                if (count == 0)
                {
                    if (dataSet.Tables.Count > 0)
                    {
                        foreach (DataRow row in dataSet.Tables[0].Rows)
                        {
                            try
                            {
                                // A row that fails to convert is written to the console and the
                                // trace and left out, so the list can hold fewer items than there
                                // are rows.
                                DataList.Add(new EmployeeDTO(row));
                            }
                            catch (Exception ex)
                            {
                                System.Console.WriteLine("GetData requested Error while Creating Data item. {0}", ex.Message);
                                System.Diagnostics.Trace.WriteLine(ex.Message);
                            }
                        }
                    }
                }
                else
                {
                    throw new ApplicationException("InValidSQLStatement");
                }
                System.Console.WriteLine("GetData requested Completed on Server: {0}", CLASS_NAME);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // The command and the connection are released whether the query succeeded or
                // threw; clearing _connection makes the next call on this object open a new one.
                if (sqlCommand != null)
                {
                    sqlCommand.Dispose();
                }

                if (_connection != null)
                {
                    _connection.Dispose();
                    _connection = null;
                }
            }

            return DataList;
        }

        public List<EmployeeDTO> GetDataById(string Techs)
        {
            System.Console.WriteLine("GetData requested Started on Server: {0}", CLASS_NAME);

            List<EmployeeDTO> DataList = new List<EmployeeDTO>();
            SqlCommand sqlCommand = null;

            int count = 0;

            try
            {
                sqlCommand = new SqlCommand(@"exec uspSchedEmployee @Techs = '" + EscapeSqlLiteral(Techs) + "'");
                DataSet dataSet = Connection.Execute_DataSet(sqlCommand);
                if (count == 0)
                {
                    if (dataSet.Tables.Count > 0)
                    {
                        foreach (DataRow row in dataSet.Tables[0].Rows)
                        {
                            try
                            {
                                // Each converted row adds one item; failures are logged and
                                // skipped as in GetDataByName.
                                DataList.Add(new EmployeeDTO(row));
                            }
                            catch (Exception ex)
                            {
                                System.Console.WriteLine("GetData requested Error while Creating Data item. {0}", ex.Message);
                                System.Diagnostics.Trace.WriteLine(ex.Message);
                            }
                        }
                    }
                }
                else
                {
                    throw new ApplicationException("InValidSQLStatement");
                }
                System.Console.WriteLine("GetData requested Completed on Server: {0}", CLASS_NAME);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (sqlCommand != null)
                {
                    sqlCommand.Dispose();
                }

                if (_connection != null)
                {
                    _connection.Dispose();
                    _connection = null;
                }
            }

            return DataList;
        }

        /// <summary>
        /// Unfiltered list: runs SELECT_SP as it stands, with the same row conversion, logging and
        /// cleanup as the two filtered methods.
        /// </summary>
        public List<EmployeeDTO> GetAllData()
        {
            System.Console.WriteLine("GetAllData requested Started on Server: {0}", CLASS_NAME);

            List<EmployeeDTO> DataList = new List<EmployeeDTO>();
            SqlCommand sqlCommand = null;

            int count = 0;

            try
            {
                // SELECT_SP carries no caller input, so nothing needs escaping here.
                sqlCommand = new SqlCommand(SELECT_SP);
                DataSet dataSet = Connection.Execute_DataSet(sqlCommand);
                if (count == 0)
                {
                    if (dataSet.Tables.Count > 0)
                    {
                        foreach (DataRow row in dataSet.Tables[0].Rows)
                        {
                            try
                            {
                                DataList.Add(new EmployeeDTO(row));
                            }
                            catch (Exception ex)
                            {
                                System.Console.WriteLine("GetAllData requested Error while Creating Data item. {0}", ex.Message);
                                System.Diagnostics.Trace.WriteLine(ex.Message);
                            }
                        }
                    }
                }
                else
                {
                    throw new ApplicationException("InValidSQLStatement");
                }
                System.Console.WriteLine("GetAllData requested Completed on Server: {0}", CLASS_NAME);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (sqlCommand != null)
                {
                    sqlCommand.Dispose();
                }

                if (_connection != null)
                {
                    _connection.Dispose();
                    _connection = null;
                }
            }

            return DataList;
        }

    }
}
