using System;
using System.Xml;

namespace ZALDETIA.ApplicationConfiguration
{
    public class ArchiveConfiguraton
    {
        #region private member variables
        private string m_sDisplayName;

        private string m_sArchiveConnectionString;

        private string m_sBraberenDatabase;
        private string m_sSourceServerName;
        private string m_sArchiveBraberenDatabase;
        private string m_sArchiveServerName;
        #endregion

        #region Constructors
        /// <summary>
        /// Parameterized Constructor for this configuration where this is called for a new archive.
        /// </summary>
        /// <param name="sXML">The in memory XML to configure the given archive as a whole string</param>
        public ArchiveConfiguraton(string sXML)
        {
            XmlDocument doc = new XmlDocument();
            // LoadXml throws on malformed text, so a bad archive definition fails at construction
            // and no instance is created.
            doc.LoadXml(sXML);
            LoadXml(doc.DocumentElement);
        }

        /// <summary>
        /// Parameterized constructor for a loaded archive configuration from the given xml object.
        /// </summary>
        /// <param name="XML">The xml object containing the archive configuration</param>
        public ArchiveConfiguraton(XmlNode XML)
        {
            // Elements not named in LoadXml are skipped, and any setting not present stays null.
            LoadXml(XML);  //No return value, assigned existing scoped variable.
        }
        #endregion

        /// <summary>
        /// Obsolete but maintained for backwards compatibility to core customizations using the older term, Scheduler.  Use ArchiveBraberenDatabase instead
        /// </summary>
        [Obsolete("Use the ArchiveBraberenDatabase property for the archive data database containing Calnovio data.", true)]
        public string ArchiveSchedulerDatabase
        {
            // Marked obsolete with error set to true, so any caller that still uses it fails to
            // compile; the property is kept only so the old name resolves to the current value.
            get { return m_sArchiveBraberenDatabase; }
        }
        [Obsolete("Use the ArchiveBraberenDatabase property for the archive data database containing Calnovio data.", true)]
        public string ArchiveInventoryDatabase
        {
            get { return m_sArchiveBraberenDatabase; }
        }
        [Obsolete("Use the ArchiveBraberenDatabase property for the archive data database containing Calnovio data.", true)]
        public string ArchiveFENMERODatabase
        {
            get { return m_sArchiveBraberenDatabase; }
        }

        /// <summary>
        /// The archive data database containing the Braberen data.
        /// </summary>
        public string ArchiveBraberenDatabase
        {
            get { return m_sArchiveBraberenDatabase; }
        }

        public string ArchiveServerName
        {
            get { return m_sArchiveServerName; }
        }

        /// <summary>
        /// Base connection string for the Archive data to connect to specific archive
        /// </summary>
        public string ArchiveConnectionString
        {
            get { return m_sArchiveConnectionString; }
        }

        /// <summary>
        /// The connection string to connect to the provided archive type data or purposes.
        /// </summary>
        /// <param name="DBType"></param>
        /// <returns></returns>
        public string ArchiveDatabaseConnectionString(ArchiveDatabaseType DBType)
        {
            string sConnectionString = string.Empty;
            // Every archive type currently maps to the same archive database, so the type chosen
            // does not change the result. An enum value with no case returns an empty string.
            switch (DBType)
            {
                case ArchiveDatabaseType.BrabeRen:
                    sConnectionString = NewConnectionStringSpecificDatabase(m_sArchiveConnectionString, ArchiveBraberenDatabase);
                    break;

                case ArchiveDatabaseType.CalnoVio:
                    sConnectionString = NewConnectionStringSpecificDatabase(m_sArchiveConnectionString, ArchiveBraberenDatabase);
                    break;

                case ArchiveDatabaseType.TrackPoint:
                    sConnectionString = NewConnectionStringSpecificDatabase(m_sArchiveConnectionString, ArchiveBraberenDatabase);
                    break;

                case ArchiveDatabaseType.FENMERO:
                    sConnectionString = NewConnectionStringSpecificDatabase(m_sArchiveConnectionString, ArchiveBraberenDatabase);
                    break;
            }
            return sConnectionString;
        }

