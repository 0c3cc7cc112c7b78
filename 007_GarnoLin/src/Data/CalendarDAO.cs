/*
 * Reads and writes calendar events through stored procedures and a scalar function, running each
 * statement on the lazily opened Connection inherited from DataAccessObject. GetAllData turns rows
 * of the first result table into EventData objects, Update sends one event's schedule fields back,
 * and IsAdditionalDateValid asks the database a yes-or-no question about a customer and a date.
 * Each public method disposes the connection in its finally block and clears the field, so the
 * next call opens a fresh one and re-reads the command timeout.
 */
using System;
using System.Collections.Generic;
using System.Data;
using MiroRia.Data;
using System.Data.SqlClient;

using GarnoLin.Data;

namespace GarnoLin.Data
{
    class CalendarDAO : DataAccessObject
    {
        private const string SELECT_SP = "execute uspGetScheduler @StartDate = '{0}', @EndDate = '{1}', @TechString = '{2}', @ColorByTimestamp = '{3}'";
        private const string SELECT_ASSETS = "execute uspGetScheduler @StartDate = '{0}', @EndDate = '{1}', @AssetsString = '{2}', @ColorByTimestamp = '{3}'";
        /// <summary>
        /// Arguments are positional, and Update fills the eight slots in this order: the text, guid
        /// and date values are quoted, while job type and user id are left bare.
        /// </summary>
        private const string UPDATE_SP = "execute uspUpdateScheduler '{0}', {1}, '{2}', '{3}', {4}, '{5}', '{6}', '{7}'";
        private const string CLASS_NAME = "CalendarDAO";

        public CalendarDAO(string Connectionstring) : base(Connectionstring) { }

        public Boolean IsAdditionalDateValid(Guid custId, DateTime testDate)
        {
            try
            {
                string sSQLString = string.Format("select dbo.fnIsAdditionalDateValid('{0}', '{1}')", custId, testDate.ToShortDateString());

                // The function's result counts as true only when it equals 1; any other integer
                // gives false.
                return Connection.Execute_Scalar_Integer(sSQLString) == 1;
            }
            finally
            {
                // This cleanup also runs when the query throws, so the exception reaches the
                // caller with the connection already disposed.
                if (_connection != null)
                {
                    _connection.Dispose();
                    _connection = null;
                }
            }
        }

        public void Update(EventData data, string LoginUser)
        {
            try
            {
                string sSQLString = string.Format(UPDATE_SP, data.EventID, Convert.ToInt16(data.JobType), data.SchedStart, data.SchedEnd, data.SchedUserId, EscapeSqlLiteral(LoginUser),
                    data.AssetID, data.OtherGuid);
                Connection.Execute_NonQuery(sSQLString);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (_connection != null)
                {
                    _connection.Dispose();
                    _connection = null;
                }
            }

            return;
        }

        public List<EventData> GetAllData(DateTime StartDate, DateTime EndDate, string Techs, int ColorByTimestamp)
        {
            System.Console.WriteLine("GetAllData requested Started on Server: {0}", CLASS_NAME);
            List<EventData> DataList = new List<EventData>();
            SqlCommand sqlCommand = null;

            try
            {
                DataSet dataSet = null;
                int intTechId = 0;
                // The first comma-separated token decides the procedure. "12,15" parses as 12 and
                // goes to @TechString, while a list of guids, or an empty string, fails to parse
                // and goes to @AssetsString. A null list throws here and is rethrown.
                if (int.TryParse(Techs.Split(',')[0], out intTechId))
                {
                    dataSet = Connection.Execute_DataSet(string.Format(SELECT_SP, StartDate.ToShortDateString(), EndDate.ToShortDateString(), EscapeSqlLiteral(Techs), ColorByTimestamp));
                }
                else
                {
                    dataSet = Connection.Execute_DataSet(string.Format(SELECT_ASSETS, StartDate.ToShortDateString(), EndDate.ToShortDateString(), EscapeSqlLiteral(Techs), ColorByTimestamp));
                }
                if (dataSet.Tables.Count > 0)
                {
                    foreach (DataRow row in dataSet.Tables[0].Rows)
                    {
                        try
                        {
                            // A row that cannot be turned into an EventData is logged and skipped,
                            // so the list can be shorter than the result table.
                            DataList.Add(new EventData(row, _SQLConnectionString));
                        }
                        catch (Exception ex)
                        {
                            System.Console.WriteLine("GetAllData requested Error while Creating Data item. {0}", ex.Message);
                            System.Diagnostics.Trace.WriteLine(ex.Message);
                        }
                    }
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
