/*
 * Sets up a window-and-door configurator for a brand from the newest stored version, then takes
 * the connection string of its SQLite data access. That string is used to return the rows of the
 * attribute tables for one group. The constructor must finish before any query, since all three
 * query methods open their own connection with LocalConnectionString. Each query fills a new
 * DataTable and discards errors raised while filling. A caller can therefore get an empty table
 * either because the group has no rows or because the query failed.
 */
using System;
using TormeVex;
using Microsoft.Win32;
using System.IO;
using WeltaRia;
using ZALDETIA.CallOldParadigm;
using ZALDETIA.Data;
using System.Data.SQLite;
using System.Data;

namespace CydeTro
{
    class PK
    {
        private ConfiguratorStruct oWDConfiguratorStruct = null;
        private string DatabasePath = null;
        private string LocalConnectionString = null;

        /// <summary>
        /// Every property is copied onto the configurator before InitializeNoDomain runs, and the
        /// data access is read only after it.
        /// </summary>
        public PK(ZALDETIA.ApplicationObject.clsApplicationObject AppObject, Int32 BrandID)
        {
            WeltaRia.Data.LocalDataAccess localDataAccess = null;
            IConfiguratorNoDomain crateConfigurator = new WindowAndDoorConfigurator();

            oWDConfiguratorStruct = AppObject.LocalDataAccess.GetNewestVersion(AppObject.LocalDataAccess.GetConfiguratorID(ConfiguratorTypes.WindowAndDoor));
            CallConfigurator.SetupBrandPKVersionsAndDLLList((IConfigurator)crateConfigurator, crateConfigurator, oWDConfiguratorStruct, Guid.Empty, 0, AppObject.LocalDataAccess, AppObject, true, null);
            crateConfigurator.CompiledPKDLLType = oWDConfiguratorStruct.CompiledPKDLLType;
            crateConfigurator.ConfiguratorType = oWDConfiguratorStruct.ConfiguratorType;
            crateConfigurator.CurrentVersion = oWDConfiguratorStruct.Version;            
            crateConfigurator.CurrentVersionNumber = oWDConfiguratorStruct.VersionNumber;
            crateConfigurator.ConfiguratorID = oWDConfiguratorStruct.ConfiguratorID;

            crateConfigurator.PrivatePath = oWDConfiguratorStruct.WorkingPath;

            // Joins the working path to the folder that holds the assembly of ProgrammingPoints;
            // for example, folder C:\App and working path PK give C:\App\PK.
            var sPath = Path.GetDirectoryName(typeof(ProgrammingPoints).Assembly.Location) + "\\" + oWDConfiguratorStruct.WorkingPath;
            crateConfigurator.OperatingPath = sPath;
            crateConfigurator.PKPath = sPath;
            crateConfigurator.DebugMode = false;
            crateConfigurator.PKVersionNumber = oWDConfiguratorStruct.PKVersion;
            crateConfigurator.LocalDataAccessType = WeltaRia.LocalDataAccessTypes.SQLite;
            ((WindowAndDoorConfigurator)crateConfigurator).CurrentBrandID = BrandID;


            crateConfigurator.InitializeNoDomain(null);

            // This cast throws InvalidCastException if the data access is of another type.
            localDataAccess = (WeltaRia.Data.LocalDataAccess)((WindowAndDoorConfigurator)crateConfigurator).CurrentDataAccess;
            LocalConnectionString = localDataAccess.ConnectionString;
            DatabasePath = Path.Combine(localDataAccess.PKPath, "paradigmplus.db3");
        }

        /// <summary>
        /// Returns every column of Attributes for the group. Open sits outside the try, so a failed
        /// open throws, while a failed fill returns the table as it stands.
        /// </summary>
        public DataTable GetAttributeTableGeneric(Int32 GroupID)
        {
            DataTable dtABE = new DataTable();

            var sSQL = "SELECT * FROM Attributes WHERE GroupID = @GroupID";
            var query = sSQL;
            using (var cnn = new SQLiteConnection(LocalConnectionString))
            using (var da = new SQLiteDataAdapter(query, cnn))
            {
                // The group ID is passed as a parameter rather than concatenated into the SQL
                // text.
                da.SelectCommand.Parameters.AddWithValue("@GroupID", GroupID);
                cnn.Open(); try
                {
                    da.Fill(dtABE);
                }
                catch
                {

                }
                finally
                {
                    cnn.Close();
                }
            }
            return dtABE;
        }
        /// <summary>
        /// Same as GetAttributeTableGeneric, but limited to the three attribute columns, the
        /// description and the value.
        /// </summary>
        public DataTable GetAttributeTable(Int32 GroupID)
        {
            DataTable dtABE = new DataTable();

            var sSQL = "SELECT Attr1, Attr2, Attr3, fldDesc, AttrValue FROM Attributes WHERE GroupID = @GroupID";
            var query = sSQL;
            using (var cnn = new SQLiteConnection(LocalConnectionString))
            using (var da = new SQLiteDataAdapter(query, cnn))
            {
                da.SelectCommand.Parameters.AddWithValue("@GroupID", GroupID);
                cnn.Open();
                try
                {
                    da.Fill(dtABE);
                }
                catch
                {

                }
                finally
                {
                    cnn.Close();
                }
            }
            return dtABE;
        }

        /// <summary>
        /// Follows the same pattern, reading all columns of AttrPricing for the group.
        /// </summary>
        public DataTable GetPricingAttributeTable(Int32 GroupID)
        {
            DataTable dtABE = new DataTable();

            var sSQL = "SELECT * FROM AttrPricing WHERE GroupID = @GroupID";
            var query = sSQL;
            using (var cnn = new SQLiteConnection(LocalConnectionString))
            using (var da = new SQLiteDataAdapter(query, cnn))
            {
                da.SelectCommand.Parameters.AddWithValue("@GroupID", GroupID);
                cnn.Open();
                try
                {
                    da.Fill(dtABE);
                }
                catch
                {
                }
                finally
                {
                    cnn.Close();
                }
            }
            return dtABE;
        }

        /// <summary>
        /// Exposes the version record loaded in the constructor.
        /// </summary>
        public ConfiguratorStruct WDConfiguratorStruct
        {
            get { return oWDConfiguratorStruct; }
        }
    }
}
