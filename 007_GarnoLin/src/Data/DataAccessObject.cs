/*
 * Base for the data classes: it keeps the connection string, opens the Database on first use of
 * Connection and escapes quotes for SQL literals.
 */
using System;
using System.Linq;
using MiroRia.Data;

namespace GarnoLin.Data
{
    class DataAccessObject
    {
        protected Database _connection;
        protected string _SQLConnectionString = string.Empty;

        public DataAccessObject(string SQLConnectionString)
        {
            _SQLConnectionString = SQLConnectionString;
        }

        protected static string EscapeSqlLiteral(string value)
        {
            // Doubles each single quote so the text stays inside a quoted literal, so it's becomes
            // it''s; null becomes an empty string.
            return value == null ? string.Empty : value.Replace("'", "''");
        }

        internal Database Connection
        {
            get 
            {
                // Built only when the field is null; the derived classes dispose and clear it
                // after each call, so each call builds a new connection.
                if (_connection == null)
                {
                    
                    string connectionString = MiroRia.Data.Database.SQLServer_ODBC_to_OLEDB(_SQLConnectionString);
                    
                    _connection = new Database(DataObject.DATABASE_TYPE.SQLSERVER, connectionString);

                    int intCommandTimeout = 60;
                    try
                    {
                        // The timeout comes from the first row of the setup table. A failed read
                        // keeps 60, zero or a negative value becomes 60, and anything under 30 is
                        // raised to 30, so 15 gives 30 and 120 stays 120.
                        intCommandTimeout = _connection.Execute_Scalar_Integer("select top 1 SqlCmdTimeoutSec from dbo.tblSetupScheduler with(nolock)");
                    }
                    catch (Exception)
                    {
                        // defalut to 60 sec on error
                    }
                    if (intCommandTimeout <= 0)
                        intCommandTimeout = 60;

                    if (intCommandTimeout < 30)
                        intCommandTimeout = 30;
                  
                    _connection.CommandTimeoutSeconds = intCommandTimeout;
                    _connection.OverrideCommandTimeout = true;
                }
                return _connection;  
            }
        }
    }
}