        /// <summary>
        /// The user display name for this specific archive data.
        /// </summary>
        public string DisplayName
        {
            get { return m_sDisplayName; }
        }
        /// <summary>
        /// Obsolete but maintained for backwards compatibility to core customizations using the older term, Scheduler.  Use BraberenDatabase instead
        /// </summary>
        [Obsolete("Use the BraberenDatabase property for the database containing Calnovio data.", true)]
        public string SchedulerDatabase
        {
            get { return m_sBraberenDatabase; }
        }
        /// <summary>
        /// Obsolete but maintained for backwards compatibility to core customizations using the older term, Inventory.  Use BraberenDatabase instead
        /// </summary>
        [Obsolete("Use the BraberenDatabase property for the database containing Calnovio data.", true)]
        public string InventoryDatabase
        {
            get { return m_sBraberenDatabase; }
        }
        /// <summary>
        /// Obsolete but maintained for backwards compatibility to core customizations using the older term, FENMERO.  Use BraberenDatabase instead
        /// </summary>
        [Obsolete("Use the BraberenDatabase property for the database containing Calnovio data.", true)]
        public string FENMERODatabase
        {
            get { return m_sBraberenDatabase; }
        }
        public string BraberenDatabase
        {
            get { return m_sBraberenDatabase; }
        }
        public string SourceServerName
        {
            get { return m_sSourceServerName; }
        }
        #region Private portions of configuration
        private void LoadXml(XmlNode XML)
        {
            // If a setting appears more than once, the last occurrence wins.
            foreach (System.Xml.XmlNode node in XML.ChildNodes)
            {
                switch (node.Name)
                {
                    case "DisplayName":
                        m_sDisplayName = node.InnerText;
                        break;
                    case "ArchiveConnectionString":
                        m_sArchiveConnectionString = node.InnerText;
                        break;
                    //Need to support the older term for backwards compatibility to customized configuration
                    case "FENMERODatabase":
                    case "BraberenDatabase":
                        m_sBraberenDatabase = node.InnerText;
                        break;
                    case "SourceServerName":
                        m_sSourceServerName = node.InnerText;
                        // The server name is wrapped in square brackets once. For example, "SRV01"
                        // becomes "[SRV01]", and "[SRV01]" stays as it is. Empty or missing values
                        // are left unchanged.
                        if (!string.IsNullOrEmpty(m_sSourceServerName))
                        {
                            if (!m_sSourceServerName.StartsWith("["))
                                m_sSourceServerName = "[" + m_sSourceServerName;
                            if (!m_sSourceServerName.EndsWith("]"))
                                m_sSourceServerName += "]";
                        }
                        break;
                    //Need to support the older term for backwards compatibility to customized configuration
                    case "ArchiveFENMERODatabase":
                    case "ArchiveBraberenDatabase":
                        m_sArchiveBraberenDatabase = node.InnerText;
                        break;
                    case "ArchiveServerName":
                        m_sArchiveServerName = node.InnerText;
                        if (!string.IsNullOrEmpty(m_sArchiveServerName))
                        {
                            if (!m_sArchiveServerName.StartsWith("["))
                                m_sArchiveServerName = "[" + m_sArchiveServerName;
                            if (!m_sArchiveServerName.EndsWith("]"))
                                m_sArchiveServerName += "]";
                        }
                        break;
                }   //End mapping case statement.
            }   //End for each xml node.
        }

        /// <summary>
        /// Take the provided connection string and assigns it to a different database
        /// </summary>
        /// <param name="OldConnectionString">The base or old connection string to parse.</param>
        /// <param name="DatabaseName">The new database for the connection string</param>
        /// <returns>The new connection string to the target database.</returns>
        private static string NewConnectionStringSpecificDatabase(string OldConnectionString, string DatabaseName)
        {
            // With no base string there is nothing to rewrite, so an empty string is returned even
            // when a database name is given.
            if (string.IsNullOrEmpty(OldConnectionString))
                return string.Empty;

            // With no database name, the base string is returned unchanged.
            if (string.IsNullOrEmpty(DatabaseName))
                return OldConnectionString;

            string newConnectionString = string.Empty;

            string[] tempConnectionStringSplit;

            // Splitting on ';' ignores quoting, so a value that contains a semicolon is cut into
            // pieces. Each piece is then copied back unchanged unless its key is a database key.
            tempConnectionStringSplit = OldConnectionString.Split(new char[] { ';' });     //Seperate the string first.

            string[] sep = { "=" };       //Build our split for individual values.
            foreach (string piece in tempConnectionStringSplit)
            {
                //Process each Key-Value pair.
                string[] temp;
                temp = piece.Split(sep, StringSplitOptions.None);
                // Only the text before the first '=' is used to identify the key, and it is
                // compared case-insensitively with whitespace trimmed.
                string val = temp[0].ToLower().Trim();

                if (val == "database" || val == "initial catalog")
                {
                    // Both "Database" and "Initial Catalog" are replaced while keeping the
                    // original key spelling. For example, "Server=A;Database=X" with "Y" gives
                    // "Server=A;Database=Y".
                    newConnectionString += temp[0] + "=" + DatabaseName + ";";
                }
                else
                {
                    // A trailing ';' in the input yields an empty final piece, which is kept, so
                    // the semicolon survives after the trim below.
                    newConnectionString += piece + ";";
                }
            }   //End each Key-Value

            //Trim trailing semicolon
            if (newConnectionString.Length > 0)
                newConnectionString = newConnectionString.Substring(0, newConnectionString.Length - 1);

            return newConnectionString;
        }
        #endregion
    }
}
