using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.IO;
using System.Reflection;

namespace ZALDETIA.FENMEROConnectivityTests
{
    /// <summary>
    /// Looks up suggested fixes for an error code in FENMEROConnectivityResolutions.xls, which sits in
    /// the same folder as this assembly.
    /// </summary>
    public class FENMEROConnectivityResolutions
    {
        #region Methods
        /// <summary>
        /// Reads the resolutions for an error code from the resolutions spreadsheet beside the executing assembly.
        /// </summary>
        /// <param name="errorCode"></param>
        /// <returns></returns>
        public static List<string> GetResolutions(int errorCode)
        {
            List<string> resolutions = new List<string>();

            var excelPath = "";
            string location = Assembly.GetExecutingAssembly().Location;
            excelPath = Path.Combine(Path.GetDirectoryName(location), "FENMEROConnectivityResolutions.xls");

            if (File.Exists(excelPath))
            {
                // The worksheet name is the error code, and the "$" suffix is how the Jet provider
                // names a worksheet as a table. Code 9001 reads sheet "9001$".
                string excelSheet = errorCode.ToString() + "$"; // Error code corresponds to sheet with the name of error code in the XLS

                // HDR=No makes the first row data rather than column names, so row one is returned
                // as a suggestion too.
                string connString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=\"" + excelPath + "\";Extended Properties=\"Excel 8.0;HDR=No;\"";
                string sqlSelect = string.Format("SELECT * FROM [{0}]", excelSheet);

                try
                {
                    using (OleDbConnection oleDbConnection = new OleDbConnection(connString))
                    using (OleDbCommand oleDbCommand = new OleDbCommand(sqlSelect, oleDbConnection))
                    {
                        oleDbConnection.Open();

                        //Verify a sheet with the error code exists before attempting to read from it.  An error will be thrown if it doesn't exist
                        //and it will also close the connection.  Putting the error code as the sheet name of the XLS is the only way to keep developers
                        //in stream while adding more documentation.
                        if (ResolutionSheetExists(oleDbConnection, excelSheet))
                        {
                            using (OleDbDataReader reader = oleDbCommand.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    // Only the first column is read. Values are trimmed, and blank
                                    // cells are skipped.
                                    string readItem = Convert.ToString(reader[0]).Trim();
                                    if (!string.IsNullOrEmpty(readItem))
                                    {
                                        resolutions.Add(readItem);
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Report the real error message as a resolution entry.
                    resolutions.Add(string.Format(FENMEROConnectivityTestsResources.Strings.FENMEROConnectivityResolutionsError, Environment.NewLine, errorCode.ToString(), excelPath, ex.Message));
                }
            }
            else
            {
                // A missing XLS is reported as an informational resolution entry.
                resolutions.Add(string.Format(FENMEROConnectivityTestsResources.Strings.FENMEROConnectivityResolutionFileNotExist, excelPath));
            }

            // The list is never empty when the file is missing or reading fails, because a message
            // entry is added instead.
            return resolutions;
        }

        /// <summary>
        /// This method should not be changed.  It is used internally to see if a sheet exists with the sheetname that was searched for.
        /// Returns true if the sheetname exists
        /// </summary>
        internal static bool ResolutionSheetExists(OleDbConnection oConnXLS, string sXLSSheet)
        {
            bool bExist = false;

            foreach (System.Data.DataRow dr in
                     oConnXLS.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, null).Rows)
            {
                // Matches the exact name, ignoring the quotes the provider may put around it.
                if (string.Equals(dr["TABLE_NAME"].ToString().Trim('\''), sXLSSheet, StringComparison.OrdinalIgnoreCase))
                {
                    bExist = true;
                    break;
                }
            }

            return bExist;
        }
        #endregion
    }
}
