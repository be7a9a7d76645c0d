using System;
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Xml;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// The local store: quotes, lines and projects as zipped files under the save folder (a quote
    /// file named by its ID, its lines under "ID-D\Lines\", projects under "Projects\"), and
    /// contacts, preferences and quote links in the local database.
    /// </summary>
    public partial class clsDataAccess
    {
        private const string cPassword = "<local-file-password>";

        private readonly object m_oLockObject = new object();
        private readonly BrandDatabaseType m_eBraberenDBType;
        private readonly string m_sDatabasePath;
        private readonly string msSavePath;
        private Guid gUserID;
        private readonly LocalDataAccessConfiguration m_oAppConfig;
        private readonly CacheOptions m_oCacheOptions;
        private DeferredConversionDataList m_lDeferredConversionData;

        /// <param name="savePath">The folder of the quote files, ending with a separator.</param>
        public clsDataAccess(BrandDatabaseType dbType, string databasePath, string savePath, Guid userID, LocalDataAccessConfiguration appConfig, CacheOptions cacheOptions)
        {
            m_eBraberenDBType = dbType;
            m_sDatabasePath = databasePath;
            msSavePath = savePath;
            gUserID = userID;
            m_oAppConfig = appConfig ?? new LocalDataAccessConfiguration();
            m_oCacheOptions = cacheOptions ?? new CacheOptions();
        }

        public Guid UserID
        {
            get { return gUserID; }
            set { gUserID = value; }
        }

        /// <summary>An open connection to the local database.</summary>
        public DbConnection GetDBConnection()
        {
            DbConnection connection = DBFactory.GetConnection(m_eBraberenDBType,
                DBFactory.GetConnectionString(m_eBraberenDBType, m_sDatabasePath, DBSecurity.GetLocalDBPassword(m_eBraberenDBType, m_sDatabasePath)));
            connection.Open();
            CreateLocalTables(connection);
            return connection;
        }

        private void CloseDBConnection(DbConnection connection)
        {
            connection.Close();
        }

        /// <summary>The deferred conversions recorded in the local database, read once and kept.</summary>
        public DeferredConversionDataList GetDeferredConversionData()
        {
            if (m_lDeferredConversionData == null)
            {
                DeferredConversionDataList list = new DeferredConversionDataList();
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = DBFactory.GetCommand(m_eBraberenDBType, "SELECT ID, Name, Completed FROM DeferredConversions", connection))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        list.Add(new DeferredConversionData { ID = Convert.ToInt32(reader["ID"]), Name = reader["Name"] as string, Completed = Convert.ToInt32(reader["Completed"]) != 0 });
                    }
                }
                m_lDeferredConversionData = list;
            }
            return m_lDeferredConversionData;
        }

        private string QuoteFileName(string folder, Guid quoteID)
        {
            return folder + quoteID.ToString();
        }

        private static string ReadZipped(string file)
        {
            return Zip.UnZipData(File.ReadAllBytes(file), cPassword);
        }

        /// <summary>The serialization of the quote file at the path, or null when it is not there.</summary>
        public string LoadQuoteFile(string FileNameAndPath)
        {
            return File.Exists(FileNameAndPath) ? ReadZipped(FileNameAndPath) : null;
        }

        /// <summary>
        /// The quote's serialization from the save folder, else from the cache folder; without
        /// LoadLines its lines are left out. Null, with fileNotFound set, when neither has it.
        /// </summary>
        private string LoadQuoteFile(Guid quoteID, ref clsQuotation oQD, bool LoadLines, bool LoadUnitConfigurationsForAllLines, ref bool fileNotFound)
        {
            string file = QuoteFileName(msSavePath, quoteID);
            if (!File.Exists(file) && !string.IsNullOrEmpty(m_oCacheOptions.CacheDirectory))
            {
                file = QuoteFileName(m_oCacheOptions.CacheDirectory, quoteID);
            }
            fileNotFound = !File.Exists(file);
            if (fileNotFound)
            {
                return null;
            }
            clsQuotation stored = new clsQuotation();
            string serialization = ReadZipped(file);
            stored.LoadSerialization(serialization);
            LoadQuotePreferences(serialization, oQD);
            if (!LoadLines)
            {
                stored.LineItemMasters.Clear();
            }
            return stored.GetSerialization();
        }

        /// <summary>Saves the quote file and a file for each of its lines.</summary>
        public bool AddSmartQuote(clsQuotation quote, Guid userID, out Guid quoteHistoryID)
        {
            lock (m_oLockObject)
            {
                SaveQuoteFiles(quote, new List<clsLineItemMaster>());
                quoteHistoryID = Guid.NewGuid();
                return true;
            }
        }

        /// <summary>
        /// Writes the quote file, with keptLines beside the quote's own lines and the quote's fields
        /// on its root, and a file for each of the quote's lines.
        /// </summary>
        private void SaveQuoteFiles(clsQuotation quote, List<clsLineItemMaster> keptLines)
        {
            Directory.CreateDirectory(msSavePath + quote.QuotationID.ToString() + "-D\\Lines\\");
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(quote.GetSerialization());
            foreach (clsLineItemMaster master in keptLines)
            {
                XmlDocument line = new XmlDocument();
                line.LoadXml(master.GetSerialization());
                doc.DocumentElement.AppendChild(doc.ImportNode(line.DocumentElement, true));
            }
            File.WriteAllBytes(QuoteFileName(msSavePath, quote.QuotationID), Zip.ZipData(doc.OuterXml, cPassword));
            foreach (clsLineItemMaster master in quote.LineItemMasters)
            {
                File.WriteAllBytes(msSavePath + quote.QuotationID.ToString() + "-D\\Lines\\" + master.LineItemMasterID.ToString(), Zip.ZipData(master.GetSerialization(), cPassword));
            }
        }

        /// <summary>Gives the quote its preferences from their text on the quote file's root (its extra fields come with its serialization).</summary>
        private static void LoadQuotePreferences(string serialization, clsQuotation quote)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            XmlElement root = doc.DocumentElement;
            // The preferences saved as text come back as the list the configurator reads, as the server loads a client's.
            string preferences = root.GetAttribute(nameof(clsQuotation.ConfiguratorPreferencesXML));
            if (!string.IsNullOrEmpty(preferences))
            {
                quote.ConfiguratorPreferences = new TormeVex.Preferences.clsPreferencesList();
                quote.ConfiguratorPreferences.LoadSerialization(preferences);
            }
        }

        /// <summary>Loads the line whose ID oLIM holds from its file; false when there is none.</summary>
        public bool LoadLineItemMaster(ref clsLineItemMaster oLIM, Guid QuoteID)
        {
            string file = msSavePath + QuoteID.ToString() + "-D\\Lines\\" + oLIM.LineItemMasterID.ToString();
            if (!File.Exists(file))
            {
                return false;
            }
            oLIM.LoadSerialization(ReadZipped(file));
            return true;
        }

        private void DeleteLineItemMasterFromCache(Guid oIMid, Guid QuoteID)
        {
            string file = m_oCacheOptions.CacheDirectory + QuoteID.ToString() + "-D\\Lines\\" + oIMid.ToString();
            if (File.Exists(file))
            {
                File.Delete(file);
            }
        }

        private void DeleteDrawingFiles(clsLineItemMaster oLIM, string drawingDirectory)
        {
            foreach (string drawing in oLIM.DrawingFileNames)
            {
                if (File.Exists(drawingDirectory + drawing))
                {
                    File.Delete(drawingDirectory + drawing);
                }
            }
        }

        /// <summary>The drawing files kept for the quote, and their folder.</summary>
        private List<string> GetPossibleDrawingFileNames(Guid quoteID, bool fromCache, out string baseDirectory)
        {
            baseDirectory = (fromCache ? m_oCacheOptions.CacheDirectory : msSavePath) + quoteID.ToString() + "-D\\LineItemDrawings\\";
            List<string> names = new List<string>();
            if (Directory.Exists(baseDirectory))
            {
                foreach (string file in Directory.GetFiles(baseDirectory))
                {
                    names.Add(Path.GetFileName(file));
                }
            }
            return names;
        }

        /// <summary>Gives the line the drawing files named after its ID.</summary>
        private void LoadDrawings(clsLineItemMaster oLIM, List<string> drawingFileNames, string drawingBaseDirectory)
        {
            foreach (string name in drawingFileNames)
            {
                if (name.StartsWith(oLIM.LineItemMasterID.ToString(), StringComparison.OrdinalIgnoreCase) && !oLIM.DrawingFileNames.Contains(name))
                {
                    oLIM.DrawingFileNames.Add(name);
                }
            }
        }

        /// <summary>Reads the attachment's data from the quote's "Attachments" folder.</summary>
        private void FillQuoteAttachmentData(QuoteAttachmentBase attachment)
        {
            string file = msSavePath + attachment.QuoteID.ToString() + "-D\\Attachments\\" + attachment.ID.ToString();
            if (File.Exists(file))
            {
                attachment.AttachmentData = File.ReadAllBytes(file);
            }
        }

        /// <summary>The ID of the named project of the opportunity, or -1.</summary>
        private int GetProjectID(string projectName, string opportunityID)
        {
            using (DbConnection connection = GetDBConnection())
            using (DbCommand command = DBFactory.GetCommand(m_eBraberenDBType, "SELECT ProjectID FROM Projects WHERE ProjectName = @ProjectName AND OpportunityID = @OpportunityID", connection))
            {
                command.Parameters.Add(DBFactory.GetParameter(m_eBraberenDBType, "@ProjectName", projectName));
                command.Parameters.Add(DBFactory.GetParameter(m_eBraberenDBType, "@OpportunityID", opportunityID));
                object id = command.ExecuteScalar();
                return id == null || id == DBNull.Value ? -1 : Convert.ToInt32(id);
            }
        }

        /// <summary>The customer's promotional prices kept for the quote.</summary>
        private CustomerPriceItemList GetQuoteCustomerPriceItems(Guid clientID, Guid quoteID)
        {
            CustomerPriceItemList items = new CustomerPriceItemList();
            using (DbConnection connection = GetDBConnection())
            using (DbCommand command = DBFactory.GetCommand(m_eBraberenDBType, "SELECT ItemName, Price FROM QuoteCustomerPriceItems WHERE ClientID = @ClientID AND QuoteID = @QuoteID", connection))
            {
                command.Parameters.Add(DBFactory.GetParameter(m_eBraberenDBType, "@ClientID", clientID));
                command.Parameters.Add(DBFactory.GetParameter(m_eBraberenDBType, "@QuoteID", quoteID));
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        items.Add(new CustomerPriceItem { ItemName = reader["ItemName"] as string, Price = Convert.ToDouble(reader["Price"]) });
                    }
                }
            }
            return items;
        }
    }
}
