/*
 * Loads product groups from a database into a lookup of group lists, writes and reads them as XML,
 * and decides whether an object linked to groups is shown or filtered. GetAllProductGroups reads
 * the group rows and then attaches business segments, the given client's membership and object
 * links, returning a Hashtable whose values are lists of groups. GetObjectFilterType looks a key
 * up in that table and combines AmIVisible with GetReturnCodeFromProductGroupList, judging quote
 * availability against the CompareDate fixed at construction. A per-instance dictionary remembers,
 * for each remote database name, whether ProductGroups has a Deleted column, so that check runs
 * once per database per helper. WriteProductGroupXML and ReadProductGroupXML share element names
 * and the invariant yyyy-MM-dd date format, so a written list can be read back.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using TormeVex.Quotation;
using ZALDETIA.LocalDataAccess;
using System.Xml;
using WeltaRia;


namespace TormeVex.ProductGroups
{
	/// <summary>
	/// This class was created to eliminate duplicate code FROM Quote and ProductGroupMaintenance and 
	/// to make things easier/cleaner in future development.
	/// </summary>
	/// <remarks></remarks>
	public class clsProductGroupsHelper
	{

		#region " Private Vars and Constructors "
		//BT-130 Added Dictionary to remember DB Connection strings and whether or not the Deleted column exists.
		private Dictionary<string, bool> m_oDeletedColumnExists;
		/// <summary>
		/// Date with the time part removed; every quote-availability check in GetObjectFilterType
		/// and GetReturnCodeFromProductGroupList compares against it.
		/// </summary>
		private DateTime m_dtCompareDate;

		/// <summary>
		/// Default constructor we use today's date for the CompareDate.
		/// </summary>
		public clsProductGroupsHelper(DateTime CompareDate)
		{
			// DateTime.MinValue counts as "no date given" and becomes today; any other value keeps
			// only its date, so a value at 15:30 becomes midnight of that same day.
			m_dtCompareDate = CompareDate == DateTime.MinValue ? DateTime.Today : CompareDate.Date;
		}
		#endregion

		#region " Public Properties "
		/// <summary>
		/// Get the date that we're comparing against a PG Start/Stop date to see if it's available.
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public System.DateTime CompareDate
		{
			get { return m_dtCompareDate; }
		}
		#endregion

		#region " Public Functions "

		/// <summary>
		/// This function returns a String that can be used to show what this PG contains for tracking purposes.
		/// </summary>
		/// <param name="oPG"></param>
		/// <returns></returns>
		public string SerializeProductGroup(clsProductGroup oPG)
		{
			// Builds one tag per line using the same element names as WriteProductGroupXML; dates
			// are formatted with the current culture because no format provider is passed, and a
			// null oPG or ClientList throws NullReferenceException.
			System.Text.StringBuilder oOutput = new System.Text.StringBuilder();

			oOutput.Append("<ProductGroup>");
			oOutput.Append("\n");

			oOutput.Append("<ID>" + oPG.ID + "</ID>");
			oOutput.Append("\n");

			oOutput.Append("<Name>" + oPG.Name + "</Name>");
			oOutput.Append("\n");

			oOutput.Append("<StartQuoteDate>" + oPG.StartQuoteDate.ToString("yyyy-MM-dd") + "</StartQuoteDate>");
			oOutput.Append("\n");

			oOutput.Append("<StartOrderDate>" + oPG.StartOrderDate.ToString("yyyy-MM-dd") + "</StartOrderDate>");
			oOutput.Append("\n");

			oOutput.Append("<StartShipDate>" + oPG.StartShipDate.ToString("yyyy-MM-dd") + "</StartShipDate>");
			oOutput.Append("\n");

			oOutput.Append("<StopQuoteDate>" + oPG.StopQuoteDate.ToString("yyyy-MM-dd") + "</StopQuoteDate>");
			oOutput.Append("\n");

			oOutput.Append("<StopOrderDate>" + oPG.StopOrderDate.ToString("yyyy-MM-dd") + "</StopOrderDate>");
			oOutput.Append("\n");

			oOutput.Append("<StopShipDate>" + oPG.StopShipDate.ToString("yyyy-MM-dd") + "</StopShipDate>");
			oOutput.Append("\n");

			// bool.ToString gives "True" or "False", which bool.TryParse in ReadProductGroupXML
			// accepts.
			oOutput.Append("<IsInclude>" + oPG.IsInclude + "</IsInclude>");
			oOutput.Append("\n");

			// The enum is written as its integer value so the reader can cast the number straight
			// back.
			oOutput.Append("<ProductGroupType>" + System.Convert.ToInt32(oPG.ProductGroupType) + "</ProductGroupType>");
			oOutput.Append("\n");

			oOutput.Append("<Clients>");
			oOutput.Append("\n");

			// One Client line per GUID in list order; an empty list still yields the Clients open
			// and close tags with nothing between.
			foreach (Guid oClient in oPG.ClientList)
			{
				oOutput.Append("<Client>" + oClient + "</Client>");
				oOutput.Append("\n");
			}

			oOutput.Append("</Clients>");
			oOutput.Append("\n");

			oOutput.Append("</ProductGroup>");
			oOutput.Append("\n");

			return oOutput.ToString();
		}

		/// <summary>
		/// Writes a ProductGroups element wrapping one ProductGroup per list item; the caller owns
		/// the writer and must have it positioned where an element may start, and an empty list
		/// produces an empty ProductGroups element.
		/// </summary>
		public void WriteProductGroupXML(XmlWriter oWriter, List<clsProductGroup> oList)
		{
			// Invariant culture keeps the dates as plain Gregorian digits whatever the thread
			// culture is, matching the exact parse in ReadProductGroupXML.
			System.IFormatProvider ic = System.Globalization.CultureInfo.InvariantCulture;

			oWriter.WriteStartElement("ProductGroups");

			foreach (clsProductGroup oPG in oList)
			{
				oWriter.WriteStartElement("ProductGroup");
				oWriter.WriteElementString("ID", oPG.ID.ToString());
				oWriter.WriteElementString("Name", oPG.Name);
				oWriter.WriteElementString("StartQuoteDate", oPG.StartQuoteDate.ToString("yyyy-MM-dd", ic));
				oWriter.WriteElementString("StartOrderDate", oPG.StartOrderDate.ToString("yyyy-MM-dd", ic));
				oWriter.WriteElementString("StartShipDate", oPG.StartShipDate.ToString("yyyy-MM-dd", ic));
				oWriter.WriteElementString("StopQuoteDate", oPG.StopQuoteDate.ToString("yyyy-MM-dd", ic));
				oWriter.WriteElementString("StopOrderDate", oPG.StopOrderDate.ToString("yyyy-MM-dd", ic));
				oWriter.WriteElementString("StopShipDate", oPG.StopShipDate.ToString("yyyy-MM-dd", ic));
				oWriter.WriteElementString("IsInclude", oPG.IsInclude.ToString());
				oWriter.WriteElementString("ProductGroupType", System.Convert.ToInt32(oPG.ProductGroupType).ToString());

				// Clients is always written, even for an empty client list, so the reader sees the
				// same shape for every group.
				oWriter.WriteStartElement("Clients");
				foreach (Guid oClient in oPG.ClientList)
				{
					oWriter.WriteElementString("Client", oClient.ToString());
				}
				// Closes Clients; the next WriteEndElement closes ProductGroup, so these two must
				// stay in this order to mirror the starts.
				oWriter.WriteEndElement();

				oWriter.WriteEndElement();
			}

			oWriter.WriteEndElement();
		}

		/// <summary>
		/// Node is expected to be the ProductGroups element; a null Node returns an empty list.
		/// Unknown elements are ignored, and a field whose text fails to parse keeps whatever value
		/// a new clsProductGroup starts with. ClientID filters the clients kept: Guid.Empty keeps
		/// every client, any other value keeps only that one.
		/// </summary>
		public static List<clsProductGroup> ReadProductGroupXML(XmlNode Node, System.Guid ClientID)
		{
			DateTime dtDateTemp;
			int iTemp;
			bool blnTemp;
			System.IFormatProvider ic = System.Globalization.CultureInfo.InvariantCulture;

			List<clsProductGroup> oPGList = new List<clsProductGroup>();

			if (Node != null)
			{
				clsProductGroup oPG;
				// The relative path selects only direct ProductGroup children of Node, not deeper
				// descendants.
				foreach (XmlNode oPGNode in Node.SelectNodes("ProductGroup"))
				{
					oPG = new clsProductGroup();
					// A fresh list is needed before the Clients case can Add to it.
					oPG.ClientList = new List<Guid>();
					foreach (XmlNode oNode in oPGNode.ChildNodes)
					{
						// Skips whitespace, text and comment nodes so only child elements reach
						// the switch.
						if (oNode.NodeType == XmlNodeType.Element)
						{
							string nodeName = oNode.Name;
							switch (nodeName)
							{
								case "ID":
									// A non-numeric ID leaves the ID unchanged rather than
									// throwing.
									if (int.TryParse(oNode.InnerText, out iTemp)) {
										oPG.ID = iTemp;
									}
									break;
								case "Name":
									oPG.Name = oNode.InnerText;
									break;
								case "StartQuoteDate":
									// The format is exact, so text with a time part or in a
									// different order fails and the date keeps its initial value;
									// the other five date cases behave the same way.
									if (DateTime.TryParseExact(oNode.InnerText, "yyyy-MM-dd", ic, System.Globalization.DateTimeStyles.None, out dtDateTemp)) {
										oPG.StartQuoteDate = dtDateTemp;
									}
									break;
								case "StartOrderDate":
									if (DateTime.TryParseExact(oNode.InnerText, "yyyy-MM-dd", ic, System.Globalization.DateTimeStyles.None, out dtDateTemp)) {
										oPG.StartOrderDate = dtDateTemp;
									}
									break;
								case "StartShipDate":
									if (DateTime.TryParseExact(oNode.InnerText, "yyyy-MM-dd", ic, System.Globalization.DateTimeStyles.None, out dtDateTemp)) {
										oPG.StartShipDate = dtDateTemp;
									}
									break;
								case "StopQuoteDate":
									if (DateTime.TryParseExact(oNode.InnerText, "yyyy-MM-dd", ic, System.Globalization.DateTimeStyles.None, out dtDateTemp)) {
										oPG.StopQuoteDate = dtDateTemp;
									}
									break;
								case "StopOrderDate":
									if (DateTime.TryParseExact(oNode.InnerText, "yyyy-MM-dd", ic, System.Globalization.DateTimeStyles.None, out dtDateTemp)) {
										oPG.StopOrderDate = dtDateTemp;
									}
									break;
								case "StopShipDate":
									if (DateTime.TryParseExact(oNode.InnerText, "yyyy-MM-dd", ic, System.Globalization.DateTimeStyles.None, out dtDateTemp)) {
										oPG.StopShipDate = dtDateTemp;
									}
									break;
								case "IsInclude":
									if (bool.TryParse(oNode.InnerText, out blnTemp)) {
										oPG.IsInclude = blnTemp;
									}
									break;
								case "ProductGroupType":
									if (int.TryParse(oNode.InnerText, out iTemp)) {
										// The cast accepts any integer, including one that matches
										// no named ProductGroupTypes member.
										oPG.ProductGroupType = (ProductGroupTypes)iTemp;
									}
									break;
								case "Clients":
									foreach (XmlNode oSubNode in oNode.SelectNodes("Client"))
									{
										Guid clientId;
										// Client texts that XmlUtilities.TryParseGuid rejects are
										// skipped without affecting the rest of the group.
										if (XmlUtilities.TryParseGuid(oSubNode.InnerText, out clientId)) {
											// With ClientID set to some GUID, a group listing
											// three clients keeps at most that one entry; with
											// Guid.Empty all three are kept.
											if (ClientID.Equals(Guid.Empty) || ClientID.Equals(clientId)) {
												oPG.ClientList.Add(clientId);
											}
										}
									}
									break;
							}
						}
					}

					// Every ProductGroup node yields exactly one entry, even if none of its
					// children matched a case.
					oPGList.Add(oPG);
				}
			}

			return oPGList;
		}

		/// <summary>
		/// This function takes in a list of ProductGroups and and determines if it's visible This is designed to work a
		/// single object's list which is an OR.
		/// </summary>
		/// <param name="UseProductGroups"></param>
		/// <param name="ProductGroups"></param>
		/// <param name="refDate"></param>
		/// <param name="ClientID"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public static bool AmIVisible(bool UseProductGroups, List<clsProductGroup> ProductGroups, DateTime refDate, Guid ClientID, string bizSegmentCode)
		{
			// Returns true without looking at the groups when UseProductGroups is false or the
			// list is empty; a null list with UseProductGroups true throws on Count. Otherwise the
			// result is true only if at least one group passes the segment test, applies to the
			// client and is a Normal group open for quotes at refDate, so a non-empty list with no
			// such group returns false.
			bool blnReturnValue = false;

			if (UseProductGroups && ProductGroups.Count > 0)
			{
				//*** start with the ProductGroups to see if I need to drill down further
				foreach (clsProductGroup oPG in ProductGroups)
				{
					// A group passes if it covers all segments, if no segment code was given, or
					// if the code is in its segment list.
					if (oPG.AppliesToAllBusinessSegments() || string.IsNullOrEmpty(bizSegmentCode) || oPG.BusinessSegmentsThisAppliesTo.Contains(bizSegmentCode))
					{
						// Truth table: an include group listing the client gives true ^ false =
						// true; an include group not listing it gives true ^ true = false; an
						// exclude group not listing it gives false ^ true = true; an exclude group
						// listing it gives false.
						if (oPG.IsInclude ^ !oPG.ClientList.Contains(ClientID))
						{
							if (oPG.ProductGroupType == ProductGroupTypes.Normal)
							{
								// Any matching Normal group that is open for quotes makes the
								// result true; a later closed group does not replace an earlier
								// true. Groups of any other type never change the result.
								blnReturnValue = blnReturnValue || oPG.IsAvailableForQuote(refDate);
							}
						}
					}
				}
			}
			else
			{
				blnReturnValue = true;
			}

			return blnReturnValue;
		}

		/// <summary>
		/// Returns True if this object IS visible for the stage specified or returns False if it isn't available.
		/// </summary>
		/// <param name="SearchDate"></param>
		/// <param name="ClientID"></param>
		/// <param name="PGList"></param>
		/// <param name="PGStage"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public bool IsObjectAvailable(DateTime SearchDate, Guid ClientID, List<clsProductGroup> PGList, ProductGroupStages PGStage)
		{
			// Returns true at the first group that affects the client and is open for the chosen
			// stage at SearchDate, rather than the helper's CompareDate; an empty list returns
			// false.
			foreach (clsProductGroup oPG in PGList)
			{
				switch (PGStage)
				{
					case ProductGroupStages.Quote:
						if (oPG.AffectsClient(ClientID) && oPG.IsAvailableForQuote(SearchDate))
						{
							return true;
						}
						break;
					case ProductGroupStages.Order:
						if (oPG.AffectsClient(ClientID) && oPG.IsAvailableForOrder(SearchDate))
						{
							return true;
						}
						break;
					case ProductGroupStages.Ship:
						if (oPG.AffectsClient(ClientID) && oPG.IsAvailableForShip(SearchDate))
						{
							return true;
						}
						break;
					// An unrecognised stage returns false on the first group without checking any
					// others.
					default:
						return false;
				}
			}
			return false;
		}

		/// <summary>
		/// Looks Key up in a table built by GetAllProductGroups. A missing key leaves the result
		/// NotFiltered with no group chosen; otherwise the group-list result is used, but a false
		/// from AmIVisible forces FilteredBecauseOfProductGroupDates. The chosen group may then
		/// become FilterObject's active group.
		/// </summary>
		public FilteringTypes GetObjectFilterType(Hashtable oHashTable, ProductGroupKey Key, Guid ClientID, string bizSegmentCode, ProductGroupInterface FilterObject)
		{
			FilteringTypes ReturnValue = FilteringTypes.NotFiltered;
			clsProductGroup oTempPG1 = null;
			clsProductGroup PGToUse = null;

			// A missing key yields null from the Hashtable; a stored value of another type would
			// throw InvalidCastException here.
			List<clsProductGroup> alList = (List<clsProductGroup>)oHashTable[Key];
			if ((alList != null))
			{
				bool blnVisibleSimple = AmIVisible(true, alList, this.m_dtCompareDate, ClientID, bizSegmentCode);

				//BT-130: Check to see if this product should be hidden based on Product Groups where Client Will is assigned and start/stop dates
				ReturnValue = GetReturnCodeFromProductGroupList(alList, ref oTempPG1, ClientID);
				// AmIVisible also applies the business-segment and Normal-type tests that
				// GetReturnCodeFromProductGroupList skips, so its false can override a NotFiltered
				// result; its true never clears a dates-filtered result.
				if (!blnVisibleSimple)
				{
					ReturnValue = FilteringTypes.FilteredBecauseOfProductGroupDates;
				}
				PGToUse = oTempPG1;
			}

			if (FilterObject != null)
			{
				//IF first time through or active product group is null set active product group
				if ((PGToUse != null) || (FilterObject.ActiveProductGroup == null))
				{
					// Reached when a group was chosen or no active group is set yet, so a null
					// result never replaces an active group that is already set.
					FilterObject.ActiveProductGroup = PGToUse;
				}
			}

			return ReturnValue;
		}

		/// <summary>
		/// This is a method utilized by both filter stages and headers to utilize rules against whether something appears or not.
		/// </summary>
		/// <param name="oList"></param>
		/// <param name="oTempPG"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public FilteringTypes GetReturnCodeFromProductGroupList(List<clsProductGroup> oList, ref clsProductGroup oTempPG, Guid ClientID)
        {
            // Considers only groups that apply to the client, or every group when ClientID is
            // Guid.Empty. If none apply, the result is NotFiltered with oTempPG null. If any
            // applicable group is open for quotes at CompareDate, the first such group is returned
            // with NotFiltered. Otherwise a closed group is returned with
            // FilteredBecauseOfProductGroupDates. Group type and business segment are not checked
            // here.
            FilteringTypes ReturnValue = FilteringTypes.NotFiltered;
            clsProductGroup oHiddenPG = null;
            clsProductGroup oVisiblePG = null;
            int cntPGsForClient = 0;

            if (oList == null || oList.Count == 0)
            {
                oTempPG = null;
                return ReturnValue;
            }
            else
            {
                foreach (clsProductGroup oPG in oList)
                {
                    // Guid.Empty counts every group; otherwise the same XOR rule as AmIVisible
                    // selects groups that apply to the client.
                    if ((ClientID == Guid.Empty) || ((oPG.IsInclude ^ (!oPG.ClientList.Contains(ClientID)))))
                    {
                        cntPGsForClient++;
                        // The first closed group found becomes the candidate hidden group.
                        if ((!(oPG.IsAvailableForQuote(this.m_dtCompareDate))) && (oHiddenPG == null))
                        {
                            oHiddenPG = oPG;
                        }
                        else if ((!(oPG.IsAvailableForQuote(this.m_dtCompareDate))) && (oHiddenPG != null))
                        {
                            // A later closed group replaces the stored one if it starts no earlier
                            // or stops no later. For a stored group running from day 1 to day 10,
                            // a candidate from day 5 to day 20 replaces it, but one from day 0 to
                            // day 12 does not.
                            if (((oPG.StartQuoteDate >= oHiddenPG.StartQuoteDate)) || ((oPG.StopQuoteDate <= oHiddenPG.StopQuoteDate)))
                            {
                                oHiddenPG = oPG;
                            }

                        }
                        //BT-669 If a PG is visible and we don't have a current visible PG currently stored, store this PG.
                        else if (oPG.IsAvailableForQuote(this.m_dtCompareDate) && oVisiblePG == null)
                        {
                            oVisiblePG = oPG;
                        }
                    }
                }

                // No group applies to this client, so nothing filters the object.
                if (cntPGsForClient == 0)
                {
                    oTempPG = null;
                    ReturnValue = FilteringTypes.NotFiltered;
                }
                //BT-669 - if we had any visible product groups, use those preferentially. we like the visible ones.
                else if (oVisiblePG != null)
                {
                    oTempPG = oVisiblePG;
                }
                else
                {
                    oTempPG = oHiddenPG;
                    ReturnValue = FilteringTypes.FilteredBecauseOfProductGroupDates;
                }
            }

            return ReturnValue;
        }

		/// <summary>
		/// Given an IDbConnection - return the provider type. XP-674
		/// </summary>
		/// <param name="dbConnection">Active dbConnection</param>
		/// <returns></returns>
		private DataProviderType GetProvidorTypeFromDBConnection(IDbConnection dbConnection)
		{
			// Defaults to OleDb. Otherwise it takes the text after the first "Data Source=" up to
			// the next semicolon, so "Data Source=local.db;Mode=ReadOnly" yields "local.db". The
			// match is case-sensitive, and a string without it makes IndexOf return -1 and
			// Substring throw ArgumentOutOfRangeException.
			DataProviderType ReturnValue = DataProviderType.OleDb;
			if (dbConnection != null && !string.IsNullOrEmpty(dbConnection.ConnectionString)) {
				string sDatabase = dbConnection.ConnectionString;
				sDatabase = sDatabase.Substring(sDatabase.IndexOf("Data Source="));
				sDatabase = sDatabase.Substring("Data Source=".Length);
				int iEnd = sDatabase.IndexOf(';');
				if (iEnd >= 0) {
					sDatabase = sDatabase.Substring(0, iEnd);
				}
				// Only a data source that is an existing file path changes the provider; a server
				// name leaves OleDb.
				if(System.IO.File.Exists(sDatabase)) {
					ReturnValue = ZALDETIA.LocalDataAccess.DBFactory.GetDataProviderType(sDatabase);
				}
			}
			return ReturnValue;
		}

		/// <summary>
		/// Expects an open connection and reuses one command for every query in this order:
		/// Deleted-column check (remote only), group rows, business segments, this client's
		/// memberships, then links. With UseLinkTable the table is keyed by ProductGroupKey;
		/// without it, it is keyed by the group ID as a string. Each value is a List of groups,
		/// which is the shape GetObjectFilterType casts to.
		/// </summary>
		public Hashtable GetAllProductGroups(System.Data.IDbConnection PPlusConnection, Guid ClientID, bool UseLinkTable, out IDictionary<string, clsProductGroup> ProductGroupsByName, out LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes, bool IsRemote, DBSchemaVersions? DBSchemaVersion)
        {
			Hashtable hashList = new Hashtable();
			Dictionary<int, clsProductGroup> dictProductGroups = new Dictionary<int, clsProductGroup>();
			ProductGroupsByName = new Dictionary<string, clsProductGroup>();
            UsedProductGroupObjectFilterTypes = LinkedObjectsForProductGroupsFlags.None;
			int intProductGroupID;
			object value;
            clsProductGroup oPG;
			// XP-674
			DataProviderType sProviderType = DataProviderType.OleDb;
			// Remote connections keep OleDb, which leaves the client parameter later typed as a
			// Guid.
			if (!IsRemote) {
				sProviderType = GetProvidorTypeFromDBConnection(PPlusConnection);
			}

			using (IDbCommand command = PPlusConnection.CreateCommand())
            {
                command.Connection = PPlusConnection;

                //BT-130 - we're going to need to set the deleted flag at the end- GET HTAT!
                bool bDeletedExists = false;
                if (IsRemote)
                {
	                // The cache is created on first remote use and lives as long as this helper
	                // instance.
	                if (m_oDeletedColumnExists == null)
	                {
		                m_oDeletedColumnExists = new Dictionary<string, bool>();
	                }

	                // The cache is keyed by the connection's Database name only.
	                string sDatabase = PPlusConnection.Database;
	                if (m_oDeletedColumnExists.ContainsKey(sDatabase))
	                {
		                bDeletedExists = m_oDeletedColumnExists[sDatabase];
	                }
	                else
	                {
		                command.CommandText = "SELECT " + SQLHelper.GetDoesColumnExistAsBitQueryText("dbo", "ProductGroups", "Deleted");
		                value = command.ExecuteScalar();
		                // A scalar of 1 means the column exists; the direct cast needs the scalar
		                // to come back as a boxed int.
		                bDeletedExists = (value != null) && (value != DBNull.Value) && (((int)value) == 1);
		                m_oDeletedColumnExists.Add(sDatabase, bDeletedExists);
	                }
                }

                const string PRODUCT_GROUPS_SQL = "SELECT * FROM ProductGroups";
                string sSQL = PRODUCT_GROUPS_SQL;
	            // Local connections never run the check, so bDeletedExists stays false and every
	            // row is read.
	            if (bDeletedExists)
	            {
		            sSQL += " WHERE Deleted IS NULL OR Deleted = 0";
	            }
				command.CommandText = sSQL;

				
                using (IDataReader oReader = command.ExecuteReader())
                {
					while (oReader.Read())
					{
						// Fix NULL values
						intProductGroupID = Convert.ToInt32(oReader["ID"]);
						// A null name becomes an empty string, because DBNull.ToString returns an
						// empty string.
						string sProductGroupName = oReader["Name"].ToString();
					    ProductGroupTypes oProductGroupType = ProductGroupTypes.Normal;
					    DateTime dtStartQuoteDate;
					    DateTime dtStartOrderDate;
					    DateTime dtStartShipDate;
					    DateTime dtStopQuoteDate;
					    DateTime dtStopOrderDate;
					    DateTime dtStopShipDate;

						bool blnIsInclude = Convert.ToBoolean(oReader["IsInclude"]);

					    try
					    {
						    // A reader without a Type column throws here and the catch leaves the
						    // type as Normal.
						    value = oReader["Type"];
						    if (value != DBNull.Value)
						    {
							    oProductGroupType = (ProductGroupTypes)Convert.ToInt32(value);
						    }
					    }
					    catch
					    {
						    //for SQLite
					    }

					    // Only Normal groups read their six dates, and a null date becomes
					    // DateTime.MinValue; every other type gets MinValue for all six.
					    if (oProductGroupType == ProductGroupTypes.Normal)
					    {
						    value = oReader["StartQuoteDate"];
						    if (value == null || value == DBNull.Value)
						    {
							    dtStartQuoteDate = DateTime.MinValue;
						    }
						    else
						    {
							    // The direct cast requires the provider to return a DateTime
							    // object for this column.
							    dtStartQuoteDate = (DateTime)value;
						    }
						    value = oReader["StopQuoteDate"];
						    if (value == null || value == DBNull.Value)
						    {
							    dtStopQuoteDate = DateTime.MinValue;
						    }
						    else
						    {
							    dtStopQuoteDate = (DateTime)value;
						    }
						    value = oReader["StartOrderDate"];
						    if (value == null || value == DBNull.Value)
						    {
							    dtStartOrderDate = DateTime.MinValue;
						    }
						    else
						    {
							    dtStartOrderDate = (DateTime)value;
						    }
						    value = oReader["StopOrderDate"];
						    if (value == null || value == DBNull.Value)
						    {
							    dtStopOrderDate = DateTime.MinValue;
						    }
						    else
						    {
							    dtStopOrderDate = (DateTime)value;
						    }
						    value = oReader["StartShipDate"];
						    if (value == null || value == DBNull.Value)
						    {
							    dtStartShipDate = DateTime.MinValue;
						    }
						    else
						    {
							    dtStartShipDate = (DateTime)value;
						    }
						    value = oReader["StopShipDate"];
						    if (value == null || value == DBNull.Value)
						    {
							    dtStopShipDate = DateTime.MinValue;
						    }
						    else
						    {
							    dtStopShipDate = (DateTime)value;
						    }
					    }
					    else
					    {
						    dtStartQuoteDate = DateTime.MinValue;
						    dtStartOrderDate = DateTime.MinValue;
						    dtStartShipDate = DateTime.MinValue;

						    dtStopQuoteDate = DateTime.MinValue;
						    dtStopOrderDate = DateTime.MinValue;
						    dtStopShipDate = DateTime.MinValue;
					    }

						oPG = new clsProductGroup(intProductGroupID,
							sProductGroupName, dtStartQuoteDate, dtStartOrderDate, dtStartShipDate, dtStopQuoteDate, dtStopOrderDate, dtStopShipDate, blnIsInclude, oProductGroupType,
						    new List<Guid>(), new List<string>());
						// A later row with the same name, or below with the same ID, overwrites
						// the earlier group in that dictionary.
						ProductGroupsByName[sProductGroupName] = oPG;
						
						dictProductGroups[intProductGroupID] = oPG;

					}
				}

				// Segment links are read when no schema version is given or the version is at
				// least PGandBSPricing.
				if (!DBSchemaVersion.HasValue || DBSchemaVersion >= DBSchemaVersions.PGandBSPricing)
				{
					//Let's get BS to PG associations
					sSQL = "SELECT ProductGroupID, BusinessSegment FROM ProductGroupsToBusinessSegments";
					// This Deleted filter depends on IsRemote, not on the cached column check used
					// for the other tables.
					if (IsRemote)
					{
						sSQL += " WHERE Deleted IS NULL OR Deleted = 0";
					}
					command.CommandText = sSQL;

					IDataReader oReader1 = null;
					// A failing segment query is swallowed, leaving every group's segment list
					// empty.
					try
					{
						oReader1 = command.ExecuteReader();
					}
					catch
					{
					}
					if (oReader1 != null)
					{
						using (oReader1)
						{
							while (oReader1.Read())
							{
								value = oReader1["ProductGroupID"];
								if (value != null && value != DBNull.Value)
								{
									intProductGroupID = Convert.ToInt32(value);
									//let's find the PG this ProductGroupToBusinessSegment belongs to.
									if (dictProductGroups.ContainsKey(intProductGroupID))
									{
										value = oReader1["BusinessSegment"];
										if (value != null && value != DBNull.Value)
										{
											dictProductGroups[intProductGroupID].BusinessSegmentsThisAppliesTo.Add(value.ToString());
										}
									}
								}
							}
						}
					}
				}

                // Only the requested client's memberships are loaded, so each ClientList gets
                // ClientID once per matching row and no other client.
                sSQL = "SELECT ProductGroupID FROM ProductGroupsToClients WHERE ClientID = @ClientID";
                if (bDeletedExists)
                {
                    sSQL += " AND (Deleted IS NULL OR Deleted = 0)";
                }

                var oParameter = command.CreateParameter();
                oParameter.DbType = DbType.Guid;
                oParameter.ParameterName = "@ClientID";
                oParameter.Value = ClientID;
				// XP-674
				if (sProviderType == DataProviderType.SQLite) {
					// For SQLite the GUID goes in as its string form rather than as a Guid.
					oParameter.DbType = DbType.String;
					oParameter.Value = ClientID.ToString();
				}
                command.Parameters.Add(oParameter);

                command.CommandText = sSQL;
                using (IDataReader oReader = command.ExecuteReader())
                {
					while (oReader.Read())
					{
						value = oReader["ProductGroupID"];
						if (value != null && value != DBNull.Value)
						{
							intProductGroupID = Convert.ToInt32(value);
							if (dictProductGroups.ContainsKey(intProductGroupID))
							{
								dictProductGroups[intProductGroupID].ClientList.Add(ClientID);
							}
						}
					}
				}

				// The parameter is cleared so the link query, which reuses this command, carries
				// no leftover parameter.
				command.Parameters.Clear();

				//Now let's decide how we should go about reading ProductGroup Links
				if (UseLinkTable)
				{
					//Okay read the new Links Table:
					bool blnGuidsInProductGroupLinks = true;
					IDataReader oLinkReader;
					try
					{
						// The wider column set is tried first; if that query fails, the catch
						// falls back to the four-column form and only the first object column pair
						// is read.
						command.CommandText = "SELECT ProductGroupID,ObjectIDGuid,ObjectIDInt,LinkType,ObjectID2Guid,ObjectID2Int,ObjectID3Guid,ObjectID3Int,ObjectID4Guid,ObjectID4Int,ObjectID5Guid,ObjectID5Int FROM ProductGroupLinks";

						oLinkReader = command.ExecuteReader();
					}
					catch
					{
						command.CommandText = "SELECT ProductGroupID,ObjectIDGuid,ObjectIDInt,LinkType FROM ProductGroupLinks";

						oLinkReader = command.ExecuteReader();
						blnGuidsInProductGroupLinks = false;
					}

					using (oLinkReader) { 
					  while (oLinkReader.Read())
					  {
						// Columns by position: 0 is the group ID, 1 and 2 the first GUID and int
						// pair, 3 the link type, and 4 to 11 four more GUID and int pairs.
						value = oLinkReader[0];
						if (value != null && value != DBNull.Value)
						{
							intProductGroupID = Convert.ToInt32(value);
							if (dictProductGroups.ContainsKey(intProductGroupID))
							{
								LinkedObjectsForProductGroups oLinkType = (LinkedObjectsForProductGroups)Convert.ToInt32(oLinkReader[3]);

								int? iObjectID1_L2_Int = null;
								int? iObjectID1_L3_Int = null;
								int? iObjectID1_L4_Int = null;
								Guid? iObjectID1_L2_Guid = null;
								Guid? iObjectID1_L3_Guid = null;

								//Set up the values I just read from this record into the ProductGroupKey structs.
								GetProductGroupGuidIntValue(oLinkReader, 1, 2, ref iObjectID1_L2_Int, ref iObjectID1_L3_Int, ref iObjectID1_L4_Int, ref iObjectID1_L2_Guid, ref iObjectID1_L3_Guid);
								if (blnGuidsInProductGroupLinks)
								{
									GetProductGroupGuidIntValue(oLinkReader, 4, 5, ref iObjectID1_L2_Int, ref iObjectID1_L3_Int, ref iObjectID1_L4_Int, ref iObjectID1_L2_Guid, ref iObjectID1_L3_Guid);
									// BT-417 - added the next 2 columns so we can use GUIDs. Added blnGuidsAvailable to let the system know when we're using this feature
									GetProductGroupGuidIntValue(oLinkReader, 6, 7, ref iObjectID1_L2_Int, ref iObjectID1_L3_Int, ref iObjectID1_L4_Int, ref iObjectID1_L2_Guid, ref iObjectID1_L3_Guid);
									GetProductGroupGuidIntValue(oLinkReader, 8, 9, ref iObjectID1_L2_Int, ref iObjectID1_L3_Int, ref iObjectID1_L4_Int, ref iObjectID1_L2_Guid, ref iObjectID1_L3_Guid);
									GetProductGroupGuidIntValue(oLinkReader, 10, 11, ref iObjectID1_L2_Int, ref iObjectID1_L3_Int, ref iObjectID1_L4_Int, ref iObjectID1_L2_Guid, ref iObjectID1_L3_Guid);
								}

								ProductGroupKey oPGKey = new ProductGroupKey();
								// When SetData returns false, this link row adds nothing to the
								// table or the flags.
								bool blnLinksOKToUse = oPGKey.SetData(oLinkType, iObjectID1_L2_Int, iObjectID1_L3_Int, iObjectID1_L4_Int, iObjectID1_L2_Guid, iObjectID1_L3_Guid, false);

								if (blnLinksOKToUse)
								{
									var PGList = (List<clsProductGroup>)hashList[oPGKey];
									if (PGList == null)
									{
										// A list is created the first time a key is seen and
										// stored before use, so later rows with an equal key
										// append to it.
										PGList = new List<clsProductGroup>();
										hashList[oPGKey] = PGList;
									}

									oPG = dictProductGroups[intProductGroupID];

									// Linking the same group twice to one key adds it only once.
									if (!PGList.Contains(oPG))
									{
										PGList.Add(oPG);
									}
									//Save what types were found in hash list
									UsedProductGroupObjectFilterTypes = (UsedProductGroupObjectFilterTypes | LinkedObjectsForProductGroupStatic.ConvertToFlags(oLinkType));
								}
							}
						}
					  }
					}
				}
				else
				{
					//we just go off name..
					foreach (int intKey in dictProductGroups.Keys)
					{
						//I don't really think we need to do this but here is where we'll know what we use. In this case we'll do normal
						oPG = dictProductGroups[intKey];
						// Keeps groups that apply to the client: an include group that has the
						// client (true ^ false) or an exclude group that lacks it (false ^ true).
						// Since ClientList holds at most this client, Count == 0 means "client not
						// listed".
						if (oPG.IsInclude ^ oPG.ClientList.Count == 0)
						{
							var oPGs = new List<clsProductGroup>();
							oPGs.Add(oPG);

							hashList[oPG.ID.ToString()] = oPGs;
						}
					}
				}
			}

			return hashList;
		}

	    /// <summary>
	    /// For one column pair, a non-null GUID column wins and the int column is then ignored;
	    /// otherwise a non-null int is used. Each value fills the first empty slot, so a third GUID
	    /// or a fourth int is dropped. A GUID column whose text is not a GUID throws
	    /// FormatException.
	    /// </summary>
	    private void GetProductGroupGuidIntValue(IDataReader DataReader, int GuidColumnIndex, int IntColumnIndex, ref int? IntValue1,
	        ref int? IntValue2, ref int? IntValue3, ref Guid? GuidValue1, ref Guid? GuidValue2)
	    {
		    object oValue = DataReader[GuidColumnIndex];
		    if (oValue != DBNull.Value)
		    {
			    var myGuid = new Guid(oValue.ToString());
			    if (GuidValue1.HasValue == false)
			    {
				    GuidValue1 = myGuid;
			    }
			    else if (GuidValue2.HasValue == false)
			    {
				    GuidValue2 = myGuid;
			    }
		    }
		    else
		    {
			    oValue = DataReader[IntColumnIndex];
			    if (oValue != DBNull.Value)
			    {
				    int myInt = Convert.ToInt32(oValue);
				    if (IntValue1.HasValue == false)
				    {
					    IntValue1 = myInt;
				    }
				    else if (IntValue2.HasValue == false)
				    {
					    IntValue2 = myInt;
				    }
				    else if (IntValue3.HasValue == false)
				    {
					    IntValue3 = myInt;
				    }
			    }
		    }
	    }

	    #endregion

	    #region " Private Funcitons "

		/// <summary>
		/// This function determines if a product group already exists WITHIN the list.
		/// </summary>
		/// <param name="oProductGroup"></param>
		/// <param name="alList"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		private bool DuplicatePG(clsProductGroup oProductGroup, List<clsProductGroup> alList)
		{
			// Scans the list in order and stops at the first group for which Matches returns true;
			// an empty list returns false and a null list throws NullReferenceException.
			bool blnReturnValue = false;

			foreach (clsProductGroup oPG in alList)
			{
				if (oProductGroup.Matches(oPG))
				{
					blnReturnValue = true;
					break;
				}
			}

			return blnReturnValue;
		}
		#endregion

	}
}
