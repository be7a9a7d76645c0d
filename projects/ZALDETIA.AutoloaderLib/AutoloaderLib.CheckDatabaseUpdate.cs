using System;
using System.Security.Permissions;
using System.Linq;
using System.Xml;
using System.Text;
using System.Collections;
using System.IO;
using ZALDETIA.Autoloader;
using ZALDETIA.Autoloader.Shared;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Data.SqlServerCe;
using System.Collections.Generic;

namespace ZALDETIA.AutoloaderLib
{
    public partial class AutoloaderLib 
    {
        //Private Subroutines:

        private bool CheckDatabaseUpdate(ref List<DBStruct> arDBIntegration, string remoteManifest, ref bool DownloadsAvailable, 
            ref string ErrorMessages, ref AutoloaderSectionsThatCanFail FailedSections,
            bool ForCachePopulation, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            // Maps each database name to its non-empty manifest attribute from the remote
            // manifest, so the name can be matched back to the server's reply and copied into
            // SupportManifestName. A second entry with the same name and a manifest makes Add
            // throw ArgumentException.
            Dictionary<string, string> dictnameManifest= new Dictionary<string,string>();

            // The data access module is created lazily here, because every server call later in
            // this method goes through it.
            if ((m_oDataAccessModule == null))
            {
                this.InitDataAccessModule();
            }
            string oXMLqueryString = "";
            // The query is written into an in-memory StringBuilder with indentation and no XML
            // declaration, so the string sent to the server starts directly at its root element.
            StringBuilder sb = new StringBuilder();
            XmlWriterSettings ws = new XmlWriterSettings();
            ws.Indent = true;
            ws.OmitXmlDeclaration = true;
            XmlWriter xtw = XmlWriter.Create(sb, ws);


            // The root element is always written, so a manifest that is null, empty or has no
            // Versioned section still sends the server an empty DatabaseTables element.
            xtw.WriteStartElement("DatabaseTables");
            if (!((remoteManifest == null)))
            {
                if ((remoteManifest.Length > 0))
                {
                    XmlDocument xdUpdateManifest = new XmlDocument();
                    // With XmlResolver set to null, LoadXml does not fetch external entities or
                    // DTDs that the manifest refers to.
                    xdUpdateManifest.XmlResolver = null;
                    // LoadXml throws XmlException on malformed manifest text, and this method does
                    // not catch it.
                    xdUpdateManifest.LoadXml(remoteManifest);
    
                    XmlElement xeAliasRoot = xdUpdateManifest.DocumentElement;
                    // Only the Versioned child of the document element is examined here; other
                    // sections of the manifest are ignored by this method.
                    XmlNode xnVersioned = xeAliasRoot.SelectSingleNode("Versioned");
    
                    if (!((xnVersioned == null)))
                    {
                        XmlNode xnXmlManifest = xnVersioned.SelectSingleNode("DatabaseTables");
                        // A Versioned section with no DatabaseTables child, or an empty one, ends
                        // the method with false before any server call, and arDBIntegration is
                        // left untouched.
                        if ((xnXmlManifest == null) || (xnXmlManifest.ChildNodes.Count == 0))
                        {
                            return false;
                        }
                    
                        int iTableVersion;
                        string sDBName;
                        string sDBPath;
                        string sDBVersion;
                        string sTableData;
                        string sTableName;
                        string sTableVersion;
                        // Filled at most once per call, on the first table whose subtabledata is
                        // UserClients, and reused for every later such table.
                        List<Guid> arUserClients = null;

                        // These values are declared once for the whole loop and are not reset for
                        // each Database or Table element, so an element that lacks an attribute
                        // inherits the value from the element before it. iTableVersion is only
                        // assigned from the local database when ForCachePopulation is false, so
                        // during cache population every table is sent with CurrentVersion -1.
                        iTableVersion = -1;
                        sDBName = "";
                        sDBPath = "";
                        sDBVersion = "";
                        sTableData = "";
                        sTableName = "";
                        sTableVersion = "-1";
                        DateTime dtLastCustomDBUpdate = DateTime.MinValue;
                        bool bIsUserInternal = false;

                        ZALDETIA.Autoloader.AutoloaderReturnCode retVal;
                        // The custom database update time is looked up only when custom database
                        // names are configured. If the list is empty or the lookup does not
                        // succeed, m_bUpdateCustomDB keeps whatever value it already held.
                        if (m_lstCustomDatabaseNames.Count > 0 )
                        {
                            // The lookup is keyed by the machine ID or by the user ID, depending
                            // on m_bUseMachineIDForCustomDBUpdates.
                            if (this.m_bUseMachineIDForCustomDBUpdates)
                            {
                                retVal = m_oDataAccessModule.GetCustomDBLastUpdateForMachine(this.m_sMachineID, ref dtLastCustomDBUpdate,
                                                                                             UpdateServer, SessionID);
                            }
                            else
                            {
                                retVal = m_oDataAccessModule.GetCustomDBLastUpdate(UserID, ref dtLastCustomDBUpdate,
                                                                                   UpdateServer, SessionID);
                            }
                            if (retVal == ZALDETIA.Autoloader.AutoloaderReturnCode.Success)
                            {
                                int iMinutesTimeframe;
                                bIsUserInternal = this.IsUserInternal(new Guid(UserID));
                                // Internal and external users get different minimum intervals, in
                                // minutes, between custom database updates.
                                if (bIsUserInternal)
                                {
                                    iMinutesTimeframe = this.m_iInternalUsersDatabaseUpdateTimeFrame;
                                }
                                else
                                {
                                    iMinutesTimeframe = this.m_iExternalUsersDatabaseUpdateTimeFrame;
                                }
                                // Custom databases are due when more minutes have passed since
                                // their last update than the chosen time frame. For example, a
                                // last update 90 minutes ago with a 60-minute frame gives 90 > 60,
                                // so the flag becomes true, while exactly 60 minutes gives false.
                                // If the date stays at DateTime.MinValue, the span is very large
                                // and the result is true.
                                this.m_bUpdateCustomDB = ((TimeSpan)(DateTime.Now - dtLastCustomDBUpdate)).TotalMinutes > iMinutesTimeframe;
                            }
                        }

                        // Each element child of DatabaseTables is one database; text and comment
                        // nodes are skipped by the node type check.
                        foreach (XmlNode xnItemDatabaseIntegration in xnXmlManifest)
                        {
                            if (xnItemDatabaseIntegration.NodeType == XmlNodeType.Element)
                            {
                                string updateManifest = null;
                                foreach (XmlAttribute oXMLAttribute in xnItemDatabaseIntegration.Attributes)
                                {
                                    if (oXMLAttribute.Name == "name")
                                    {
                                        sDBName = oXMLAttribute.Value;
                                    }
                                    else if (oXMLAttribute.Name == "path")
                                    {
                                        sDBPath = oXMLAttribute.Value;
                                    }
                                    else if (oXMLAttribute.Name == "version")
                                    {
                                        sDBVersion = oXMLAttribute.Value;
                                    }
                                    else if (oXMLAttribute.Name == "manifest")
                                    {
                                        updateManifest = oXMLAttribute.Value;
                                    }
                                }

                                // A database goes into the query unless its upper-cased name is in
                                // m_lstCustomDatabaseNames while custom updates are not due. The
                                // list is searched with the upper-cased name, so only upper-case
                                // entries in the list can match.
                                if (m_bUpdateCustomDB || !m_lstCustomDatabaseNames.Contains(sDBName.ToUpper()))
                                {
                                    xtw.WriteStartElement("Database");
                                    xtw.WriteAttributeString("name", sDBName);
                                    xtw.WriteAttributeString("path", sDBPath);
                                    xtw.WriteAttributeString("version", sDBVersion);
                                    // Only databases actually written to the query get a manifest
                                    // mapping.
                                    if ((updateManifest != null) && (updateManifest.Length != 0))
                                        dictnameManifest.Add(sDBName, updateManifest);

                                    // Each element child of a Database element is a table, written
                                    // as a Table element with the manifest version and the local
                                    // CurrentVersion.
                                    foreach (XmlNode xnItemTables in xnItemDatabaseIntegration)
                                    {
                                        if (xnItemTables.NodeType == XmlNodeType.Element)
                                        {
                                            // Unlike the other table values, sTableData is reset
                                            // for each table, so a table without subtabledata is
                                            // never treated as a UserClients table because of an
                                            // earlier one.
                                            sTableData = "";
                                            foreach (XmlAttribute oXMLAttribute in xnItemTables.Attributes)
                                            {
                                                if (oXMLAttribute.Name == "name")
                                                {
                                                    sTableName = oXMLAttribute.Value;
                                                }
                                                else if (oXMLAttribute.Name == "version")
                                                {
                                                    sTableVersion = oXMLAttribute.Value;
                                                }
                                                else if (oXMLAttribute.Name == "subtabledata")
                                                {
                                                    sTableData = oXMLAttribute.Value;
                                                }
                                            }
                                            // Only the value UserClients enters this branch. The
                                            // table is then written once per user client GUID,
                                            // each with its own local version, so three clients
                                            // turn one manifest table into three Table elements.
                                            // With no user clients, no Table element is written
                                            // for that table.
                                            if (!(sTableData == "") && sTableData == "UserClients")
                                            {
                                                // we need to know how many UserClients exist and export this data with each
                                                // uniqueidentifier
                                                switch (sTableData)
                                                {
                                                    case "UserClients":
                                                        if ((arUserClients == null))
                                                        {
                                                            arUserClients = this.GetUserClients();
                                                        }
                                                        break;
                                                    default:
                                                        // unknown table data type.
                                                        break;
                                                }
                                                foreach (Guid UserClientGuid in arUserClients)
                                                {
                                                    xtw.WriteStartElement("Table");
                                                    xtw.WriteAttributeString("name", sTableName);
                                                    xtw.WriteAttributeString("version", sTableVersion);
                                                    xtw.WriteAttributeString("GUIDRecord", UserClientGuid.ToString());
                                                    if ((!(ForCachePopulation)))
                                                    {
                                                        // The overload with a GUID reads the local version
                                                        // of that one user client's record.
                                                        iTableVersion = this.GetLocalDBTableVersion(sDBName, sDBPath, sTableName, UserClientGuid);
                                                    }
                                                    xtw.WriteAttributeString("CurrentVersion", iTableVersion.ToString());
                                                    xtw.WriteEndElement();
                                                }
                                            }
                                            else
                                            {
                                                xtw.WriteStartElement("Table");
                                                xtw.WriteAttributeString("name", sTableName);
                                                xtw.WriteAttributeString("version", sTableVersion);
                                                if ((!(ForCachePopulation)))
                                                {
                                                    // For an ordinary table, the local version is read
                                                    // from the database named by sDBName and sDBPath.
                                                    iTableVersion = this.GetLocalDBTableVersion(sDBName, sDBPath, sTableName);
                                                }
                                                xtw.WriteAttributeString("CurrentVersion", iTableVersion.ToString());
                                                xtw.WriteEndElement();
                                            }
                                        }
                                    }
                                    // Closes the Database element opened for this manifest entry,
                                    // after all of its Table elements.
                                    xtw.WriteEndElement();
                                }
                            }
                        }
                    }
                }
            }

            // The root is closed and the writer flushed before Close, so every element is in the
            // StringBuilder by the time it is read.
            xtw.WriteEndElement();
            xtw.Flush();
            xtw.Close();


            oXMLqueryString = sb.ToString();

            // The session is checked only after the query is built, so the local version reads
            // above still run. With an invalid session the method then returns false without
            // contacting the server.
            if ((this.IsSessionIdValid() == false))
            {
                return false;
            }

            // Pre-filled with an empty root; the data access module returns the server's answer
            // through this ref parameter.
            string XMLmissingResults = "<DatabaseTables></DatabaseTables>";
            // The reply is read below as database elements with name, path, version and DLNewDB
            // attributes, holding table elements with name, version, GUIDRecord and CurrentVersion
            // attributes and optional filename children.
            ZALDETIA.Autoloader.AutoloaderReturnCode retCheck = m_oDataAccessModule.CheckDatabaseUpdate(ref XMLmissingResults, oXMLqueryString, UpdateServer, SessionID);
    
            XmlElement xeMissingRoot = null;
            if (retCheck == ZALDETIA.Autoloader.AutoloaderReturnCode.Success)
            {
                XmlDocument xdMissing = new XmlDocument();
                xdMissing.XmlResolver = null;
                xdMissing.LoadXml(XMLmissingResults);
                xeMissingRoot = xdMissing.DocumentElement;
            }
            // A failed call and a reply with no child nodes are handled the same way: the method
            // returns false and the list passed in stays as it was.
            if ((xeMissingRoot == null) || (xeMissingRoot.ChildNodes.Count == 0))
            {
                return false;
            }
            if ((!(ForCachePopulation)))
            {
                // Outside cache population the caller's list is replaced by a new one, so earlier
                // results are dropped. During cache population items are appended to the list the
                // caller passed, so that list must exist if any item qualifies.
                arDBIntegration = new List<DBStruct>();
            }

            foreach (XmlNode xnItemDatabaseIntegration in xeMissingRoot)
            {
                if (xnItemDatabaseIntegration.NodeType == XmlNodeType.Element)
                {
                    // Each reply element becomes a fresh DBStruct. Unlike the query loop, a
                    // missing attribute here leaves its field at its default rather than carrying
                    // over a value.
                    DBStruct structDB = new DBStruct();
                    structDB.alTables = new ArrayList();
                    foreach (XmlAttribute oXMLAttribute in xnItemDatabaseIntegration.Attributes)
                    {
                        if (oXMLAttribute.Name == "name")
                        {
                            structDB.DBName = oXMLAttribute.Value;
                        }
                        else if (oXMLAttribute.Name == "path")
                        {
                            structDB.DBPath = oXMLAttribute.Value;
                        }
                        else if (oXMLAttribute.Name == "version")
                        {
                            structDB.DBVersion = oXMLAttribute.Value;
                        }
                        else if (oXMLAttribute.Name == "DLNewDB")
                        {
                            // Only the exact string 1 turns DownloadNewDB on; any other value, or
                            // no attribute at all, leaves it false.
                            structDB.DownloadNewDB = oXMLAttribute.Value == "1" ? true : false;
                        }
                    }

                    // SupportManifestName is filled only for names that carried a manifest in the
                    // request, and the match uses the exact name string the server returned.
                    if (dictnameManifest.ContainsKey(structDB.DBName))
                    {
                        structDB.SupportManifestName = dictnameManifest[structDB.DBName];
                    }

                    foreach (XmlNode xnItemTables in xnItemDatabaseIntegration)
                    {
                        if (xnItemTables.NodeType == XmlNodeType.Element)
                        {
                            DBTable table = new DBTable();
                            table.alXMLFiles = new ArrayList();
                            foreach (XmlAttribute oXMLAttribute in xnItemTables.Attributes)
                            {
                                if (oXMLAttribute.Name == "name")
                                {
                                    table.TableName = oXMLAttribute.Value;
                                }
                                else if (oXMLAttribute.Name == "version")
                                {
                                    // Int32.Parse throws FormatException on a non-numeric version,
                                    // and new Guid throws on a malformed GUIDRecord; this method
                                    // catches neither.
                                    table.NewVersion = Int32.Parse(oXMLAttribute.Value);
                                }
                                else if (oXMLAttribute.Name == "GUIDRecord")
                                {
                                    table.GUID = new Guid(oXMLAttribute.Value);
                                }
                                else if (oXMLAttribute.Name == "CurrentVersion")
                                {
                                    // CurrentVersion is kept as the string the server sent back,
                                    // not parsed.
                                    table.CurrentVersion = oXMLAttribute.Value;
                                }
                            }

                            // When the whole database is to be downloaded again, per-table file
                            // names are not collected and alTables holds tables with empty
                            // alXMLFiles lists.
                            if (!structDB.DownloadNewDB)
                            {
                                foreach (XmlNode xnItemIquery in xnItemTables)
                                {
                                    string sFileName = "";
                                    foreach (XmlAttribute oXMLAttribute in xnItemIquery.Attributes)
                                    {
                                        if (oXMLAttribute.Name == "filename")
                                        {
                                            sFileName = oXMLAttribute.Value;
                                        }
                                    }
                                    // A child without a filename attribute, or with an empty one,
                                    // adds nothing to the table's file list.
                                    if (sFileName != String.Empty)
                                    {
                                        table.alXMLFiles.Add(sFileName);
                                    }
                                }
                            }

                            structDB.alTables.Add(table);
                        }
                    }
                    // This decides whether the cache is consulted for this database. It is true
                    // under the full-cache role; otherwise it is true only when
                    // SkipManifestCacheCheck is false and the code runs as a service, no download
                    // has been flagged yet, or the role is cache-only. For example, cache-only
                    // with SkipManifestCacheCheck false gives true, while another role outside the
                    // service with DownloadsAvailable already true gives false.
                    bool bDBExists = ((m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache) ||
                                          ((!SkipManifestCacheCheck && (RunningFromService ||
                                            !DownloadsAvailable || m_oCacheRole == CacheRoles.UpdateFromCacheOnly)
                                         )
                                     ));
                    bool bItemAlreadyInArray = false;
                    if (bDBExists)
                    {
                        bool bCacheUpToDate = true;
                        // The cache is checked only for databases flagged DLNewDB. For all others
                        // bCacheUpToDate stays true and nothing further in this block runs.
                        if (structDB.DownloadNewDB)
                            bCacheUpToDate &= this.CheckCacheForDatabase(structDB, ref cacheValidationErrors);
                        if (!bCacheUpToDate)
                        {
                            // Setting the ref flag also changes the decision for the databases
                            // after this one, because the !DownloadsAvailable term is now false.
                            DownloadsAvailable = true;
                            // An out-of-date cache adds the database here only in two cases:
                            // populating the full cache with ForCachePopulation set, or running as
                            // a service.
                            if (((m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache) &&
                                    (ForCachePopulation == true)) || RunningFromService)
                            {
                                bItemAlreadyInArray = true; // we simply add this for downloads later.
                            }
                            // Under the cache-only role the missing cache is reported instead. An
                            // entry of the form code:name plus a newline is appended to
                            // ErrorMessages, and DBIntegrationDatabases is OR-ed into
                            // FailedSections, which keeps any flags already set.
                            if (m_oCacheRole == CacheRoles.UpdateFromCacheOnly)
                            {
                                // make sure this error message is appended to the error message string
                                // run autoloader cache administrator for more information.
                                ErrorMessages +=
                                   (Int32)AutoloaderErrorMessageDefs.err_UpdateCacheBeforeContinuing + ":" + 
                                   structDB.DBName + "\n";
                                FailedSections = FailedSections | AutoloaderSectionsThatCanFail.DBIntegrationDatabases;
                            }
                        }
                    }
                    // Outside the service and outside cache population, every returned database is
                    // added, whatever the cache check found.
                    if (!(RunningFromService || ForCachePopulation))
                    {
                        bItemAlreadyInArray = true;
                    }

                    if (bItemAlreadyInArray)
                    {
                        // Each added item records whether it came from a cache population run.
                        structDB.ForCachePopulation = ForCachePopulation;
                        arDBIntegration.Add(structDB);
                    }
                }
            }
            // True when the list holds any item; during cache population this also counts items
            // the caller's list already held before the call.
            return (arDBIntegration != null && arDBIntegration.Count > 0);
        }

