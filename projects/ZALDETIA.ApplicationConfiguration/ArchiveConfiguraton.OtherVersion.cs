/*
 * Parses an XML block of archive settings into string fields and builds connection strings that
 * point at the archive database. Either constructor ends in LoadXml, which copies the text of
 * recognised child elements and wraps both server names in square brackets.
 * ArchiveDatabaseConnectionString then passes the stored archive connection string and database
 * name to NewConnectionStringSpecificDatabase, which swaps the database key's value. Any setting
 * whose element is absent stays null, because nothing assigns a default.
 */
using System;
using System.Xml;

namespace ZALDETIA.ApplicationConfiguration
{
    public class ArchiveConfiguraton
    {
        /// <summary>
        /// Each field is written only by LoadXml, and only when a child element of the matching
        /// name is present.
        /// </summary>
        private string m_sDisplayName;
        private string m_sArchiveConnectionString;
        private string m_sBraberenDatabase;
        private string m_sSourceServerName;
        private string m_sArchiveBraberenDatabase;
        private string m_sArchiveServerName;

        /// <summary>
        /// XmlDocument.LoadXml throws XmlException on malformed text before any field is set; the
        /// root element's children are then read.
        /// </summary>
        public ArchiveConfiguraton(string sXML)
        {
            var oDocument = new System.Xml.XmlDocument();
            oDocument.LoadXml(sXML);

            LoadXml(oDocument.DocumentElement);
        }

        /// <summary>
        /// Only the direct children of the given node are read, so callers pass the settings
        /// element itself rather than a document or an ancestor.
        /// </summary>
        public ArchiveConfiguraton(XmlNode XML)
        {
            LoadXml(XML);
        }

        /// <summary>
        /// These obsolete properties are marked as errors, so any use fails to compile. They all
        /// return the same value as ArchiveBraberenDatabase.
        /// </summary>
        [Obsolete("Use the ArchiveBraberenDatabase property for the archive data database containing Calnovio data.", true)]
        public string ArchiveSchedulerDatabase { get { return m_sArchiveBraberenDatabase; } }

        [Obsolete("Use the ArchiveBraberenDatabase property for the archive data database containing Calnovio data.", true)]
        public string ArchiveInventoryDatabase { get { return m_sArchiveBraberenDatabase; } }

        [Obsolete("Use the ArchiveBraberenDatabase property for the archive data database containing Calnovio data.", true)]
        public string ArchiveFENMERODatabase { get { return m_sArchiveBraberenDatabase; } }
        public string ArchiveBraberenDatabase { get { return m_sArchiveBraberenDatabase; } }

        public string ArchiveServerName { get { return m_sArchiveServerName; } }

        public string ArchiveConnectionString { get { return m_sArchiveConnectionString; } }

        /// <summary>
        /// Every database type gives the same result: the archive connection string with its
        /// database name replaced by ArchiveBraberenDatabase. A type with no case returns an
        /// empty string.
        /// </summary>
        public string ArchiveDatabaseConnectionString(ArchiveDatabaseType DBType)
        {
            string connectionString = string.Empty;

            switch (DBType)
            {
                case ArchiveDatabaseType.BrabeRen:
                    connectionString = NewConnectionStringSpecificDatabase(m_sArchiveConnectionString, ArchiveBraberenDatabase);
                    break;

                case ArchiveDatabaseType.CalnoVio:
                    connectionString = NewConnectionStringSpecificDatabase(m_sArchiveConnectionString, ArchiveBraberenDatabase);
                    break;

                case ArchiveDatabaseType.TrackPoint:
                    connectionString = NewConnectionStringSpecificDatabase(m_sArchiveConnectionString, ArchiveBraberenDatabase);
                    break;

                case ArchiveDatabaseType.FENMERO:
                    connectionString = NewConnectionStringSpecificDatabase(m_sArchiveConnectionString, ArchiveBraberenDatabase);
                    break;

            }

            return connectionString;
        }

        public string DisplayName { get { return m_sDisplayName; } }

        /// <summary>
        /// These obsolete properties are also compile errors, and they return BraberenDatabase.
        /// </summary>
        [Obsolete("Use the BraberenDatabase property for the database containing Calnovio data.", true)]
        public string SchedulerDatabase { get { return m_sBraberenDatabase; } }

