/*
 * Drives the creation of a local database from SQL Server and relays its progress to subscribers.
 * DoVersion builds a CreateLocalDatabaseFromSQLServer from the settings captured by the
 * constructor, subscribes to its three events, runs CreateLocalDB and then unsubscribes. Each
 * forwarded event copies the sender's value into a field here and raises the matching event, so
 * listeners read the value back through the IStatusMessage properties. A failure becomes a false
 * result, a status message, and the table being processed, exposed as FailedTableName.
 */
using System;
using System.Data.SqlClient;

using WeltaRia;
using WeltaRiaEditor;
namespace ZALDETIA.CreateLocalDatabase
{
    /// <summary>
    /// In DBFactory, OleDb maps to Jet .mdb files and SQLite maps to .db3 files.
    /// </summary>
    public enum DataProviderType
    {
        OleDb,
        SQLite
    }

    /// <summary>
    /// Forwarding handlers cast the event sender to this interface, so any object whose events are
    /// forwarded must implement it.
    /// </summary>
    public interface IStatusMessage
    {
        string Message
        {
            get;
        }

        int recordCount
        {
            get;
        }

        int currentRecord
        {
            get;
        }
    }
    public class PublishPKInfoByBrand
    {
        public NFRCTableInfo TableInfo;
        public bool UseNFRCRatingsReleaseFunctionality
        {
            get
            {
                // Casting to object forces a reference comparison, so any overloaded != operator
                // on NFRCTableInfo is bypassed.
                return (object)TableInfo != null;
            }
        }
        public System.Collections.Generic.List<string> NFRCRatingsReleaseColumnNames;
        /// <summary>
        /// These definitions build the local NFRCRatingsRelease table in
        /// DataAccessHelper.AddCustomTables.
        /// </summary>
        public System.Collections.Generic.List<string> NFRCRatingsReleaseColumnDefinitionsLocal;
        public System.Collections.Generic.List<string> NFRCRatingsReleaseColumnDefinitionsRemote;
        public System.Collections.Generic.HashSet<string> PreviousIncrementalColumns;
        public LocalDataAccessTypes LocalDataAccessType;
        public string NFRCRatingsReleaseSQLServerSourceTableName;
    }
    public class PublishNewVersion : IStatusMessage
    {
        private string sParadigmPlusConnectionStringSQLMaster;
        private string sDestDir;
        private bool m_NewMethod;
        private string sAppPath;
        private string sMessage;
        private int iRecordCount;
        private int iCurrentRecord;
        private string m_sFailedTableName;
        private PKToolsConfig m_oToolsConfig;
        private DataProviderType m_ProviderType;
        private bool m_bApplySQLitePassword;

        public event EventHandler StatusMessage;
        public event EventHandler RecordCount;
        public event EventHandler CurrentRecord;

        public PublishNewVersion(string ParadigmPlusConnectionStringSQLMaster, string DestDir, string AppPath, bool NewMethod, PKToolsConfig ToolsConfig, bool ApplySQLitePassword)
        {
            this.m_NewMethod = NewMethod;
            this.sParadigmPlusConnectionStringSQLMaster = ParadigmPlusConnectionStringSQLMaster;
            this.sAppPath = AppPath;
            this.sDestDir = DestDir;
            this.m_oToolsConfig = ToolsConfig;
            this.m_bApplySQLitePassword = ApplySQLitePassword;
        }

        public bool DoVersion(string RestartTableName ,DataProviderType DBType, CLDThreadParameters Parameters)
        {
            // A default instance is substituted so that CreateLocalDB never receives null.
            if (Parameters == null)
                Parameters = new CLDThreadParameters(null, null, -1, null);
            bool bResult = true;
            CreateLocalDatabaseFromSQLServer oCreator = null;
            this.m_ProviderType = DBType;
            // Cleared first so a successful run leaves FailedTableName null instead of keeping the
            // name from an earlier failed call.
            this.m_sFailedTableName = null;

            try
            {
                if (RestartTableName == null || RestartTableName.Length == 0)
                    SetMessage("Begin creating local database");
                else
                {
                    SetMessage("Restarting at table " + RestartTableName);
                }
                SetMessage("");

                oCreator = new CreateLocalDatabaseFromSQLServer(
                        this.sParadigmPlusConnectionStringSQLMaster,
                        this.sDestDir,
                        this.sAppPath,
                        this.m_NewMethod,
                        this.m_oToolsConfig,
                        DBType,
                        this.m_bApplySQLitePassword);

                // Handlers are attached before CreateLocalDB runs, so every progress event raised
                // during the run is forwarded.
                oCreator.StatusMessage += new EventHandler(this.On_StatusMessage);
                oCreator.CurrentRecord += new EventHandler(On_CurrentRecord);
                oCreator.RecordCount += new EventHandler(On_RecordCount);
                oCreator.CreateLocalDB(RestartTableName, Parameters);
                // Removing newly created delegates works because delegate removal matches on
                // target and method, not on instance.
                oCreator.StatusMessage -= new EventHandler(this.On_StatusMessage);
                oCreator.CurrentRecord -= new EventHandler(On_CurrentRecord);
                oCreator.RecordCount -= new EventHandler(On_RecordCount);

                SetMessage("");
                SetMessage("Done creating local database");
            }
            catch (Exception ex)
            {
                // oCreator is still null when its constructor threw, and in that case
                // FailedTableName stays null.
                if (oCreator != null)
                {
                    m_sFailedTableName = oCreator.CurrentTableName;
                }
                SetMessage(ex.Message);
                bResult = false;
            }

            return bResult;
        }

        public string Message
        {
            get { return sMessage; }
        }

        /// <summary>
        /// The text is stored before the event is raised, so handlers reading Message see it; with
        /// no subscribers it is only stored.
        /// </summary>
        private void SetMessage(string Message)
        {
            sMessage = Message;
            if (StatusMessage != null)
                StatusMessage(this, EventArgs.Empty);
        }

        private void On_StatusMessage(object sender, EventArgs e)
        {
            // Throws InvalidCastException if the sender does not implement IStatusMessage.
            IStatusMessage oMessage = (IStatusMessage)sender;
            SetMessage(oMessage.Message);
        }

        public int recordCount
        {
            get { return iRecordCount; }
        }

        private void SetRecordCount(int count)
        {
            // The count is stored before RecordCount is raised, so handlers that read recordCount
            // get the new value.
            iRecordCount = count;
            if (RecordCount != null)
                RecordCount(this, EventArgs.Empty);
        }

        private void On_RecordCount(object sender, EventArgs e)
        {
            IStatusMessage oMessage = (IStatusMessage)sender;
            SetRecordCount(oMessage.recordCount);
        }

        public int currentRecord
        {
            get { return iCurrentRecord; }
        }

        public string FailedTableName
        {
            get { return m_sFailedTableName; }
        }

        private void SetCurrentRecord(int count)
        {
            // The value is stored before CurrentRecord is raised, so handlers that read
            // currentRecord get the new position.
            iCurrentRecord = count;
            if (CurrentRecord != null)
                CurrentRecord(this, EventArgs.Empty);
        }

        private void On_CurrentRecord(object sender, EventArgs e)
        {
            IStatusMessage oMessage = (IStatusMessage)sender;
            SetCurrentRecord(oMessage.currentRecord);
        }
    }
}