        /// <summary>
        /// Follows the same steps as CheckDatabaseUpdate, but reads the BrandedDatabaseTables
        /// section and calls the server's branded check. It reads input differently in two ways:
        /// attribute names are matched case-insensitively after ToLower, and there is no
        /// custom-database filter, so every database element in the manifest goes into the query.
        /// </summary>
        private bool CheckBrandedDatabaseUpdate(ref List<DBStruct> BrandedDatabases, string ServerManifest, ref bool DownloadAvailable,
            ref string ErrorMessages, ref AutoloaderSectionsThatCanFail FailedSections,
            bool ForCachePopulation, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            // As in the non-branded check, a second database with the same name and a non-empty
            // manifest makes Add throw ArgumentException.
            Dictionary<string, string> dictName2SupportManifest = new Dictionary<string, string>();

            if (m_oDataAccessModule == null)
            {
                this.InitDataAccessModule();
            }
            string xmlQueryNeedsCheckString = "";
            StringBuilder sb = new StringBuilder();
            XmlWriterSettings ws = new XmlWriterSettings();
            ws.Indent = true;
            ws.OmitXmlDeclaration = true;
            XmlWriter xtw = XmlWriter.Create(sb, ws);

            xtw.WriteStartElement("BrandedDatabaseTables");
            // string.IsNullOrEmpty covers both a null and an empty manifest; in either case only
            // the empty BrandedDatabaseTables root is sent.
            if (!string.IsNullOrEmpty(ServerManifest))
            {
                XmlDocument xdUpdateManifest = new XmlDocument();
                xdUpdateManifest.XmlResolver = null;
                xdUpdateManifest.LoadXml(ServerManifest);

                XmlElement xeRoot = xdUpdateManifest.DocumentElement;
                XmlNode xnVersioned = xeRoot.SelectSingleNode("Versioned");

                if (xnVersioned != null)
                {
                    XmlNode xnXmlManifest = xnVersioned.SelectSingleNode("BrandedDatabaseTables");
                    // A missing or empty BrandedDatabaseTables section returns false before the
                    // session check and the server call.
                    if (xnXmlManifest == null || xnXmlManifest.ChildNodes.Count == 0)
                    {
                        return false;
                    }

                    // These values are shared across loop iterations, so a missing attribute
                    // inherits the earlier element's value, and iTableVersion stays -1 during
                    // cache population.
                    int iTableVersion = -1;
                    string sDBName = "";
                    string sDBPath = "";
                    string sDBVersion = "";
                    string sTableData = "";
                    string sTableName = "";
                    string sTableVersion = "-1";
                    List<Guid> arUserClients = null;

                    foreach (XmlNode xnItemDatabaseIntegration in xnXmlManifest)
                    {
                        if (xnItemDatabaseIntegration.NodeType == XmlNodeType.Element)
                        {
                            string updateManifest = null;
                            foreach (XmlAttribute oXMLAttribute in xnItemDatabaseIntegration.Attributes)
                            {
                                // After ToLower, Name, NAME and name all match; attributes with
                                // other names are ignored.
                                switch (oXMLAttribute.Name.ToLower())
                                {
                                    case "name":
                                        sDBName = oXMLAttribute.Value;
                                        break;
                                    case "path":
                                        sDBPath = oXMLAttribute.Value;
                                        break;
                                    case "version":
                                        sDBVersion = oXMLAttribute.Value;
                                        break;
                                    case "manifest":
                                        updateManifest = oXMLAttribute.Value;
                                        break;
                                }
                            }

                            // Every database element is written here, including custom ones,
                            // because this method applies no filter.
                            xtw.WriteStartElement("Database");
                            xtw.WriteAttributeString("name", sDBName);
                            xtw.WriteAttributeString("path", sDBPath);
                            xtw.WriteAttributeString("version", sDBVersion);
                            if (!string.IsNullOrEmpty(updateManifest))
                                dictName2SupportManifest.Add(sDBName, updateManifest);

                            foreach (XmlNode xnItemTables in xnItemDatabaseIntegration)
                            {
                                if (xnItemTables.NodeType == XmlNodeType.Element)
                                {
                                    sTableData = "";
                                    foreach (XmlAttribute oXMLAttribute in xnItemTables.Attributes)
                                    {
                                        switch (oXMLAttribute.Name.ToLower())
                                        {
                                            case "name":
                                                sTableName = oXMLAttribute.Value;
                                                break;
                                            case "version":
                                                sTableVersion = oXMLAttribute.Value;
                                                break;
                                            case "subtabledata":
                                                sTableData = oXMLAttribute.Value;
                                                break;
                                        }
                                    }
                                    // Only UserClients tables are expanded, with one Table element
                                    // per user client GUID; the client list is fetched once and
                                    // reused.
                                    if (!string.IsNullOrEmpty(sTableData) && sTableData == "UserClients")
                                    {
                                        // we need to know how many UserClients exist and export this data with each
                                        // uniqueidentifier
                                        switch (sTableData)
                                        {
                                            case "UserClients":
                                                if (arUserClients == null)
                                                {
                                                    arUserClients = this.GetUserClients();
                                                }
                                                break;
                                            default:
                                                // unknown table data type.
                                                break;
                                        }
                                        foreach (Guid UserClientGuid in arUserClients)
                                        {
                                            xtw.WriteStartElement("Table");
                                            xtw.WriteAttributeString("name", sTableName);
                                            xtw.WriteAttributeString("version", sTableVersion);
                                            xtw.WriteAttributeString("GUIDRecord", UserClientGuid.ToString());
                                            if (!ForCachePopulation)
                                            {
                                                iTableVersion = GetLocalDBTableVersion(sDBName, sDBPath, sTableName, UserClientGuid);
                                            }
                                            xtw.WriteAttributeString("CurrentVersion", iTableVersion.ToString());
                                            xtw.WriteEndElement();
                                        }
                                    }
                                    else
                                    {
                                        xtw.WriteStartElement("Table");
                                        xtw.WriteAttributeString("name", sTableName);
                                        xtw.WriteAttributeString("version", sTableVersion);
                                        if (!ForCachePopulation)
                                        {
                                            iTableVersion = GetLocalDBTableVersion(sDBName, sDBPath, sTableName);
                                        }
                                        xtw.WriteAttributeString("CurrentVersion", iTableVersion.ToString());
                                        xtw.WriteEndElement();
                                    }
                                }
                            }
                            xtw.WriteEndElement();
                        }
                    }
                }
            }

            xtw.WriteEndElement();
            xtw.Flush();
            xtw.Close();


            xmlQueryNeedsCheckString = sb.ToString();

            // The session is checked after the local version reads; if it is invalid, false is
            // returned without a server call.
            if ((this.IsSessionIdValid() == false))
            {
                return false;
            }

            // Pre-filled with an empty root that the data access module replaces with the server's
            // answer.
            string XMLmissingResults = "<BrandedDatabaseTables></BrandedDatabaseTables>";
            ZALDETIA.Autoloader.AutoloaderReturnCode retVal = m_oDataAccessModule.CheckBrandedDatabaseUpdate(ref XMLmissingResults, xmlQueryNeedsCheckString, UpdateServer, SessionID);

            XmlElement xeMissingRoot = null;
            if (retVal == ZALDETIA.Autoloader.AutoloaderReturnCode.Success)
            {
                XmlDocument xdMissing = new XmlDocument();
                xdMissing.XmlResolver = null;
                xdMissing.LoadXml(XMLmissingResults);
                xeMissingRoot = xdMissing.DocumentElement;
            }
            // A failed call or an empty reply returns false and leaves BrandedDatabases unchanged.
            if ((xeMissingRoot == null) || (xeMissingRoot.ChildNodes.Count == 0))
            {
                return false;
            }
            if ((!(ForCachePopulation)))
            {
                // Outside cache population the caller's list is replaced; during it, items are
                // appended to the list passed in.
                BrandedDatabases = new List<DBStruct>();
            }

            bool DBExists;
            foreach (XmlNode xnItemDatabaseIntegration in xeMissingRoot)
            {
                if (xnItemDatabaseIntegration.NodeType == XmlNodeType.Element)
                {
                    DBStruct structDB = new DBStruct();
                    structDB.alTables = new ArrayList();
                    foreach (XmlAttribute oXMLAttribute in xnItemDatabaseIntegration.Attributes)
                    {
                        switch (oXMLAttribute.Name.ToLower())
                        {
                            case "name":
                                structDB.DBName = oXMLAttribute.Value;
                                break;
                            case "path":
                                structDB.DBPath = oXMLAttribute.Value;
                                break;
                            case "version":
                                structDB.DBVersion = oXMLAttribute.Value;
                                break;
                            // After lowercasing, dlnewdb matches in any case, but only the value 1
                            // sets DownloadNewDB.
                            case "dlnewdb":
                                structDB.DownloadNewDB = oXMLAttribute.Value == "1" ? true : false;
                                break;
                        }
                    }

                    if (dictName2SupportManifest.ContainsKey(structDB.DBName))
                    {
                        structDB.SupportManifestName = dictName2SupportManifest[structDB.DBName];
                    }

                    foreach (XmlNode xnItemTables in xnItemDatabaseIntegration)
                    {
                        if (xnItemTables.NodeType == XmlNodeType.Element)
                        {
                            DBTable table = new DBTable();
                            table.alXMLFiles = new ArrayList();
                            foreach (XmlAttribute oXMLAttribute in xnItemTables.Attributes)
                            {
                                switch (oXMLAttribute.Name.ToLower())
                                {
                                    case "name":
                                        table.TableName = oXMLAttribute.Value;
                                        break;
                                    case "version":
                                        // Int32.Parse and new Guid throw on malformed values, and
                                        // the exception leaves this method.
                                        table.NewVersion = Int32.Parse(oXMLAttribute.Value);
                                        break;
                                    case "guidrecord":
                                        table.GUID = new Guid(oXMLAttribute.Value);
                                        break;
                                    case "currentversion":
                                        table.CurrentVersion = oXMLAttribute.Value;
                                        break;
                                }
                            }

                            if (!structDB.DownloadNewDB)
                            {
                                foreach (XmlNode xnItemIquery in xnItemTables)
                                {
                                    string sFileName = "";
                                    foreach (XmlAttribute oXMLAttribute in xnItemIquery.Attributes)
                                    {
                                        // The filename attribute is matched case-insensitively
                                        // here.
                                        if (oXMLAttribute.Name.ToLower() == "filename")
                                        {
                                            sFileName = oXMLAttribute.Value;
                                        }
                                    }
                                    if (sFileName != String.Empty)
                                    {
                                        table.alXMLFiles.Add(sFileName);
                                    }
                                }
                            }

                            structDB.alTables.Add(table);
                        }
                    }
                    // Same rule as in the non-branded check: always true under the full-cache
                    // role, otherwise only when the manifest cache check is not skipped and the
                    // code runs as a service, no download is flagged yet, or the role is
                    // cache-only.
                    DBExists = ((m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache) ||
                                          (
                                                (!SkipManifestCacheCheck &&  
                                                    (RunningFromService || !DownloadAvailable || m_oCacheRole == CacheRoles.UpdateFromCacheOnly)
                                                )
                                          ));
                    bool itemAlreadyInArray = false;
                    if (DBExists)
                    {
                        bool cacheIsCurrent = true;
                        if (structDB.DownloadNewDB)
                            cacheIsCurrent &= this.CheckCacheForDatabase(structDB, ref cacheValidationErrors);
                        if (!cacheIsCurrent)
                        {
                            // Setting this ref flag turns off the !DownloadAvailable term for the
                            // databases that follow in this loop.
                            DownloadAvailable = true;
                            if (((m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache) && (ForCachePopulation == true)) || RunningFromService)
                            {
                                itemAlreadyInArray = true; // we simply add this for downloads later.
                            }
                            if (m_oCacheRole == CacheRoles.UpdateFromCacheOnly)
                            {
                                // make sure this error message is appended to the error message string
                                // run autoloader cache administrator for more information.
                                ErrorMessages = ErrorMessages +
                                    ((int)AutoloaderErrorMessageDefs.err_UpdateCacheBeforeContinuing).ToString() + ":" + structDB.DBName + "\n";
                                FailedSections = FailedSections | AutoloaderSectionsThatCanFail.DBIntegrationDatabases;
                            }
                        }
                    }
                    // Outside the service and outside cache population, every returned branded
                    // database is kept.
                    if (!RunningFromService && !ForCachePopulation) { itemAlreadyInArray = true; }

                    if (itemAlreadyInArray) { structDB.ForCachePopulation = ForCachePopulation; BrandedDatabases.Add(structDB); }
                }
            }
            // True when the list holds any item, including ones the caller's list held before a
            // cache population call.
            return (BrandedDatabases != null && BrandedDatabases.Count > 0);
        }
    