        [Obsolete("Use the BraberenDatabase property for the database containing Calnovio data.", true)]
        public string InventoryDatabase { get { return m_sBraberenDatabase; } }

        public string BraberenDatabase { get { return m_sBraberenDatabase; } }

        [Obsolete("Use the BraberenDatabase property for the database containing Calnovio data.", true)]
        public string FENMERODatabase { get { return m_sBraberenDatabase; } }

        public string SourceServerName { get { return m_sSourceServerName; } }

        /// <summary>
        /// Child elements are read in document order, so when two aliases are present, such as
        /// BraberenDatabase and FENMERODatabase, the later one wins.
        /// </summary>
        private void LoadXml(XmlNode XML)
        {
            // Element names match case-sensitively and unknown names are ignored; nested elements
            // below the direct children are never visited.
            foreach (XmlNode Node in XML.ChildNodes)
            {
                switch (Node.Name)
                {
                    case "DisplayName":
                        m_sDisplayName = Node.InnerText;
                        break;

                    case "ArchiveConnectionString":
                        m_sArchiveConnectionString = Node.InnerText;
                        break;

                    case "BraberenDatabase":
                    case "FENMERODatabase":
                        m_sBraberenDatabase = Node.InnerText;
                        break;

                    case "SourceServerName":
                        m_sSourceServerName = Node.InnerText;
                        // Adds a bracket only on the side that lacks one: srv becomes [srv], [srv]
                        // stays as it is, and srv] becomes [srv]. A null or empty value is left
                        // unchanged.
                        if (!string.IsNullOrEmpty(m_sSourceServerName))
                        {
                            if (!m_sSourceServerName.StartsWith("["))
                                m_sSourceServerName = "[" + m_sSourceServerName;

                            if (!m_sSourceServerName.EndsWith("]"))
                                m_sSourceServerName += "]";
                        }
                        break;

                    case "ArchiveBraberenDatabase":
                    case "ArchiveFENMERODatabase":
                        m_sArchiveBraberenDatabase = Node.InnerText;
                        break;

                    case "ArchiveServerName":
                        m_sArchiveServerName = Node.InnerText;
                        // The same bracketing rule as SourceServerName applies here.
                        if (!string.IsNullOrEmpty(m_sArchiveServerName))
                        {
                            if (!m_sArchiveServerName.StartsWith("["))
                                m_sArchiveServerName = "[" + m_sArchiveServerName;

                            if (!m_sArchiveServerName.EndsWith("]"))
                                m_sArchiveServerName += "]";
                        }
                        break;
                }
            }
        }

        private static string NewConnectionStringSpecificDatabase(string OldConnectionString, string DatabaseName)
        {
            // Both guards return before any parsing: an empty source gives an empty result, and an
            // empty database name returns the source unchanged.
            if (string.IsNullOrEmpty(OldConnectionString))
                return string.Empty;
            else if (string.IsNullOrEmpty(DatabaseName))
                return OldConnectionString;

            string NewConnectionString = string.Empty;
            // Rebuilds the string one semicolon segment at a time. A Database or Initial Catalog
            // key, matched case-insensitively and ignoring surrounding spaces, keeps its own
            // spelling but gets the new value. All other segments are copied verbatim, so a string
            // with neither key comes back equal to the input.
            foreach (string sSegment in OldConnectionString.Split(';'))
            {
                string[] sPair = sSegment.Split('=');
                switch (sPair[0].ToLower().Trim())
                {
                    case "database":
                    case "initial catalog":
                        NewConnectionString += sPair[0] + "=" + DatabaseName + ";";
                        break;

                    default:
                        NewConnectionString += sSegment + ";";
                        break;
                }
            }
            // Drops the separator added after the last segment. Example: Server=a;Database=b;
            // splits into Server=a, Database=b and an empty segment, which builds
            // Server=a;Database=X;; and ends as Server=a;Database=X;, so a trailing semicolon in
            // the input survives.
            if (NewConnectionString.Length > 0)
                NewConnectionString = NewConnectionString.Substring(0, NewConnectionString.Length - 1);

            return NewConnectionString;
        }
    }
}
