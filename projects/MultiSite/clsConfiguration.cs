/*
 * Loads shared settings from Global.config: the error log location and a list of synchronized
 * table definitions. Configuration reads the file from the app directory or its parent and hands
 * the tables element to SyncTableList. SyncTableList builds one SyncTable per Table child and then
 * links tables through their foreign keys. SyncTable parses its own attributes, primary key list,
 * foreign keys and excluded fields from the XML of one Table element.
 */
using System;
using System.Configuration;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace MultiSite {
    public class Configuration {
        private SyncTableList m_SyncTables;
        /// <summary>
        /// Null until an errorlog element is read; stays null when Global.config or that element is
        /// missing.
        /// </summary>
        private string m_sErrorLogFile;
        private string m_sAppPath;


        public Configuration() {

            LoadConfigs();
        }

        public Configuration(string InstallPath) {
            m_sAppPath = InstallPath;
            LoadConfigs();
        }

        /// <summary>
        /// Element names are compared case-insensitively here, but the XPath in SyncTableList is
        /// case-sensitive, so the element must be spelled Tables for any Table to load.
        /// </summary>
        private void LoadConfigs() {
            if (m_sAppPath == null || m_sAppPath.Length == 0) {
                m_sAppPath = typeof(Configuration).Assembly.Location;
                m_sAppPath = Path.GetDirectoryName(m_sAppPath);
            }

            string sConfigFile = m_sAppPath + @"\Global.config";
            if (!File.Exists(sConfigFile)) {
                sConfigFile = m_sAppPath + @"\..\Global.config";
            }

            if(File.Exists(sConfigFile)) {
                XmlDocument oXmlDoc = new XmlDocument();
                using (FileStream oStreamFile = new FileStream(sConfigFile, FileMode.Open, FileAccess.Read)) {
                    oXmlDoc.Load(oStreamFile);
                    oStreamFile.Close();
                }

                foreach (XmlNode xnode in oXmlDoc.DocumentElement.ChildNodes) {
                    if (xnode.NodeType == XmlNodeType.Element) {
                        switch (xnode.Name.ToLower()) {
                            case "tables":
                                LoadTableDependencies(xnode);
                                break;
                            case "errorlog":
                                LoadErrorLog(xnode);
                                break;
                            default:
                                continue;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Uses the text of a child element named File, or else error.log in the app directory.
        /// </summary>
        private void LoadErrorLog(XmlNode xnode) {
            XmlNode xnFile = xnode.SelectSingleNode("File");
            if (xnFile != null)
                m_sErrorLogFile = xnFile.InnerText;
            else
                m_sErrorLogFile = m_sAppPath + "\\error.log";
        }

        public string ErrorFile {
            get { return m_sErrorLogFile; }
        }

        /// <summary>
        /// Every failure is swallowed, including a null file name when no errorlog element was
        /// read. Logging therefore never throws to the caller but may write nothing.
        /// </summary>
        public void LogError(string ErrorMessage) {
            try {

                using (StreamWriter oStreamWritter = new StreamWriter(new FileStream(m_sErrorLogFile, FileMode.Append))) {
                    oStreamWritter.WriteLine("[" + DateTime.Now.ToString() + "]" + Environment.NewLine + ErrorMessage);
                    oStreamWritter.Flush();
                    oStreamWritter.Close();
                }

            } catch { }
        }

        /// <summary>
        /// Replaces any earlier list, so a second tables element discards the first.
        /// </summary>
        private void LoadTableDependencies(XmlNode TablesNode) {
            m_SyncTables = new SyncTableList();
            m_SyncTables.LoadSerialization(TablesNode.OuterXml);
        }

        public SyncTableList SyncTables {
            get { return m_SyncTables; }
        }
    }

    /// <summary>
    /// m_SyncTables is this same dictionary, so reads and writes through the field act on the list
    /// itself.
    /// </summary>
    public class SyncTableList : Dictionary<string, SyncTable> {
        private Dictionary<string, SyncTable> m_SyncTables;

        public SyncTableList() {
            m_SyncTables = this;
        }
        /// <summary>
        /// Joins table names with a trailing '|', for example "Orders|Customers|", and returns an
        /// empty string for an empty list.
        /// </summary>
        public override string ToString() {

            string sSerialization = "";
            foreach (SyncTable oSyncTable in m_SyncTables.Values) {
                sSerialization += oSyncTable.ToString() + "|";

            }

            return sSerialization;
        }

        public SyncTable GetSyncTable(string TableName) {
            if (m_SyncTables.ContainsKey(TableName))
                return m_SyncTables[TableName];
            else
                return null;
        }

        /// <summary>
        /// Works in two passes: all tables are added first so that the second pass can find every
        /// foreign-key target. A duplicate table name makes Add throw. For example, if Orders has a
        /// foreign key to Customers and Customers has syncreferences true, Customers.References
        /// receives "Orders". A target that is missing or has syncreferences false gets nothing.
        /// </summary>
        public void LoadSerialization(String SerializedData) {
            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.LoadXml(SerializedData);
            foreach (XmlNode xnode in oXmlDoc.SelectNodes("Tables/Table")) {
                SyncTable oSyncTable = new SyncTable();
                oSyncTable.LoadSerialization(xnode.OuterXml);
                m_SyncTables.Add(oSyncTable.Name, oSyncTable);
            }
            foreach (SyncTable oSyncTable in m_SyncTables.Values) {

                foreach (string PK_Table in oSyncTable.ForeignKeys.Keys) {
                    SyncTable oPKTable = GetSyncTable(PK_Table);
                    if (oPKTable != null && oPKTable.SyncReferences) {
                        oPKTable.References.Add(oSyncTable.Name);
                    }
                }
            }
        }
    }

    /// <summary>
    /// One table's sync settings, as read from a Table element.
    /// </summary>
    public class SyncTable {
        private string m_sTableName;
        private string m_sMapTableName;
        private List<string> m_PrimaryKeysList;
        private Dictionary<string, string> m_ForeignKeys;/*key is the table name value the field*/
        private Dictionary<string, string> m_ForeignKeysReversed;/*key is the field in the table, value is the FK Table*/

        private List<string> m_References;

        private List<string> m_ExcludeFields;

        private bool m_IsJunction;
        private bool m_IsStatic;
        /// <summary>
        /// Defaults to true, so a referenced table collects References unless its XML opts out.
        /// </summary>
        private bool m_SyncReferences = true;

        public SyncTable() : this("") { }
        public SyncTable(string Name) {
            m_ForeignKeys = new Dictionary<string, string>();
            m_ForeignKeysReversed = new Dictionary<string, string>();
            m_PrimaryKeysList = new List<string>();
            m_References = new List<string>();
            m_ExcludeFields = new List<string>();
            m_sTableName = Name;
        }

        public override string ToString() {
            return m_sTableName;
        }
        /// <summary>
        /// Boolean attributes accept true or false in any case, or an integer where nonzero means
        /// true, so "1" and "True" both give true. Any other text makes Convert.ToInt32 throw.
        /// </summary>
        public void LoadSerialization(String SerializedData) {
            XmlDocument oXmlDoc = new XmlDocument();
            oXmlDoc.LoadXml(SerializedData);
            XmlNode xnTable = oXmlDoc.SelectSingleNode("/Table");

            XmlAttribute xaName = xnTable.Attributes["name"];
            XmlAttribute xaMapTable = xnTable.Attributes["maptable"];
            XmlAttribute xaIsJunction = xnTable.Attributes["junction"];
            XmlAttribute xaPK = xnTable.Attributes["pk"];
            XmlAttribute xaStatic = xnTable.Attributes["static"];
            XmlAttribute xaReference = xnTable.Attributes["syncreferences"];

            if (xaName != null)
                m_sTableName = xaName.Value;
            if (xaMapTable != null)
                m_sMapTableName = xaMapTable.Value;
            if (xaIsJunction != null) {
                Boolean res;
                if (!Boolean.TryParse(xaIsJunction.Value, out res)) {
                    res = Convert.ToBoolean(Convert.ToInt32(xaIsJunction.Value));
                }
                this.m_IsJunction = res;
            }
            if (xaStatic != null) {
                Boolean res;
                if (!Boolean.TryParse(xaStatic.Value, out res)) {
                    res = Convert.ToBoolean(Convert.ToInt32(xaStatic.Value));
                }
                this.m_IsStatic = res;
            }
            if (xaReference != null) {
                Boolean res = true;
                if (!Boolean.TryParse(xaReference.Value, out res)) {
                    res = Convert.ToBoolean(Convert.ToInt32(xaReference.Value));
                }
                this.m_SyncReferences = res;
            }
            if (xaPK != null)
                PrimaryKey = xaPK.Value;
            // Two foreign keys to the same table keep only the last field in ForeignKeys, while a
            // repeated field makes the Add into ForeignKeysReversed throw. A missing field or
            // table attribute causes a NullReferenceException.
            foreach (XmlNode xn in oXmlDoc.SelectNodes("/Table/ForeignKeys/ForeignKey")) {
                XmlAttribute xaFKField = xn.Attributes["field"];
                XmlAttribute xaFKtable = xn.Attributes["table"];

                m_ForeignKeys[xaFKtable.Value] = xaFKField.Value;
                m_ForeignKeysReversed.Add(xaFKField.Value, xaFKtable.Value);
            }

            foreach (XmlNode xn in oXmlDoc.SelectNodes("/Table/ExcludeFields/ExcludeField")) {
                XmlAttribute xaFKField = xn.Attributes["field"];

                m_ExcludeFields.Add(xaFKField.Value);

            }

        }

        public String Name {
            get { return m_sTableName; }
            set { m_sTableName = value; }
        }

        public bool IsJunction {
            get { return m_IsJunction; }
            set { m_IsJunction = value; }
        }


        public List<string> ExcludeFields {
            get { return m_ExcludeFields; }
            set { m_ExcludeFields = value; }
        }

        public bool Static {
            get { return m_IsStatic; }
        }

        public String GlobalMapTable {
            get { return m_sMapTableName; }
            set { m_sMapTableName = value; }
        }

        /// <summary>
        /// True only for a non-empty maptable value.
        /// </summary>
        public bool IsGlobalMapped() {
            return (m_sMapTableName != null && m_sMapTableName.Length > 0);
        }

        public List<string> PrimaryKeyList {
            get { return m_PrimaryKeysList; }
        }

        /// <summary>
        /// The getter joins the list with commas and returns "" when it is empty. The setter clears
        /// the list and splits on commas without trimming, so "Id, Code" gives Id and " Code".
        /// </summary>
        public String PrimaryKey {
            get {
                if (m_PrimaryKeysList.Count == 0)
                    return "";
                String PK = m_PrimaryKeysList[0];
                for (int intPK = 1; intPK < m_PrimaryKeysList.Count; intPK++)
                    PK += "," + m_PrimaryKeysList[intPK];

                return PK;
            }
            set {
                string[] arrPK = value.Split(',');
                m_PrimaryKeysList.Clear();

                for (int intPK = 0; intPK < arrPK.Length; intPK++)
                    this.m_PrimaryKeysList.Add(arrPK[intPK]);
            }
        }

        public Dictionary<string, string> ForeignKeys {
            get { return m_ForeignKeys; }
        }

        public Dictionary<string, string> ForeignKeysReversed {
            get { return m_ForeignKeysReversed; }
        }

        public List<string> References {
            get { return m_References; }
        }

        public bool SyncReferences {
            get { return m_SyncReferences; }
        }
    }

}