        /// <summary>
        /// Builds the folder as RootDirectory plus the base path, with the version as an extra
        /// level when AddVersionToBasePath is set. GetDirectoryName on a path that ends in a
        /// backslash returns it without that backslash: BasePath Data\Brands with Version 5 gives
        /// Data\Brands\5\ and then Data\Brands\5. The result is joined to RootDirectory by plain
        /// concatenation, so RootDirectory needs its own trailing separator.
        /// </summary>
        public bool CleanDirectory(ZipFileStruct file, List<string> pathsToSkip) 
        {
            DirectoryInfo fileDir;
            if(file.AddVersionToBasePath)
                fileDir = new DirectoryInfo(this.RootDirectory + 
                    Path.GetDirectoryName(file.BasePath + "\\" + file.Version.ToString() + "\\"));
            else
                fileDir = new DirectoryInfo(this.RootDirectory +
                    Path.GetDirectoryName(file.BasePath + "\\"));

            return CleanDirectorySafeAndRecursive(fileDir, pathsToSkip);
        }

        /// <summary>
        /// Deletes a directory tree depth-first: subfolders first, then this folder's files, then
        /// the folder itself if no subfolder is left. A folder whose full path contains any skip
        /// string, matched as a case-sensitive substring, is kept along with everything under it,
        /// and only a log line is written. For example, the skip entry Logs protects App\Logs\Old
        /// and also App\MyLogs.
        /// </summary>
        private bool CleanDirectorySafeAndRecursive(DirectoryInfo dir, List<string> pathsToSkip)
        {
            bool ret = true;
            try
            {
                // A folder that does not exist counts as success.
                if (dir.Exists)
                {
                    bool deletePath = true;
                    foreach (string pathToSkip in pathsToSkip)
                    {
                        if (dir.FullName.Contains(pathToSkip)) { deletePath = false; break; }
                    }

                    if (deletePath)
                    {
                        DirectoryInfo[] subDirs = dir.GetDirectories();
                        if (subDirs != null && subDirs.Length > 0)
                        {
                            foreach (DirectoryInfo subDir in subDirs)
                            {
                                // The AND keeps a failure from any subfolder in ret, while every
                                // subfolder is still visited.
                                ret &= CleanDirectorySafeAndRecursive(subDir, pathsToSkip);
                            }
                        }
                        FileInfo[] fis = dir.GetFiles();
                        foreach (FileInfo fi in fis)
                        {
                            // If a file cannot be deleted, the exception leaves the loop, so later
                            // files in this folder and the folder itself are not removed.
                            fi.Delete();
                        }
                        // If a skipped subfolder survives, the folder is left in place and ret
                        // stays true.
                        if (dir.GetDirectories().Length == 0)
                            dir.Delete();
                    }
                    else
                    {
                        this.PostMessageToLogFile("Skipping deletion of path: " + dir.FullName, "AutoloaderLib.CleanDirectorySafeAndRecursive");
                    }
                }
            }
            catch (System.IO.IOException ioeDirNotEmpty)
            {
                // Only an IOException whose message is exactly this text is swallowed. In that
                // case ret stays true, so a folder left non-empty does not count as a failure.
                // Any other IOException is rethrown past the general catch below.
                if (ioeDirNotEmpty.Message != "The directory is not empty.\r\n"){
                    throw;
                }
            }
            catch
            {
                // Any exception that reaches this catch, such as UnauthorizedAccessException,
                // makes this call report false instead of throwing.
                ret = false;
            }
            return ret;
        }

