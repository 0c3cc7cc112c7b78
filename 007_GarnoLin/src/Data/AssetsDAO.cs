/*
 * Looks up assets by name. GetDataByName turns a comma-separated list into one SQL parameter per
 * name and runs a single select through the base class's Connection. It maps each row to an
 * AssetsDTO and then disposes the connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using MiroRia.Data;

namespace GarnoLin.Data
{
    /// <summary>
    /// Reads the assets (tblAssets) to show as schedules.
    /// </summary>
    class AssetsDAO : DataAccessObject
    {
        const string CLASS_NAME = "AssetsDAO";

        public AssetsDAO(string Connectionstring) : base(Connectionstring) { }

        /// <summary>
        /// The assets named in a comma-separated list, by name.
        /// </summary>
        public List<AssetsDTO> GetDataByName(string Assets)
        {
            System.Console.WriteLine("GetDataByName requested Started on Server: {0}", CLASS_NAME);
            List<AssetsDTO> DataList = new List<AssetsDTO>();
            try
            {
                SqlCommand sqlCommand = new SqlCommand();
                List<string> names = new List<string>();
                foreach (string name in Assets.Split(','))
                {
                    // Each name gets its own parameter, numbered by the running count; e.g.
                    // "Truck, Van" gives @p0 = Truck and @p1 = Van, and the query reads in (@p0,
                    // @p1). An empty Assets string still yields one parameter holding an empty
                    // name.
                    string p = "@p" + names.Count;
                    names.Add(p);
                    sqlCommand.Parameters.AddWithValue(p, name.Trim());
                }
                sqlCommand.CommandText = "select AssetID, AName from dbo.tblAssets where AName in (" + string.Join(", ", names) + ") order by AName";
                DataSet dataSet = Connection.Execute_DataSet(sqlCommand);
                if (dataSet.Tables.Count > 0)
                {
                    foreach (DataRow row in dataSet.Tables[0].Rows)
                    {
                        DataList.Add(new AssetsDTO(row));
                    }
                }
            }
            finally
            {
                // Runs whether or not the query throws; it disposes the connection and clears the
                // field so it is not disposed twice.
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
