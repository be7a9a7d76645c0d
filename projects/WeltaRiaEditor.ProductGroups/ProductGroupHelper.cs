/*
 * Reads the product groups linked to an object of a given link type from one database, and writes
 * updated product-group XML into a configurator record in another database. Both
 * GetProductGroupsForLinkedObject overloads query ProductGroups through ProductGroupLinks, then
 * run one more query per group to load its client IDs. GetDynamicSqlCommandText decides whether a
 * filter on a Deleted column is appended. Whether that column exists is learned from the first
 * result set and kept in an instance dictionary, so later calls on the same helper skip the check.
 * UpdatePrefGlobalChangesXML edits three XML columns of one configurator row. It rebuilds the
 * series XML through UpdateGlobalChangesSeriesXML, which calls the int overload for each distinct
 * WSID.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Xml;
using System.Collections.Generic;
using TormeVex.ProductGroups;

namespace WeltaRiaEditor.ProductGroups
{
    /// <summary>
    /// Each instance owns its own column cache, so a new helper repeats the dynamic column check
    /// once per database and table before it can use the plain query.
    /// </summary>
    public class ProductGroupHelper
    {
        /// <summary>
        /// Cache of whether a Deleted column exists. ProductGroups is keyed by database name and
        /// ProductGroupsToClients by database name plus table name, so each table has its own
        /// recorded answer.
        /// </summary>
        private Dictionary<String, bool> m_oDeletedColumnExists;

        public ProductGroupHelper()
        {}

        #region Get Product Groups

        /// <summary>
        /// Returns a list of product groups for the specified parent object
        /// </summary>
        /// <param name="PPlusConn"></param>
        /// <param name="ID"></param>
        /// <param name="LinkType"></param>
        /// <returns></returns>
        public List<clsProductGroup> GetProductGroupsForLinkedObject(SqlConnection PPlusConn, Guid ID, LinkedObjectsForProductGroups LinkType)
        {
            List<clsProductGroup> oList = new List<clsProductGroup>();
            // Links are matched on their GUID column, with the link type written as its integer
            // value. Example: a link type whose value is 2 gives the condition LinkType = 2 and
            // ObjectIDGuid = the quoted GUID text.
            string mainQuery = "select ProductGroups.* from ProductGroups " +
                "inner join ProductGroupLinks on ProductGroups.ID = ProductGroupLinks.ProductGroupID " +
                "where ProductGroupLinks.LinkType = " +((int)LinkType).ToString() + " and ProductGroupLinks.ObjectIDGuid = '" + ID.ToString() + "'";

            string ifExistsClause = " AND (ProductGroups.Deleted = 0 OR ProductGroups.Deleted is null)";
            bool checkedForDeleted = false;
            // On a cache hit, the plain query comes back with or without the filter and
            // checkedForDeleted is true. On a miss, the shared builder's text is used and
            // checkedForDeleted is false, which tells the code after the fill to record the
            // answer.
            mainQuery = GetDynamicSqlCommandText(mainQuery, ifExistsClause, "", "dbo", "ProductGroups", "Deleted", PPlusConn.Database, out checkedForDeleted);

            SqlDataAdapter oAdapter = new SqlDataAdapter(new SqlCommand(mainQuery, PPlusConn) { CommandType = CommandType.Text });
            DataSet oDS = new DataSet();
            try
            {
                oAdapter.Fill(oDS);  
                // The result is ProductGroups.*, so its columns show whether ProductGroups has a
                // Deleted column, and that answer is stored under the bare database name. Example:
                // the first call against database Sales finds the column and stores Sales = true,
                // so the next call appends the Deleted filter directly.
                if (!checkedForDeleted)
                {
                    if (m_oDeletedColumnExists == null)
                    {
                        m_oDeletedColumnExists = new Dictionary<string, bool>();
                    }
					m_oDeletedColumnExists.Add(PPlusConn.Database, oDS.Tables[0].Columns.Contains("Deleted"));
                    checkedForDeleted = true;
                }

                if (oDS.Tables[0].Rows.Count != 0)
                {
                    foreach (DataRow row in oDS.Tables[0].Rows)
                    {
                        clsProductGroup oPG = new clsProductGroup();
                        oPG.ID = Convert.ToInt32(row["ID"]);
                        oPG.Name = row["Name"].ToString();
                        // bool.Parse needs the text True or False, which a bit value gives through
                        // ToString. A null value gives empty text and throws, which sends control
                        // to the outer catch.
                        oPG.IsInclude = bool.Parse(row["IsInclude"].ToString());
                        // A null or unconvertible Type is ignored, so ProductGroupType keeps the
                        // value the new object started with.
                        try
                        {
                            if (row["Type"] != DBNull.Value)
                            {
                                oPG.ProductGroupType = (ProductGroupTypes)Convert.ToInt32(row["Type"]);
                            }
                        }
                        catch { }
                        // Only date-range groups read the six date columns. A null in any of them
                        // makes Convert.ToDateTime throw, and the outer catch then discards the
                        // whole list, not just this row.
                        if (oPG.ProductGroupType == ProductGroupTypes.DateRange)
                        {
                            oPG.StartQuoteDate = Convert.ToDateTime(row["StartQuoteDate"]);
                            oPG.StartOrderDate = Convert.ToDateTime(row["StartOrderDate"]);
                            oPG.StartShipDate = Convert.ToDateTime(row["StartShipDate"]);
                            oPG.StopQuoteDate = Convert.ToDateTime(row["StopQuoteDate"]);
                            oPG.StopOrderDate = Convert.ToDateTime(row["StopOrderDate"]);
                            oPG.StopShipDate = Convert.ToDateTime(row["StopShipDate"]);
                        }
                        oPG.ClientList = new List<Guid>();
                        // One extra query runs per group to collect its client IDs, so N groups
                        // cost N+1 round trips on the same connection.
                        string mainQueryCmd = "select * from ProductGroupsToClients where " +
							"ProductGroupID = " + oPG.ID.ToString();

						string ifExistsClauseCmd = " AND (Deleted = 0 OR Deleted is null)";
						bool checkedForDeletedCmd = false;
						// The clients table has its own cache key, separate from the
						// ProductGroups answer.
						mainQueryCmd = GetDynamicSqlCommandText(mainQueryCmd, ifExistsClauseCmd, "", "dbo", "ProductGroupsToClients", "Deleted", PPlusConn.Database + "|ProductGroupsToClients", out checkedForDeletedCmd);

						SqlDataAdapter oCAdapter = new SqlDataAdapter(new SqlCommand(mainQueryCmd, PPlusConn) { CommandType = CommandType.Text });
						DataSet oCDS = new DataSet();
                        oCAdapter.Fill(oCDS, "ProductGroupsToClients");
                        // Records under the combined key whether ProductGroupsToClients has a
                        // Deleted column. The dictionary already exists at this point because
                        // GetDynamicSqlCommandText created it.
                        if (!checkedForDeletedCmd)
                        {
                            m_oDeletedColumnExists[PPlusConn.Database + "|ProductGroupsToClients"] = oCDS.Tables[0].Columns.Contains("Deleted");
                        }
                        if (oCDS.Tables[0].Rows.Count != 0)
                        {
                            foreach(DataRow cRow in oCDS.Tables[0].Rows)
                            {
                                // ClientID is read through its text form. A value that does not
                                // parse as a GUID throws, and the outer catch then empties the
                                // list.
                                oPG.ClientList.Add(new Guid(cRow["ClientID"].ToString()));
                            }
                        }
                        oList.Add(oPG);
                    }
                }
                
            }
            catch
            {
                //return an empty list
                oList = new List<clsProductGroup>();
            }
            // Callers get either every matching group or an empty list. An empty list can mean
            // there are no links or that the read failed, and the two cannot be told apart here.
            return oList;
        }

        /// <summary>
        /// Returns a list of product groups for the specified parent object based on an Int ID
        /// </summary>
        /// <param name="PPlusConn"></param>
        /// <param name="ID"></param>
        /// <param name="LinkType"></param>
        /// <param name="rethrowErrors">true passes a read error on instead of returning an empty list</param>
        /// <returns></returns>
        public List<clsProductGroup> GetProductGroupsForLinkedObject(SqlConnection PPlusConn, int ID, LinkedObjectsForProductGroups LinkType, bool rethrowErrors = false)
        {
            List<clsProductGroup> oList = new List<clsProductGroup>();
            // Same flow as the GUID overload, except that links are matched on ObjectIDInt and the
            // integer is written inside quotes in the text.
            string mainQuery = "select ProductGroups.* from ProductGroups " +
                "inner join ProductGroupLinks on ProductGroups.ID = ProductGroupLinks.ProductGroupID " +
                "where ProductGroupLinks.LinkType = " + ((int)LinkType).ToString() + " and ProductGroupLinks.ObjectIDInt = '" + ID.ToString() + "'";

            string ifExistsClause = " AND (ProductGroups.Deleted = 0 OR ProductGroups.Deleted is null)";
            bool checkedForDeleted = false;
            mainQuery = GetDynamicSqlCommandText(mainQuery, ifExistsClause, "", "dbo", "ProductGroups", "Deleted", PPlusConn.Database, out checkedForDeleted);

            SqlDataAdapter oAdapter = new SqlDataAdapter(new SqlCommand(mainQuery, PPlusConn) { CommandType = CommandType.Text });
            DataSet oDS = new DataSet();
            try
            {
                oAdapter.Fill(oDS);
                if (!checkedForDeleted)
                {
                    if (m_oDeletedColumnExists == null)
                    {
                        m_oDeletedColumnExists = new Dictionary<string, bool>();
                    }
					m_oDeletedColumnExists.Add(PPlusConn.Database, oDS.Tables[0].Columns.Contains("Deleted"));
                    checkedForDeleted = true;
                }
                if (oDS.Tables[0].Rows.Count != 0)
                {
                    foreach (DataRow row in oDS.Tables[0].Rows)
                    {
                        clsProductGroup oPG = new clsProductGroup();
                        oPG.ID = Convert.ToInt32(row["ID"]);
                        oPG.Name = row["Name"].ToString();
                        oPG.IsInclude = bool.Parse(row["IsInclude"].ToString());
                        try
                        {
                            if (row["Type"] != DBNull.Value)
                            {
                                oPG.ProductGroupType = (ProductGroupTypes)Convert.ToInt32(row["Type"]);
                            }
                        }
                        catch { }
                        if (oPG.ProductGroupType == ProductGroupTypes.DateRange)
                        {
                            oPG.StartQuoteDate = Convert.ToDateTime(row["StartQuoteDate"]);
                            oPG.StartOrderDate = Convert.ToDateTime(row["StartOrderDate"]);
                            oPG.StartShipDate = Convert.ToDateTime(row["StartShipDate"]);
                            oPG.StopQuoteDate = Convert.ToDateTime(row["StopQuoteDate"]);
                            oPG.StopOrderDate = Convert.ToDateTime(row["StopOrderDate"]);
                            oPG.StopShipDate = Convert.ToDateTime(row["StopShipDate"]);
                        }
                        oPG.ClientList = new List<Guid>();
                        string mainQueryCmd = "select * from ProductGroupsToClients where " +
							"ProductGroupID = " + oPG.ID.ToString();

						string ifExistsClauseCmd = " AND (Deleted = 0 OR Deleted is null)";
						bool checkedForDeletedCmd = false;
						mainQueryCmd = GetDynamicSqlCommandText(mainQueryCmd, ifExistsClauseCmd, "", "dbo", "ProductGroupsToClients", "Deleted", PPlusConn.Database + "|ProductGroupsToClients", out checkedForDeletedCmd);

						SqlDataAdapter oCAdapter = new SqlDataAdapter(new SqlCommand(mainQueryCmd, PPlusConn) { CommandType = CommandType.Text });
						DataSet oCDS = new DataSet();
                        oCAdapter.Fill(oCDS, "ProductGroupsToClients");
                        if (!checkedForDeletedCmd)
                        {
                            m_oDeletedColumnExists[PPlusConn.Database + "|ProductGroupsToClients"] = oCDS.Tables[0].Columns.Contains("Deleted");
                        }
                        if (oCDS.Tables[0].Rows.Count != 0)
                        {
                            foreach (DataRow cRow in oCDS.Tables[0].Rows)
                            {
                                oPG.ClientList.Add(new Guid(cRow["ClientID"].ToString()));
                            }
                        }
                        oList.Add(oPG);
                    }
                }

            }
            catch
            {
                // throw; passes on the original exception and stack trace. Without rethrowErrors,
                // the failure becomes an empty list, as in the GUID overload.
                if (rethrowErrors)
                {
                    throw;
                }
                //return an empty list
                oList = new List<clsProductGroup>();
            }
            return oList;
        }

        #endregion
        #region Set Configurator Changes XML

        /// <summary>
        /// Updates the preferences and global changes xml fields in the database
        /// To account for the changed serials in the CP database and the PP database
        /// </summary>
        /// <param name="CPConn"></param>
        /// <param name="PPlusConn"></param>
        /// <param name="sOldSerial"></param>
        /// <param name="sNewSerial"></param>
        public void UpdatePrefGlobalChangesXML(clsProductGroup oPG, SqlConnection CPConn, SqlConnection PPlusConn, string sOldSerial, string sNewSerial, bool isDelete)
        {
            // Fails before reading or writing anything when the BrabeRen connection is missing.
            if (CPConn == null)
            {
                throw new Exception("Unable to connect to the BrabeRen database, Preferences and Global Changes XML cannot be updated.");
            }

            // The configurator row is chosen by a fixed ID written as a quoted literal, so only
            // that one row is ever edited.
            string strConfiguratorID = "'" + "201891c3-47b7-4b32-926f-68fa57e4834f" + "'";
            string strSql;
            strSql = "select ConfiguratorID, Preferences, GlobalChanges, PrefLastUpdated, GCLastUpdated, GlobalChangesSeries, GCSLastUpdated from Configurators where ConfiguratorID = " + strConfiguratorID;
            SqlDataAdapter cpdaConfigurator = new SqlDataAdapter(new SqlCommand(strSql, CPConn) { CommandType = CommandType.Text });
            // The command builder derives UPDATE commands from the select, which lets Update below
            // write the edited row back. This needs the selected columns to include the table's
            // key.
            SqlCommandBuilder cb = new SqlCommandBuilder(cpdaConfigurator);
            DataSet ds = new DataSet();
            cpdaConfigurator.Fill(ds, "Configurators");
            // Zero or several matching rows leave the database untouched and raise nothing.
            if (ds.Tables[0].Rows.Count != 1)
            {
                return;
            }
            DataRow row = ds.Tables[0].Rows[0];

            // isDelete true removes the old serial; false replaces it with the new one.
            // Replace swaps every occurrence, including ones inside longer text.
            row["Preferences"] = UpdateFieldXML(row["Preferences"].ToString(), sOldSerial, sNewSerial, isDelete);
            row["PrefLastUpdated"] = DateTime.Now;
            row["GlobalChanges"] = UpdateFieldXML(row["GlobalChanges"].ToString(), sOldSerial, sNewSerial, isDelete);
            row["GCLastUpdated"] = DateTime.Now;
            // Unlike the two fields above, the series XML is not edited by serial. It is rebuilt
            // from the groups currently linked in the second database, and on any problem the old
            // text comes back.
            row["GlobalChangesSeries"] = UpdateGlobalChangesSeriesXML(row["GlobalChangesSeries"].ToString(), PPlusConn);
            row["GCSLastUpdated"] = DateTime.Now;
            // All three XML fields and their timestamps are written back in one Update. An
            // exception from it reaches the caller.
            cpdaConfigurator.Update(ds, "Configurators");
        }

        /// <summary>
        /// Returns the series XML with its product-group block rebuilt. Everything before an
        /// existing ProductGroupWSIDS element is copied raw, or everything before the closing
        /// GlobalChangesSeries tag if there is no such element. A new block is written, then the
        /// closing tag is appended, so anything after the old block is dropped. A parse or build
        /// failure shows a message box and returns the input unchanged.
        /// </summary>
        public string UpdateGlobalChangesSeriesXML(string sXML, SqlConnection PPlusConn)
        {
            string retXML = sXML;
            System.Text.StringBuilder newXmlString = new System.Text.StringBuilder();
            // The writer buffers its output, and the StringBuilder holds it in full only once
            // Flush runs below.
            System.Xml.XmlWriter writer = System.Xml.XmlWriter.Create(newXmlString, CommonLibrary.XmlSettingHelper.GetSettings());

            XmlDocument doc = new XmlDocument();
            try
            {
                // The text is parsed first, both to check it is well-formed and to query WSIDs
                // from it. Its raw string is still used for the copied prefix.
                doc.LoadXml(sXML);
            }
            catch
            {
                MessageBox.Show(Strings.TheFormatOfTheXMLIsInvalidPleaseCorrectBeforeTryingToAddProductGroupInformation, Strings.ProductGroup, MessageBoxButtons.OK, MessageBoxIcon.Error);
                doc = null;
                return sXML;
            }
            try
            {
                XmlNode root = doc.DocumentElement;
                if (root != null)
                {
                    System.Xml.XmlNodeList wsids;
                    List<int> usedWSID = new List<int>();
                    //create new xml
                    //<WSIDS><WSID>1</WSID><WSID>2</WSID></WSIDS>
                    if (sXML.Contains("<ProductGroupWSIDS>"))
                    {
                        writer.WriteRaw(sXML.Substring(0, sXML.IndexOf("<ProductGroupWSIDS>")));
                    }
                    else
                    {
                        // IndexOf returns -1 when the closing tag is missing, for example when the
                        // root has another name. Substring then throws, and the catch below
                        // returns the input.
                        writer.WriteRaw(sXML.Substring(0, sXML.IndexOf("</GlobalChangesSeries>")));
                    }
                    // The path is relative to the root, so it finds WSID elements under every
                    // series. Example: series holding WSIDs 3, 5 and 3 produce entries for 3 and 5
                    // only, in first-seen order.
                    wsids = root.SelectNodes("SeriesList/Series/WSIDS/WSID");
                    // With no WSIDs, no ProductGroupWSIDS element is written, so any existing
                    // block is removed from the result.
                    if (wsids.Count > 0)
                    {
                        writer.WriteStartElement("ProductGroupWSIDS");
                        writer.WriteWhitespace("\n");
                        //<WSID> <ID>1</ID> <ProductGroupSerial>Include</ProductGroupSerial></WSID>
                        foreach (XmlNode wsid in wsids)
                        {
                            // Non-numeric WSID text makes Convert.ToInt32 throw, which ends in the
                            // catch below with the input returned.
                            int WSID = Convert.ToInt32(wsid.InnerText);
                            if (!usedWSID.Contains(WSID))
                            {
                                usedWSID.Add(WSID);
                                writer.WriteStartElement("WSID");
                                writer.WriteWhitespace("\n");
                                writer.WriteElementString("ID", WSID.ToString());
                                writer.WriteWhitespace("\n");
                                // A new helper is created for each distinct WSID, with today's
                                // date, and writes that series' groups into the open WSID element.
                                clsProductGroupsHelper pgHelper = new clsProductGroupsHelper(System.DateTime.Today);
                                // A failed lookup throws, and the catch below keeps the
                                // original XML.
                                pgHelper.WriteProductGroupXML(writer, GetProductGroupsForLinkedObject(PPlusConn, WSID, LinkedObjectsForProductGroups.Series, true));
                                writer.WriteEndElement();
                                writer.WriteWhitespace("\n");
                            }
                        }
                        writer.WriteEndElement();
                        writer.WriteWhitespace("\n");
                    }
                    // The closing tag is written raw because the root element was opened inside
                    // the raw prefix, not through the writer.
                    writer.WriteRaw("</GlobalChangesSeries>");
                    writer.WriteWhitespace("\n");
                    // Flush pushes the buffered output into the StringBuilder. Without it, the
                    // returned string could be missing its end.
                    writer.Flush();
                    retXML = newXmlString.ToString();
                }
            }
            catch
            {
                MessageBox.Show(Strings.InvalidWSIDPresentPleaseCorrectBeforeTryingToAddProductGroupInformation, Strings.ProductGroup, MessageBoxButtons.OK, MessageBoxIcon.Error);
                doc = null;
                return sXML;
            }
            return retXML;
        }

        /// <summary>
        /// Plain ordinal text replacement that does not look at the XML. Example: with old A12 and
        /// new B7, &lt;S&gt;A12&lt;/S&gt;&lt;S&gt;A123&lt;/S&gt; becomes
        /// &lt;S&gt;B7&lt;/S&gt;&lt;S&gt;B73&lt;/S&gt;, and with isDelete it becomes
        /// &lt;S&gt;&lt;/S&gt;&lt;S&gt;3&lt;/S&gt;. A null sOldSerial makes Replace throw.
        /// </summary>
        private string UpdateFieldXML(string sXML, string sOldSerial, string sNewSerial, bool isDelete)
        {
            string retXML = "";
            if (isDelete)
            {
                retXML = sXML.Replace(sOldSerial, "");
            }
            else
            {
                retXML = sXML.Replace(sOldSerial, sNewSerial);
            }
            return retXML;
        }


        /// <summary>
        /// Builds the query text, appending the clause for the [Deleted] column only where
        /// that column is known to exist; otherwise a dynamic query that checks for the column is built.
        /// </summary>
        /// <param name="mainQuery"></param>
        /// <param name="ifExistsClause"></param>
        /// <param name="endClause"></param>
        /// <param name="schemaNameToCheck"></param>
        /// <param name="tableNameToCheck"></param>
        /// <param name="columnNameToCheck"></param>
        /// <param name="key"></param>
        /// <param name="checkedForDeleted"></param>
        /// <returns></returns>
        private string GetDynamicSqlCommandText(string mainQuery, string ifExistsClause, string endClause, 
			                                    string schemaNameToCheck, string tableNameToCheck, string columnNameToCheck, 
			                                    string key, out bool checkedForDeleted)
        {
            string sqlCommandText = "";
            bool deletedColumnExists = false;
            // Allocating the dictionary here means the callers that store into it after a miss
            // find it already created.
            if (m_oDeletedColumnExists == null)
            {
                m_oDeletedColumnExists = new Dictionary<string, bool>();
            }
            // The cache key comes from the caller, so the same table checked under different keys
            // is checked and stored separately.
            if (m_oDeletedColumnExists.ContainsKey(key))
            {
                deletedColumnExists = m_oDeletedColumnExists[key];
                checkedForDeleted = true;
            }
            else
            {
                sqlCommandText = CommonLibrary.SQLHelper.BuildDynamicSQLQuery(
                    mainQuery, 
                    ifExistsClause, 
                    endClause,
                    schemaNameToCheck,
                    tableNameToCheck,
                    columnNameToCheck);
                // The returned flag is the only sign the caller gets that it must store the column
                // answer after running the query.
                checkedForDeleted = false;
            }

            // Example: with the key cached as false, the result is mainQuery plus endClause.
            // Cached as true, it is mainQuery, then ifExistsClause, then endClause. A key not yet
            // cached returns the shared builder's text without either clause added here.
            if (checkedForDeleted)
            {
                sqlCommandText = mainQuery;
                if (deletedColumnExists)
                {
                    sqlCommandText += ifExistsClause;
                }
                sqlCommandText += endClause;
            }
            return sqlCommandText;
        }

        #endregion
    }
}