        /// <summary>
        /// Always starts from a new, empty alZipFiles and adds one ZipFileStruct for every child of
        /// the manifest's ZipFiles section, whether or not it is chosen. Open marks the chosen
        /// entries, and the return value is true only if at least one entry is Open.
        /// </summary>
        bool CheckForZipFileUpdate(ref List<ZipFileStruct> alZipFiles, string remoteManifest,
            ref bool DownloadsAvailable, ref string ErrorMessages, ref AutoloaderSectionsThatCanFail FailedSections,
            ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            bool bRet = false;
            alZipFiles = new List<ZipFileStruct>();
            XmlDocument xdUpdateManifest = new XmlDocument();
            xdUpdateManifest.XmlResolver = null;
            // With a null or empty manifest, or no Versioned or ZipFiles section, the list stays
            // empty and false is returned.
            if (!((remoteManifest == null)))
            {
                if ((remoteManifest.Length > 0))
                {
                    xdUpdateManifest.LoadXml(remoteManifest);

                    XmlElement xeAliasRoot = xdUpdateManifest.DocumentElement;
                    XmlNode xnVersioned = xeAliasRoot.SelectSingleNode("Versioned");

                    if (!((xnVersioned == null)))
                    {
                        XmlNode xnZipFile = xnVersioned.SelectSingleNode("ZipFiles");

                        if (!((xnZipFile == null)))
                        {
                            foreach (XmlNode oXMLNode in xnZipFile.ChildNodes)
                            {
                                // verify current user can download the file
                                List<int> ciBrands = new List<int>();
                                bool bVersionedFileCurrentUserHasAccessTo = true;
                                // BrandIDs is a comma-separated list of integers. Convert.ToInt32
                                // throws FormatException on any piece that is not a number,
                                // including the empty piece in a list such as 3,,4.
                                if (oXMLNode.Attributes["BrandIDs"] != null && !string.IsNullOrEmpty(oXMLNode.Attributes["BrandIDs"].InnerText))
                                {
                                    string[] brandIDs = oXMLNode.Attributes["BrandIDs"].InnerText.Split(',');
                                    foreach (string brandID in brandIDs)
                                    {
                                        ciBrands.Add(Convert.ToInt32(brandID));
                                    }
                                }
                                // No brand list means every user has access. With a list,
                                // HasAccessToBrand must be true for at least one brand, and the
                                // search stops at the first match.
                                if (ciBrands.Count > 0)
                                {
                                    bVersionedFileCurrentUserHasAccessTo = false;
                                    foreach(int brand in ciBrands)
                                    {
                                        if (HasAccessToBrand(brand))
                                        {
                                            bVersionedFileCurrentUserHasAccessTo = true;
                                            break;
                                        }
                                    }
                                }

                                // basePath holds the FileName attribute: it is passed to
                                // GetZipFileVersion and becomes zipFile.FileName, while
                                // zipFile.BasePath takes the Path attribute. FileName,
                                // DatabaseVersion, Path, filechunk and filesize are read without a
                                // null check, so each must be present and the numeric ones must
                                // parse.
                                string basePath= oXMLNode.Attributes["FileName"].InnerText;
                                Int32 newVersion= Int32.Parse(oXMLNode.Attributes["DatabaseVersion"].InnerText);
                                bool downloadFileBecauseNewerThanCachedFile = false;
                                if (bVersionedFileCurrentUserHasAccessTo)
                                {
                                    // A file counts as newer only for users with access, and only
                                    // when its manifest version is above the local one: local 3
                                    // and manifest 4 give true, equal versions give false.
                                    downloadFileBecauseNewerThanCachedFile = (GetZipFileVersion(basePath) < newVersion);
                                }
                                ZipFileStruct zipFile = new ZipFileStruct();
                                zipFile.BasePath = oXMLNode.Attributes["Path"].InnerText;
                                zipFile.FileName = basePath;
                                zipFile.FileChunk = Int32.Parse(oXMLNode.Attributes["filechunk"].InnerText);
                                zipFile.FileSize = Int32.Parse(oXMLNode.Attributes["filesize"].InnerText);
                                // fullrelease is optional; Boolean.Parse accepts True or False in
                                // any letter case and throws on any other text.
                                if (oXMLNode.Attributes["fullrelease"] != null)
                                {
                                    zipFile.FullRelease = Boolean.Parse(oXMLNode.Attributes["fullrelease"].InnerText);
                                }
                                zipFile.Version = newVersion;
                                zipFile.CurrentUserHasAccessToBrand = bVersionedFileCurrentUserHasAccessTo;
                                // Under the full-cache role every file is checked against the
                                // cache. Otherwise only newer files the user may access are
                                // checked, and only when SkipManifestCacheCheck is false and the
                                // code runs as a service, no download has been flagged yet, or the
                                // role is cache-only.
                                bool bRetrieveFile = (m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache) ||
                                        (downloadFileBecauseNewerThanCachedFile &&
                                        ((!SkipManifestCacheCheck && bVersionedFileCurrentUserHasAccessTo) 
                                            && (RunningFromService || !DownloadsAvailable ||  m_oCacheRole == CacheRoles.UpdateFromCacheOnly)));
                                bool itemAlreadyInArray = false; bool addErrorMsg = false;
                                if (bRetrieveFile)
                                {
                                    // Everything below happens only when the cache does not
                                    // already hold this file version.
                                    if (!this.CheckCacheForZipFileUpdate(zipFile, ref cacheValidationErrors))
                                    {
                                        if  (!RunningFromService) 
                                        {
                                            // Outside the service, a newer file missing from the
                                            // cache sets DownloadsAvailable, which turns off the
                                            // !DownloadsAvailable term of bRetrieveFile for the
                                            // files after it.
                                            if (downloadFileBecauseNewerThanCachedFile) { DownloadsAvailable = true; }
                                        }
                                                
                                        // The full-cache role opens every file missing from the
                                        // cache, even ones that are not newer or that the user
                                        // cannot access; the service opens only newer ones.
                                        if ((m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache) ||
                                             (RunningFromService && downloadFileBecauseNewerThanCachedFile))
                                        {
                                            //This triggers a full upload of all branding for the cache populate function
                                            itemAlreadyInArray = true;
                                        }
                                        // Under the cache-only role, a newer file missing from the
                                        // cache is reported in ErrorMessages as a number, a colon
                                        // and the file name plus a newline, and addErrorMsg stops
                                        // it from being opened below.
                                        if (m_oCacheRole == CacheRoles.UpdateFromCacheOnly)
                                        {
                                            // make sure this error message is appended to the error message string
                                            // run autoloader cache administrator for more information.
                                            if (downloadFileBecauseNewerThanCachedFile)
                                            {
                                                ErrorMessages +=
                                                   4096 + ":" +
                                                   zipFile.FileName + "\n";
                                                addErrorMsg = true;
                                            }
                                        }
                                    }
                                }
                                // Outside the service, every newer file the user may access is
                                // opened unless an error was just recorded for it, whether or not
                                // the cache was consulted.
                                if (!RunningFromService)
                                {
                                    if (downloadFileBecauseNewerThanCachedFile)
                                    {
                                        if (bVersionedFileCurrentUserHasAccessTo && !addErrorMsg) { itemAlreadyInArray = true; }
                                    }
                                }
                                // Open carries the decision, and the entry is added to the list in
                                // every case, so callers also receive entries that are not opened.
                                zipFile.Open = itemAlreadyInArray;
                                alZipFiles.Add(zipFile);
                                if (itemAlreadyInArray) { bRet = true; }
                            }
                        }
                    }
                }
            }
            // Entries are sorted by file name followed by the version padded to six digits, so
            // duplicates of a file end with the highest version last: a.zip at version 12 gives
            // a.zip000012, which sorts after a.zip000003. Versions of a million or more get seven
            // digits and no longer sort numerically against six-digit ones. CompareTo is
            // culture-sensitive, and List.Sort does not keep the order of equal keys.
            if (alZipFiles.Count > 1)
            {
                // sort by newest version last, in case we have duplicates.
                alZipFiles.Sort(delegate(ZipFileStruct first, ZipFileStruct second)
                {
                    string itemA = first.FileName + first.Version.ToString("000000");
                    string itemB = second.FileName + second.Version.ToString("000000");
                    return itemA.CompareTo(itemB);
                });
            }
            return bRet;
        }
    }
}
