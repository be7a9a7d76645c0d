/*
 * Decides which locally held databases need table data refreshed from the update server, handles
 * email alerts and reads or writes version information kept in local databases. The main flow
 * reads a versioned manifest, writes an XML request listing each database and the current version
 * of each of its tables, and sends that request through m_oDataAccessModule. It then turns the
 * server's reply into DBStruct entries, and may first check them against cached update data. The
 * email helpers share the bErrorEmailSent flag, so only one message of either kind is sent per
 * instance. The remaining methods open connections through DBFactory to read zip file versions,
 * read schema version rows, add schema version rows and clear user update dates.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SQLite;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Xsl;

using Microsoft.Win32;

namespace ZALDETIA.AutoloaderLib
{
	public partial class AutoloaderLib
	{
		#region private bool CheckSQLToAccessUpdate(ref List<DBStruct> SqlToAccessDatabases, string remoteManifest)
		/// <summary>
		/// Returns true only when at least one database ends up in SqlToAccessDatabases. It returns
		/// false early when the manifest has no SqlToAccessTables entries, when the session is
		/// invalid, when the server reports anything other than Autoloader_Success_Updates_Avail,
		/// or when the reply has no children. SqlToAccessDatabases is replaced only after a usable
		/// reply arrives. DownloadsAvailable, ErrorMessages and FailedSections are only ever set or
		/// appended to, never cleared, so callers can collect results across several checks.
		/// </summary>
		private bool CheckSQLToAccessUpdate(ref List<DBStruct> SqlToAccessDatabases, string remoteManifest, ref bool DownloadsAvailable, ref string ErrorMessages, ref AutoloaderSectionsThatCanFail FailedSections, ref ZALDETIA.Autoloader.Shared.AutoloaderServerSideUpdateRecordList cacheValidationErrors)
		{
			// Maps each database name to exactly two entries, the encoded databaseinfo1 and
			// databaseinfo2 values from the manifest. The first element seen for a name wins. The
			// reply is matched against this map to fill in passwords, because the server reply
			// does not carry them back.
			Dictionary<string, List<string>> dbInfo = new Dictionary<string, List<string>>();

			// The module is created on first use because the server call below depends on it.
			if (m_oDataAccessModule == null)
				InitDataAccessModule();

			bool bInternalUser = false;
			string sTablesToGet = "";	

			StringBuilder sbSqlToAccess = new StringBuilder();
			XmlWriterSettings myXmlWriterSetts = new XmlWriterSettings();
			myXmlWriterSetts.Indent = true;
			myXmlWriterSetts.OmitXmlDeclaration = true;

			// The request is built in memory. Leaving out the XML declaration keeps it a bare
			// fragment that can be passed on as a string.
			XmlWriter myXmlWriter = XmlWriter.Create(sbSqlToAccess, myXmlWriterSetts);
			myXmlWriter.WriteStartElement("SqlToAccessTables");
			
			//Determine if this is an internal computer, and send that information
			bInternalUser = IsUserInternal(new Guid(UserID));
				
			myXmlWriter.WriteAttributeString("IsInternalUser", bInternalUser.ToString());
				
			myXmlWriter.WriteAttributeString("UserID", UserID);
				
			XmlDocument doc = new XmlDocument();

			// With no manifest, the request holds only the root element and its user attributes,
			// but it is still sent to the server.
			if(remoteManifest != null && remoteManifest.Length > 0)
			{
				doc.LoadXml(remoteManifest);
				XmlElement root = doc.DocumentElement;

				XmlNode versionedNode = root.SelectSingleNode("Versioned");

				if(versionedNode != null)
				{
					XmlNode sqlToAccessNode = versionedNode.SelectSingleNode("SqlToAccessTables");

					// A Versioned section without any SqlToAccessTables children means there is
					// nothing to sync, so the server is not asked at all.
					if(sqlToAccessNode == null || sqlToAccessNode.ChildNodes.Count == 0)
						return false;

					// These variables are declared outside the loop, so each database element
					// overwrites them. The filter lists are reset separately for each database
					// further down.
					int nVersion = -1;
					string sDBName = ""; 
					string sDBPath = ""; 
					string sDBVersion = "";
					string sTableVersion = "-1";
					List<Guid> allClients = null;
					List<Guid> allClientGroupings = null;

					foreach(XmlNode versionedSqlToAccessNode in sqlToAccessNode)
					{
						if(versionedSqlToAccessNode.NodeType == XmlNodeType.Element)
						{
							bool bSkipForInternal = false;
							bool bCreateDatabaseOnly = false;
							string sCencerpointMainDatabasePenetrableAccessDatabasePassword = string.Empty;
							string sCencerpointMainDatabasePenetrableAccessDatabasePasswordAccessKey = string.Empty;

							foreach(XmlAttribute versionedSqlToAccessAttribute in versionedSqlToAccessNode.Attributes)
							{
								if(versionedSqlToAccessAttribute.Name == "name")
									sDBName = versionedSqlToAccessAttribute.Value;
								else if(versionedSqlToAccessAttribute.Name == "path")
									sDBPath = versionedSqlToAccessAttribute.Value;
								else if(versionedSqlToAccessAttribute.Name == "version")
									sDBVersion = versionedSqlToAccessAttribute.Value;
								else if(versionedSqlToAccessAttribute.Name == "skipforinternalusers")
								{
									if( versionedSqlToAccessAttribute.Value.Equals( "true", System.StringComparison.InvariantCultureIgnoreCase) )
									{
										if (bInternalUser)
										{
											bSkipForInternal = true;
											// Once the database is known to be skipped, its
											// remaining attributes are not needed, so reading them
											// stops here.
											break;
										}
									}
								}
								else if(versionedSqlToAccessAttribute.Name == "createdatabaseonly")
								{
									if( versionedSqlToAccessAttribute.Value.Equals( "true", System.StringComparison.InvariantCultureIgnoreCase) )
									{
										bCreateDatabaseOnly = true;
									}
								}
								else if (versionedSqlToAccessAttribute.Name == "databaseinfo1")
								{
									sCencerpointMainDatabasePenetrableAccessDatabasePassword = versionedSqlToAccessAttribute.Value.ToString();
								}
								else if (versionedSqlToAccessAttribute.Name == "databaseinfo2")
								{
									sCencerpointMainDatabasePenetrableAccessDatabasePasswordAccessKey = versionedSqlToAccessAttribute.Value.ToString();
								}
							}

							if (!dbInfo.ContainsKey(sDBName))
							{
								dbInfo.Add(sDBName, new List<string>());
								dbInfo[sDBName].Add(sCencerpointMainDatabasePenetrableAccessDatabasePassword);
								dbInfo[sDBName].Add(sCencerpointMainDatabasePenetrableAccessDatabasePasswordAccessKey);
							}

							// A database marked createdatabaseonly is requested only while its
							// file is absent under RootDirectory. The skip flag is reused to leave
							// out one that already exists.
							if (bCreateDatabaseOnly && File.Exists(RootDirectory + sDBPath))
							{
								bSkipForInternal = true;
							}

							if (!bSkipForInternal)
							{
								//all Tables elements
								myXmlWriter.WriteStartElement("Database");

								myXmlWriter.WriteAttributeString("name", sDBName);
								myXmlWriter.WriteAttributeString("path", sDBPath);
								myXmlWriter.WriteAttributeString("version", sDBVersion);

								// The encoded values are passed back to the server unchanged, and
								// only when they are present.
								if (!string.IsNullOrEmpty(sCencerpointMainDatabasePenetrableAccessDatabasePassword))
								{
									myXmlWriter.WriteAttributeString("databaseinfo1", sCencerpointMainDatabasePenetrableAccessDatabasePassword);
								}
								if (!string.IsNullOrEmpty(sCencerpointMainDatabasePenetrableAccessDatabasePasswordAccessKey))
								{
									myXmlWriter.WriteAttributeString("databaseinfo2", sCencerpointMainDatabasePenetrableAccessDatabasePasswordAccessKey);
								}

								// The access key arrives Base64 encoded and is decoded and
								// decrypted before being used to open the local versions table. An
								// empty attribute gives an empty key.
								string sBraberenMainDatabasePenetrableAccessDatabasePasswordAccessKey_Converted = string.IsNullOrEmpty(sCencerpointMainDatabasePenetrableAccessDatabasePasswordAccessKey)?string.Empty:LocalDatabaseHelper.DecryptSQLToAccessPassword(Convert.FromBase64String(sCencerpointMainDatabasePenetrableAccessDatabasePasswordAccessKey));
								//Output all Tables
								DBVersions dbVersions = GetLocalDBVersionsTable(sDBName, sDBPath, sBraberenMainDatabasePenetrableAccessDatabasePasswordAccessKey_Converted);

								HashSet<string> tldList = new HashSet<string>();
								// The first pass writes every table-level data item as a numbered
								// attribute on the Database element. This has to happen before any
								// Table child element, because XmlWriter only accepts attributes
								// ahead of an element's content.
								int iTLD = 0;
								//First output the list of the table and subtable level data entries
								foreach(XmlNode possibleNode in versionedSqlToAccessNode)
								{
									if(possibleNode.NodeType == XmlNodeType.Element)
									{
										string sTableLLname = string.Empty;
										string sParents = string.Empty;
										string sVendors = string.Empty;
										string sVersionString = string.Empty;
										foreach (XmlAttribute versionedSqlToAccessAttribute in possibleNode.Attributes)
										{
											string itemName = versionedSqlToAccessAttribute.Name;
											string itemValue = versionedSqlToAccessAttribute.Value;
											if (itemName == "name")
												sTableLLname = itemValue.ToUpper();
											else if (itemName == "version")
												sVersionString = itemValue;
											else if (itemName == "subtabledata" && itemValue == "UserOrVendorClient")
												sVendors = "True";
											else if (itemName == "vendors")
												sVendors = itemValue;
											else if (itemName == "parents")
												sParents = itemValue;
										}
										//if this table is flagged for vendors
										if (string.Equals(sVendors, "True", StringComparison.OrdinalIgnoreCase))
										{
											// The numbering continues across all tables of the
											// database. For example, a table named clients with
											// vendors True and version 5 gives tld1 set to
											// CLIENTS, the separator and vendors. It then gives
											// tld2 set to CLIENTS, the separator, version, the
											// separator again and 5.
											iTLD++;
											string newItem = sTableLLname + SQL_TO_ACCESS_TABLE_LEVEL_DATA_SEPARATOR + "vendors";
											myXmlWriter.WriteAttributeString("tld" + iTLD.ToString(), newItem);
											tldList.Add(newItem);
										}
										if (string.Equals(sParents, "True", StringComparison.OrdinalIgnoreCase))
										{
											iTLD++;
											string newItem = sTableLLname + SQL_TO_ACCESS_TABLE_LEVEL_DATA_SEPARATOR + "parents";
											myXmlWriter.WriteAttributeString("tld" + iTLD.ToString(), newItem);
											tldList.Add(newItem);
										}
										iTLD++;
										string versionedItem = sTableLLname + SQL_TO_ACCESS_TABLE_LEVEL_DATA_SEPARATOR + "version" + SQL_TO_ACCESS_TABLE_LEVEL_DATA_SEPARATOR + sVersionString;
										myXmlWriter.WriteAttributeString("tld" + iTLD.ToString(), versionedItem);
										tldList.Add(versionedItem);
									}
								}
								// The client and client-grouping lists are read from the local
								// database at most once per database and shared by every filtered
								// table in it.
								allClients = null;
								allClientGroupings = null;
								foreach(XmlNode possibleNode in versionedSqlToAccessNode)
								{
									if(possibleNode.NodeType == XmlNodeType.Element)
									{
										string sTableName = string.Empty;
										SQLToAccessFilterType sTableFilterType = SQLToAccessFilterType.None;
										string sTableSubTableData = string.Empty;
										string sTableVendors = string.Empty;

										foreach(XmlAttribute possibleNodeAttribute in possibleNode.Attributes)
										{
											if (possibleNodeAttribute.Name == "name")
												sTableName = possibleNodeAttribute.Value;
											else if (possibleNodeAttribute.Name == "version")
												sTableVersion = possibleNodeAttribute.Value;
											else if (possibleNodeAttribute.Name == "subtabledata")
											{
												switch (possibleNodeAttribute.Value)
												{
														// Values other than these three leave the filter
														// type at None. The table is then requested once,
														// without a GUID.
														case "UserClients":
														sTableSubTableData = possibleNodeAttribute.Value;
														sTableFilterType = SQLToAccessFilterType.Client;
														break;
														case "ClientGroupings":
														sTableSubTableData = possibleNodeAttribute.Value;
														sTableFilterType = SQLToAccessFilterType.ClientGrouping;
														break;
														case "UserOrVendorClient":
														// UserOrVendorClient is treated as a client filter
														// that also includes vendors. It is written back
														// under its original name further down.
														sTableSubTableData = "UserClients";
														sTableFilterType = SQLToAccessFilterType.Client;
														sTableVendors = "True";
														break;
												}
											}
											else if (possibleNodeAttribute.Name == "vendors")
												sTableVendors = possibleNodeAttribute.Value;
										}
										if (sTableFilterType != SQLToAccessFilterType.None)
										{
											List<Guid> tableFilterList = null;
											if (sTableFilterType == SQLToAccessFilterType.Client)
											{
												if (allClients == null)
													allClients = dbVersions.GetAllFiltersInTable(SQLToAccessFilterType.Client);
												tableFilterList = allClients;
											}
											else if (sTableFilterType == SQLToAccessFilterType.ClientGrouping)
											{
												if (allClientGroupings == null)
													allClientGroupings = dbVersions.GetAllFiltersInTable(SQLToAccessFilterType.ClientGrouping);
												tableFilterList = allClientGroupings;
											}
											// A filtered table produces one Table element for each
											// client or grouping GUID in the local database. If
											// that list is empty, the table is not requested at
											// all.
											foreach (Guid clientID in tableFilterList)
											{
												myXmlWriter.WriteStartElement("Table");
												myXmlWriter.WriteAttributeString("name", sTableName);
												myXmlWriter.WriteAttributeString("version", sTableVersion);
												myXmlWriter.WriteAttributeString("GUIDRecord", clientID.ToString());
												string sTableSubTableDataEntry = null;
												if (sTableSubTableData == "UserClients" && string.Equals(sTableVendors, "True", StringComparison.OrdinalIgnoreCase))
												{
													sTableSubTableDataEntry = "UserOrVendorClient";
												}
												else
												{
													sTableSubTableDataEntry = sTableSubTableData;
												}
												myXmlWriter.WriteAttributeString("subtabledata", sTableSubTableDataEntry);
												// The local version is looked up per GUID under the
												// table name with _Version appended. The value
												// returned is sent as CurrentVersion, so the server
												// can compare it with the manifest version.
												nVersion = dbVersions.GetTableVersion(clientID, sTableName + "_Version");
												myXmlWriter.WriteAttributeString("CurrentVersion", nVersion.ToString());
												myXmlWriter.WriteEndElement();
											}												
										}
										else
										{
											myXmlWriter.WriteStartElement("Table");
											myXmlWriter.WriteAttributeString("name", sTableName);
											myXmlWriter.WriteAttributeString("version", sTableVersion);
											// An unfiltered table is requested once, and its
											// version is looked up under Guid.Empty.
											nVersion = dbVersions.GetTableVersion(Guid.Empty, sTableName + "_Version");
											myXmlWriter.WriteAttributeString("CurrentVersion", nVersion.ToString());
											myXmlWriter.WriteEndElement();
										}
									}
								}
								myXmlWriter.WriteEndElement();
							}
						}
					}
				}
			}
			// This closes the root element. The writer must be flushed and closed before the
			// StringBuilder holds the complete request.
			myXmlWriter.WriteEndElement();
			myXmlWriter.Flush();
			myXmlWriter.Close();

			sTablesToGet = sbSqlToAccess.ToString();

			// The session is checked only after the request is built, just before the server call
			// that needs SessionID.
			if( !IsSessionIdValid() ) 
				return false;

			// This default is sent by reference and replaced by the server's reply. It is only
			// parsed when updates are reported available.
			string sTablesStruct = "<SqlToAccessTables></SqlToAccessTables>";
			
			ZALDETIA.Autoloader.AutoloaderReturnCode arc = 
				m_oDataAccessModule.CheckSqlToAccessUpdate(ref sTablesStruct, 
				sTablesToGet, bInternalUser,
				UpdateServer, SessionID, (m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache));

			XmlNode tablesStructRootNode = null;

			if (arc == ZALDETIA.Autoloader.AutoloaderReturnCode.Autoloader_Success_Updates_Avail)
			{
				XmlDocument docTables = new XmlDocument();
				docTables.LoadXml(sTablesStruct);
				tablesStructRootNode = docTables.DocumentElement;
			}

			if (tablesStructRootNode == null || tablesStructRootNode.ChildNodes.Count == 0)
				return false;

			SqlToAccessDatabases = new List<DBStruct>();

			foreach (XmlNode updatableSqlToAccessNode in tablesStructRootNode)
			{
				if (updatableSqlToAccessNode.NodeType == XmlNodeType.Element)
				{
					DBStruct newDB = new DBStruct();
					newDB.alTables = new ArrayList();
					newDB.AllTableLevelData = new Dictionary<string, TableLevelData>();
					foreach (XmlAttribute updatableSqlToAccessAttribute in updatableSqlToAccessNode.Attributes)
					{
						if (updatableSqlToAccessAttribute.Name == "name")
							newDB.DBName = updatableSqlToAccessAttribute.Value;
						else if (updatableSqlToAccessAttribute.Name == "path")
							newDB.DBPath = updatableSqlToAccessAttribute.Value;
						else if (updatableSqlToAccessAttribute.Name == "version")
							newDB.DBVersion = updatableSqlToAccessAttribute.Value;
						else if (updatableSqlToAccessAttribute.Name == "DLNewDB")
							newDB.DownloadNewDB = updatableSqlToAccessAttribute.Value == "1";
						else if (updatableSqlToAccessAttribute.Name.StartsWith("tld"))
						{
							string tldString = updatableSqlToAccessAttribute.Value;
							// A reply tld value must contain at least one separator, or reading
							// tldItems[1] throws. Version items are split too but match no case,
							// so they set no flags.
							string[] tldItems = tldString.Split(new string[] { SQL_TO_ACCESS_TABLE_LEVEL_DATA_SEPARATOR }, StringSplitOptions.None);
							string  tableName = tldItems[0].ToUpper();
							TableLevelData oTLD;
							if (!newDB.AllTableLevelData.TryGetValue(tableName, out oTLD))
							{
								oTLD = new TableLevelData();
								newDB.AllTableLevelData[tableName] = oTLD;
							}
							switch(tldItems[1])
							{
								case "parents":
									oTLD.IncludeParentClients = true;
									break;
								case "vendors":
									oTLD.IncludeVendorClients = true;
									break;
							}
						}
					}
					// Both lookups decode from Base64 and decrypt, and an empty manifest value
					// gives an empty string. A Base64 value that is not valid throws
					// FormatException from Convert.FromBase64String.
					if (dbInfo.ContainsKey(newDB.DBName))
					{
						if (dbInfo[newDB.DBName].Count >= 1)
						{
							string passwordFromSubItem = dbInfo[newDB.DBName][0];
							newDB.Password = string.IsNullOrEmpty(passwordFromSubItem) ? string.Empty : LocalDatabaseHelper.DecryptSQLToAccessPassword(Convert.FromBase64String(passwordFromSubItem));
						}
						if (dbInfo[newDB.DBName].Count >= 2)
						{
							string passwordAccessKeyFromSubItem = dbInfo[newDB.DBName][1];
							newDB.PasswordAccessKey = string.IsNullOrEmpty(passwordAccessKeyFromSubItem) ? string.Empty : LocalDatabaseHelper.DecryptSQLToAccessPassword(Convert.FromBase64String(passwordAccessKeyFromSubItem));
						}
					}
					
					foreach (XmlNode updatedSqlToAccessNode in updatableSqlToAccessNode)
					{
						if (updatedSqlToAccessNode.NodeType == XmlNodeType.Element)
						{
							DBTable newDBTable = new DBTable();
							string updatedSqlToAccessType = string.Empty;
							foreach (XmlAttribute updatedSqlToAccessAttribute in updatedSqlToAccessNode.Attributes)
							{
								if (updatedSqlToAccessAttribute.Name == "name")
									newDBTable.TableName = updatedSqlToAccessAttribute.Value;
								else if (updatedSqlToAccessAttribute.Name == "version")
									newDBTable.NewVersion = int.Parse(updatedSqlToAccessAttribute.Value);
								else if (updatedSqlToAccessAttribute.Name == "GUIDRecord")
									newDBTable.GUID = new Guid(updatedSqlToAccessAttribute.Value);
								else if (updatedSqlToAccessAttribute.Name == "CurrentVersion")
									newDBTable.CurrentVersion = updatedSqlToAccessAttribute.Value;
								else if (updatedSqlToAccessAttribute.Name == "subtabledata")
								{
									updatedSqlToAccessType = updatedSqlToAccessAttribute.Value;
								}
							}
							if (!string.IsNullOrEmpty(updatedSqlToAccessType))
							{
								// A reply entry of UserOrVendorClient is stored as UserClients,
								// with IncludeVendorClients set on the table's level data. This
								// keeps it the same as tables flagged through tld attributes.
								if (updatedSqlToAccessType == "UserOrVendorClient")
								{
									updatedSqlToAccessType = "UserClients";
									TableLevelData oTLD;
									string tableName = newDBTable.TableName.ToUpper();
									if (!newDB.AllTableLevelData.TryGetValue(tableName, out oTLD))
									{
										oTLD = new TableLevelData();
										newDB.AllTableLevelData[tableName] = oTLD;
									}
									oTLD.IncludeVendorClients = true;
								}
								newDBTable.SubTableData = updatedSqlToAccessType;
							}
							newDB.alTables.Add(newDBTable);
						}
					}

					// Cache-only, non-internal users may only take data that the cache can already
					// supply. For them a failed validation is reported as an error instead of
					// queued as a download.
					bool onlyDoPopulateInValidation = ((m_oCacheRole == CacheRoles.UpdateFromCacheOnly && !bInternalUser));

					bool addDBToArray = false;
					// Validation runs unless SkipManifestCacheCheck is set. It runs for the
					// service, for databases meant for cache population in the full-cache role,
					// for cache-only users, or while no downloads have been found yet. Because
					// DownloadsAvailable is set to true below, databases later in the reply may
					// skip validation and be added directly.
					if (!SkipManifestCacheCheck && (RunningFromService || (m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache && newDB.ForCachePopulation) || onlyDoPopulateInValidation || !DownloadsAvailable))
					{
						bool bCacheUpdateForDBNeeded = false;
						// A brand new or missing database is checked as a whole against the cache.
						// An existing one is checked one incremental update at a time.
						if (newDB.DownloadNewDB || (!newDB.ForCachePopulation && !File.Exists(RootDirectory + newDB.DBPath)))
						{
							bCacheUpdateForDBNeeded = !CheckCacheForSqlToAccessData(newDB, bInternalUser, ref cacheValidationErrors);
						}
						else
						{
							foreach (DBTable oTable in newDB.alTables)
							{
								SqlToAccessIncrementalUpdateList individualUpdates = new SqlToAccessIncrementalUpdateList();
								// Updates are listed from the table's CurrentVersion up to its
								// NewVersion. If they cannot be listed, the database is treated as
								// needing a cache update.
								bool bRetrievedUpdates = GetListOfXMLRowUpdates(ref individualUpdates, newDB.DBName, oTable.TableName, bInternalUser, oTable.GUID, Convert.ToInt32(oTable.CurrentVersion), Convert.ToInt32(oTable.NewVersion));
								if (bRetrievedUpdates)
								{
									foreach (SqlToAccessIncrementalUpdate individualUpdate in individualUpdates)
									{
										List<string> errorInfos = new List<string>();
										// The first incremental update that the cache cannot
										// supply stops checking this table. The check after the
										// inner loop then stops checking the other tables too.
										if (CheckCacheForSqlToAccessIncrementalUpdate(newDB, oTable, bInternalUser, individualUpdate, ref errorInfos) == false)
										{
											bCacheUpdateForDBNeeded = true;
											break;
										}
										// Errors that do not fail the check are still recorded,
										// under the CacheValidation update record.
										if (cacheValidationErrors != null && errorInfos.Count > 0)
										{
											foreach (string errorInfo in errorInfos)
											{
												ZALDETIA.Autoloader.Shared.AutoloaderServerSideUpdateRecord validationRecord = cacheValidationErrors.GetUpdateRecord(Convert.ToInt32(UpdateTypes.CacheValidation));
												cacheValidationErrors.RecordUpdateError(validationRecord, errorInfo);
											}
										}
									}
								}
								else
								{
									bCacheUpdateForDBNeeded = true;
								}
								if (bCacheUpdateForDBNeeded)
									break;
							}
						}
						if (!bCacheUpdateForDBNeeded)
						{
							// When run from the service or populating the cache, a database that
							// passes is only validated, not returned for download.
							if (!(RunningFromService || (m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache && newDB.ForCachePopulation)))
							{
								addDBToArray = true;
							}
						}
						else if (onlyDoPopulateInValidation)
						{
							// Each failure adds a line made of the numeric SQLToAccessDatabases
							// section value, a colon and the database name.
							ErrorMessages += ((int)AutoloaderLib.AutoloaderSectionsThatCanFail.SQLToAccessDatabases).ToString() + ":" + newDB.DBName + "\n";
							FailedSections |= AutoloaderSectionsThatCanFail.SQLToAccessDatabases;				
						}
						else
						{
							// Every other failure still queues the database. Setting
							// DownloadsAvailable tells the caller and the later iterations that
							// there is work to do.
							addDBToArray = true;
							DownloadsAvailable = true;
						}
					}
					else
						addDBToArray = true;

					if (addDBToArray)
						SqlToAccessDatabases.Add(newDB);
				}
			}

			// SqlToAccessDatabases has already been replaced with a new list when this point is
			// reached, so the null branch only matters if that changes.
			if (SqlToAccessDatabases != null)
				return SqlToAccessDatabases.Count > 0;
			else
				return false;
		}
		#endregion

		#region public bool SendFailureEmailIfRequired(string Message)
		/// <summary>
		/// Returns true without sending when the server, recipient or sender is empty, or when an
		/// alert has already gone out. It returns false only when building or sending the mail
		/// throws, and then the error is logged.
		/// </summary>
		public bool SendFailureEmailIfRequired(string Message)
		{
			bool success = false;
			if (EmailServer == "" || EmailTo == "" || EmailFrom == "" || bErrorEmailSent)
				return true;

			// The flag is set before the attempt, so a failed send is not retried on the next
			// call. SendMailForThrottling checks the same flag, so it is blocked as well.
			bErrorEmailSent = true;
			try
			{

				System.Net.Mail.MailMessage objMail = new System.Net.Mail.MailMessage();
				objMail.From = new System.Net.Mail.MailAddress(EmailFrom );  
				SetToAddresses(EmailTo, objMail);
				objMail.IsBodyHtml = false;
				objMail.Priority = System.Net.Mail.MailPriority.High;
				// The body names the assembly location and the machine, so the recipient can tell
				// which installation failed.
				objMail.Body = "Autoloader failed to update the terminal server located at " + typeof(AutoloaderLib).Assembly.Location + " on " + Environment.MachineName + " with the follow message: \n\n" + Message;
				objMail.Subject = "Autoloader Failure: " + DateTime.Now.ToString( System.Threading.Thread.CurrentThread.CurrentCulture );

				// Both objects are disposed even if Send throws, and any exception then reaches
				// the catch below.
				using (objMail)
				using (System.Net.Mail.SmtpClient mailClient = new System.Net.Mail.SmtpClient(EmailServer))
					mailClient.Send(objMail);

				success = true;
			}
			catch (Exception e)
			{
				//log to log file
				oLogUtil.PostMessage("Failed attempt to email autoloader error: " + e.Message + " The message being sent was " + Message, "AutoloaderLib.SendFailureEmail");

				success = false;
			}
			return success;
		}
		#endregion

		#region public bool SendMailForThrottling(string sTo, string sMessage)
		/// <summary>
		/// Works like SendFailureEmailIfRequired, but takes its recipients from sTo instead of
		/// EmailTo. It also does not skip when EmailTo is empty.
		/// </summary>
		public bool SendMailForThrottling(string sTo, string sMessage)
		{
			// The configuration is parsed before any email setting is read below.
			ParseTerminalServicePathsConfig();
			bool success = false;
            // An empty sTo is not rejected here, and GetAddresses then yields no recipients.
            if (EmailServer == "" || EmailFrom == "" || bErrorEmailSent)
				return true;

			bErrorEmailSent = true;
			try
			{
                System.Net.Mail.MailMessage objMail = new System.Net.Mail.MailMessage();
                objMail.From = new System.Net.Mail.MailAddress(EmailFrom);
                SetToAddresses(sTo, objMail);
                objMail.IsBodyHtml = false;
                objMail.Priority = System.Net.Mail.MailPriority.High;
				objMail.Body = sMessage;
				objMail.Subject = " Maximum Throttling Count Exceeded : "  + DateTime.Now.ToString(System.Threading.Thread.CurrentThread.CurrentCulture);

                using (objMail)
                using (System.Net.Mail.SmtpClient mailClient = new System.Net.Mail.SmtpClient(EmailServer))
                    mailClient.Send(objMail);

                success = true;
			}
			catch (Exception e)
			{
				//log to log file
				oLogUtil.PostMessage("Failed attempt to email autoloader error: " + e.Message + " The message being sent was " + sMessage, "AutoloaderLib.SendFailureEmail");

				success = false;
			}
			return success;
		}
		#endregion

		/// <summary>
		/// Adds each address parsed from a semicolon-separated list to the message's To collection.
		/// </summary>
		private static void SetToAddresses(string to, System.Net.Mail.MailMessage message)
		{
			List<string> toAddresses = GetAddresses(to);

			foreach (string address in toAddresses)
			{
				message.To.Add(address);
			}
		}

		/// <summary>
		/// Splits on semicolons, trims each part and drops the empty ones. For example, a value
		/// with one address, a blank entry and a second address gives two addresses. A null list
		/// throws when Split is called on it.
		/// </summary>
		private static List<string> GetAddresses(string list) 
		{
			List<string> results = new List<string>();

			string s = "";
			string[] emails = list.Split(';');
			foreach (string item in emails)
			{
				s = item.Trim();
				if (s.Length > 0)
				{
					results.Add(s);
				}
			}
			return results;
		}

		#region CheckIfManifestFilesWereZipped(sRemoteManifest, ref bZipped)
		/// <summary>
		/// The return value says whether the manifest's root has a zipped attribute. bZipped is
		/// only assigned when that attribute exists, and unparsable text sets it to false because
		/// TryParse always assigns its out value. Manifest XML that is not well formed throws from
		/// LoadXml.
		/// </summary>
		private bool CheckIfManifestFilesWereZipped(string sRemoteManifest, ref bool bZipped)
		{
			bool bFoundZipAttribute = false;
			if(sRemoteManifest != null && sRemoteManifest.Length > 0)
			{
				XmlDocument doc = new XmlDocument();
				doc.LoadXml(sRemoteManifest);
				if (doc.DocumentElement != null && doc.DocumentElement.Attributes != null)
				{
					XmlNode zippedAttribute = doc.DocumentElement.Attributes.GetNamedItem("zipped");
					if (zippedAttribute != null)
					{
						bool.TryParse(zippedAttribute.Value, out bZipped);
						bFoundZipAttribute = true;
					}
				}
			}
			return bFoundZipAttribute;
		}
		#endregion

		/// <summary>
		/// Adds one DatabaseVersion row whose CurrentVersion is one more than the set's highest
		/// current version. For example, highest 41 in set 2 inserts 42 and 2. The provider type
		/// and password are both worked out from the database location.
		/// </summary>
		public void AddBraberenDatabaseVersionEntry(string databaseLocation, VersionsSet version)
		{
			DataProviderType eType = DBFactory.GetDataProviderType(databaseLocation);

			using (DbConnection oleConnection = DBFactory.GetConnection(eType, DBFactory.GetConnectionString(eType, databaseLocation, DBFactory.GetPassword(eType, databaseLocation))))
			{
				oleConnection.Open();
				DbCommand oleCommand = DBFactory.GetCommand(eType,
					"insert into DatabaseVersion (CurrentVersion, SetNumber) Values (" + Convert.ToInt32(version.HighestCurrentVersion + 1).ToString() + ", " + version.SetNumber.ToString() + ")", oleConnection);
				oleCommand.ExecuteNonQuery();
				oleConnection.Close();
			}
		}

		/// <summary>
		/// Sets UserLastUpdated to null on every users row. The caller owns the connection and must
		/// have opened it.
		/// </summary>
		private void UpdateLastUpdateDateForUsers(DbConnection oleConnection)
		{
			DbCommand oleCommand = DBFactory.GetCommand(m_eDataProviderType,
				"UPDATE users SET UserLastUpdated = null", oleConnection);
			oleCommand.CommandType = CommandType.Text;
			oleCommand.ExecuteNonQuery();
		}

		public void UpdateLastUpdateDateForUsers()
		{
			// Nothing is done when running as a service. Any failure is logged and not rethrown.
			if (!RunningFromService)
			{
				try
				{
					using (DbConnection oleConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String))
					{
						oleConnection.Open();
						UpdateLastUpdateDateForUsers(oleConnection);
					}
				}
				catch(Exception exc)
				{
					oLogUtil.PostMessage("Failed to update last update date of users: " + exc.Message, "AutoloaderLib.UpdateLastUpdateDateForUsers");
				}
			}
		}

		/// <summary>
		/// Returns the stored version for a zip file name. It returns 0 when there is no row and -1
		/// when reading fails. A null name is sent as an empty string, which still counts as no
		/// match.
		/// </summary>
		public int GetZipFileVersion(string FileName)
		{
			int retVersion = 0;
			DbCommand oCommand = null;
			DbDataReader oReader = null;
			DbConnection oleConnection = null;
			try
			{
				oleConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
				oleConnection.Open();

				string sQuery = "select Version from zipversions where filename = @FileName";
				oCommand = DBFactory.GetCommand(m_eDataProviderType, sQuery, oleConnection);
				oCommand.CommandType = CommandType.Text;
				DbParameter oFileNameParameter = oCommand.CreateParameter();
				oFileNameParameter.ParameterName = "@FileName";
				oFileNameParameter.Value = FileName ?? string.Empty;
				oCommand.Parameters.Add(oFileNameParameter);

				// Only the first matching row is used. If the name appears more than once, the
				// version returned depends on the order the database returns the rows in.
				oReader = oCommand.ExecuteReader();
				if(oReader.Read())
				{
					retVersion = oReader.GetInt32(0);
				}

				oReader.Close();									

			}
			catch(Exception exc)
			{
				retVersion = -1;
				oLogUtil.PostMessage("Failed to read ZipVersions table for " + FileName + ": " + exc.Message, "AutoloaderLib.GetZipFileVersion");
			}
			finally
			{
				// When the connection cannot be created it is still null here, so there is nothing
				// to close.
				if (oleConnection != null)
					oleConnection.Close();
			}
	
			return retVersion;
		}

		#region GetBraberenDatabaseSchemaUpdateInformation
		/// <summary>
		/// Reads the highest versions from the schema updater XML, then fills in the local current
		/// versions from the database at BraberenDBLocation. The out flag only reports whether the
		/// XML was read.
		/// </summary>
		public static VersionsSetList GetBraberenDatabaseSchemaUpdateInformation(out bool SuccessfullyReadDBSchemaUpdaterXML, string BraberenDBLocation, string DBSchemaUpdaterXMLFilePath, LogUtility oLogUtil)
		{
			VersionsSetList latestVersionSets = ReadHighestVersionFromDBSchemaUpdaterXML(out SuccessfullyReadDBSchemaUpdaterXML, DBSchemaUpdaterXMLFilePath);

			return GetLocalBraberenDatabaseSchemaVersions(latestVersionSets, BraberenDBLocation, oLogUtil);			
		}

		/// <summary>
		/// Instance convenience overload that logs through this object's oLogUtil.
		/// </summary>
		public VersionsSetList GetLocalBraberenDatabaseSchemaVersions(VersionsSetList latestVersionSets, string databaseLocation)
		{
			return GetLocalBraberenDatabaseSchemaVersions(latestVersionSets, databaseLocation, oLogUtil);
		}

		private static VersionsSetList GetLocalBraberenDatabaseSchemaVersions(VersionsSetList latestVersionSets, string databaseLocation, LogUtility oLogUtil)
		{
			// The local versions are written onto the result of Clone instead of being set on
			// latestVersionSets directly.
			VersionsSetList currentVersionSetList = (VersionsSetList)latestVersionSets.Clone();

			DbCommand oCommand = null;
			DbDataReader oReader = null;
			DbConnection oleConnection = null;

			try
			{
				DataProviderType dataProviderType = DBFactory.GetDataProviderType(databaseLocation);

				oleConnection = DBFactory.GetConnection(dataProviderType, DBFactory.GetConnectionString(dataProviderType, databaseLocation, DBFactory.GetPassword(dataProviderType, databaseLocation)));

				oleConnection.Open();

				string sQuery = "select * from DatabaseVersion";
				oCommand = DBFactory.GetCommand(dataProviderType, sQuery, oleConnection);
				oCommand.CommandType = CommandType.Text;

				oReader = oCommand.ExecuteReader();

				while(oReader.Read())
				{
					// Each row raises its set's LocalCurrentVersion to the highest CurrentVersion
					// seen. -1 marks a set that has no row yet. For example, rows 5 and 7 for set
					// 1 leave set 1 at 7, and rows for sets that are not listed are ignored.
					int currentVersion = Convert.ToInt32(oReader["CurrentVersion"]);
					int setNumber = 0;
					try
					{
						// If the SetNumber column cannot be read, setNumber stays 0 and the row
						// counts toward set 0.
						setNumber = Convert.ToInt32(oReader["SetNumber"]);
					}
					catch{}	//This can be throw if user table has not been updated
					VersionsSet setWithCurrentVersionMatch = currentVersionSetList.GetVersionsSetBySetNumber(setNumber);

					if (setWithCurrentVersionMatch != null)
					{
						if (setWithCurrentVersionMatch.LocalCurrentVersion == -1 || currentVersion > setWithCurrentVersionMatch.LocalCurrentVersion)
							setWithCurrentVersionMatch.LocalCurrentVersion = currentVersion;
					}
				}
			}
			catch(Exception exc)
			{
				// Errors are only logged, and the sets read before the failure are still returned.
				// oLogUtil may be null for static callers.
				if (oLogUtil != null)
					oLogUtil.PostMessage("Failed to read DatabaseVersion table from " + (oleConnection != null ? oleConnection.DataSource : databaseLocation) + ": " + exc.Message, "AutoloaderLib.GetLocalBraberenDatabaseSchemaVersions");
			}
			finally
			{
				if (oleConnection != null)
					oleConnection.Close();
			}
			return currentVersionSetList;
		}

		/// <summary>
		/// Calls the full CreateNonBraberenDB overload and drops its password, exception and
		/// success outputs. Callers get feedback only through the records list passed in.
		/// </summary>
		public static void CreateNonBraberenDB(string sDatabaseLocation, VersionsSetList versionSets, 
			AutoloaderLib oAutoloaderLib, 
			ZALDETIA.Autoloader.Shared.AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords)
		{
			string passwordFromBraberenMainDatabasePenetrableAccessDatabase = string.Empty;
			Exception exceptionEncountered = new Exception();
			bool didCompleteSuccessfullyWithNoException = false;
			CreateNonBraberenDB(sDatabaseLocation, oAutoloaderLib, versionSets, 
				ref obtainBraberenPasswordRecords, ref passwordFromBraberenMainDatabasePenetrableAccessDatabase,
				ref exceptionEncountered, ref didCompleteSuccessfullyWithNoException);
		}
		#endregion
	}
}
