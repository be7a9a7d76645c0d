/*
 * Reads pricing, price book and nomenclature data over an open IDbConnection, building each SQL
 * statement at run time from the schema version, the remote flag and the provider type. Remote
 * mode adds WITH (NOLOCK) table hints, and newer schema versions add joins, filters and extra
 * child-table reads that older schemas lack. The two price lookups return the price from the first
 * row of their query, or a fixed default of 999999. The nomenclature methods load the mapping
 * rules of one version, run an answer-driven window set search that skips a cached exclusion set,
 * and resolve version IDs.
 */
using TormeVex;
using System;
using System.Data;
using System.Drawing;
using System.Linq;
using ZALDETIA.User;
using ZALDETIA.LocalDataAccess;
using System.Collections;
using TormeVex.CentralizedProductFiltering;
using WeltaRia.Data.Cache;

namespace WeltaRia.Data
{
	#region DataAccessStatic
	internal partial class DataAccessStatic
	{
        /// <summary>
        /// Returns the price of the best-matching nondimpricing row for a price code and a numeric
        /// price group. It returns 999999 when the group does not parse as an integer or the query
        /// returns no row. The result is narrowed from double to float. When RemoteMode is false,
        /// ProviderType must have a value, because its Value is read to choose between TOP 1 and
        /// LIMIT 1.
        /// </summary>
        internal static float LookupPricingNonDim(IDbConnection Connection, bool RemoteMode, DataProviderType? ProviderType, DBSchemaVersions SchemaVersion, string PriceCode, string PriceGroup, int priceBook, string bizSegment, DateTime EffectiveDate)
		{
			float retVal = 999999;
			int parsedPriceGroup;
			if(int.TryParse(PriceGroup.Trim(), out parsedPriceGroup))
			{
				using (IDbCommand cmd = Connection.CreateCommand())
				{
					string query = "SELECT ";

					// Row limiting depends on the dialect. Remote and SQL Server connections get
					// TOP 1 here, a local SqlCompact connection gets LIMIT 1 appended after the
					// ORDER BY further down, and any other local provider gets neither.
					if(RemoteMode || ProviderType.Value == DataProviderType.SqlServer)
					{
						query += "TOP 1 ";
					}

					query += "price FROM nondimpricing ";

					if(RemoteMode)
					{
						query += "WITH (NOLOCK) ";
					}

					// From Phase25 the product group is joined so its quote window can filter and
					// order the rows. LEFT OUTER keeps prices that have no product group; their pg
					// columns are NULL and pass the IS NULL tests.
					if(SchemaVersion >= DBSchemaVersions.Phase25)
					{
						query += "LEFT OUTER JOIN productgroups pg ";

						if(RemoteMode)
						{
							query += "WITH (NOLOCK) ";
						}

						query += "ON pg.id = nondimpricing.ProdGroupID ";
					}					

					query += "WHERE pricecode = @PriceCode AND groupid = @GroupID ";

					IDbDataParameter param = cmd.CreateParameter();
					param.ParameterName = "@PriceCode";
                    // Local connections, and remote connections from Phase100, bind the price code
                    // as Unicode; older remote schemas bind it as ANSI. Null and empty codes are
                    // both sent as an empty string.
                    param.DbType = !RemoteMode || SchemaVersion >= DBSchemaVersions.Phase100 ? DbType.String : DbType.AnsiString;
					param.Size = 50;
					param.Value = string.IsNullOrEmpty(PriceCode) ? string.Empty : PriceCode;
					cmd.Parameters.Add(param);

					param = cmd.CreateParameter();
					param.ParameterName = "@GroupID";
					param.DbType = DbType.Int32;
					param.Value = parsedPriceGroup;
					cmd.Parameters.Add(param);

					// Rows with a NULL or 0 price book apply to every book, and other rows match
					// only the exact priceBook. For example, priceBook 3 matches rows with 3, 0 or
					// NULL but not rows with 2.
					if(SchemaVersion >= DBSchemaVersions.Phase8)
					{
						query += "AND (PriceBook IS NULL OR PriceBook = 0 OR PriceBook = @PriceBook) ";

						param = cmd.CreateParameter();
						param.ParameterName = "@PriceBook";
						param.DbType = DbType.Int32;
						param.Value = priceBook;
						cmd.Parameters.Add(param);
					}

					if(SchemaVersion >= DBSchemaVersions.Phase25)
					{
						// With TOP 1 or LIMIT 1, the descending sort picks the row whose product
						// group started quoting most recently. Among those it picks the latest
						// effective date not after EffectiveDate. A row with a blank or NULL
						// BizSegment matches any segment.
						query += " AND (BizSegment = @BizSegment OR BizSegment = '' or BizSegment IS NULL) AND (EffectiveDate <= @EffectiveDate OR EffectiveDate IS NULL) AND (pg.StartQuoteDate <= @EffectiveDate OR pg.StartQuoteDate IS NULL) AND (pg.StopQuoteDate >= @EffectiveDate OR pg.StopQuoteDate IS NULL) ORDER BY pg.StartQuoteDate DESC, EffectiveDate DESC";

						param = cmd.CreateParameter();
						param.ParameterName = "@BizSegment";
						param.DbType = DbType.AnsiString;
						param.Size = 254;
						param.Value = string.IsNullOrEmpty(bizSegment) ? string.Empty : bizSegment;
						cmd.Parameters.Add(param);
					}
					else if(SchemaVersion >= DBSchemaVersions.Phase2)
					{
						query += " AND (EffectiveDate <= @EffectiveDate OR EffectiveDate IS NULL) ORDER BY EffectiveDate DESC";
					}

					if(!RemoteMode && ProviderType.Value == DataProviderType.SqlCompact)
					{
						query += " " + "LIMIT 1";
					}

					// @EffectiveDate is added once here for both branches above that use it, and
					// it keeps the full DateTime including the time of day.
					if(SchemaVersion >= DBSchemaVersions.Phase2)
					{
						param = cmd.CreateParameter();
						param.ParameterName = "@EffectiveDate";
						param.DbType = DbType.DateTime;
						param.Value = EffectiveDate;
						cmd.Parameters.Add(param);
					}

					cmd.CommandText = query;
					object val = cmd.ExecuteScalar();

					if(val != null)
					{
						retVal = (float)Convert.ToDouble(val);
					}
				}
			}

			return retVal;
		}

        /// <summary>
        /// Returns the price from the attribute pricing table for a price group, a price code and
        /// two attribute values. It returns 999999 when the group does not parse or nothing
        /// matches. GetAttributeTableFormat is called with the cache and its settings and decides,
        /// per price group, whether the Unicode table AttrPricingN is read instead of AttrPricing.
        /// </summary>
        internal static float LookupPricingAttr(IDbConnection connection, bool remoteMode, DataProviderType? providerType, DBSchemaVersions schemaVersion, string priceCode, string priceGroup, string attr1, string attr2, int priceBook, string bizSegment, DateTime effectiveDate, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
		{
			const string QUERY = "SELECT price FROM {0} ";			

			float retVal = 999999;
			int parsedPriceGroup;
			if(int.TryParse(priceGroup.Trim(), out parsedPriceGroup))
			{
				bool isUnicodePricing = GetAttributeTableFormat(connection, AttributesTableType.AttrPricing, parsedPriceGroup, schemaVersion, cache, cacheSettings) == AttributesTableFormat.Unicode;

				using (IDbCommand command = connection.CreateCommand())
				{				
					var tableName = "AttrPricing";
					if(isUnicodePricing)
					{
						tableName = "AttrPricingN";
					}

					var query = string.Format(QUERY, tableName);

					if(remoteMode)
					{
						query += "WITH (NOLOCK) ";
					}

					// The Unicode table is queried with only the four equality filters. It gets no
					// product group join and none of the price book, business segment or effective
					// date conditions that the ANSI table gets.
					if(!isUnicodePricing && schemaVersion >= DBSchemaVersions.Phase25)
					{
						query += "LEFT OUTER JOIN productgroups pg ";

						if(remoteMode)
						{
							query += "WITH (NOLOCK) ";
						}

						query += " ON pg.id = attrpricing.ProdGroupID ";
					}
					
					query += "WHERE groupid = @GroupID AND pricecode = @PriceCode AND attr1 = @Attr1 AND attr2 = @Attr2 ";
					DBFactory.AddParameterInt32(command, "@GroupID", parsedPriceGroup);
					
					if(isUnicodePricing)
					{
						DBFactory.AddParameterUnicodeString(command, "@PriceCode", priceCode != null ? priceCode : string.Empty, LocalDataAccessConstants.DEFAULT_STRING_SIZE_254, LocalDataAccessConstants.DEFAULT_STRING_FIX_SIZE_FALSE);
						DBFactory.AddParameterUnicodeString(command, "@Attr1", attr1 != null ? attr1 : string.Empty, LocalDataAccessConstants.DEFAULT_STRING_SIZE_254, LocalDataAccessConstants.DEFAULT_STRING_FIX_SIZE_FALSE);
						DBFactory.AddParameterUnicodeString(command, "@Attr2", attr2 != null ? attr2 : string.Empty, LocalDataAccessConstants.DEFAULT_STRING_SIZE_254, LocalDataAccessConstants.DEFAULT_STRING_FIX_SIZE_FALSE);
					}
					else
					{
						// In the ANSI branch the price code uses the 50-character size, while the
						// attribute values use 254.
						DBFactory.AddParameterAnsiString(command, "@PriceCode", priceCode != null ? priceCode : string.Empty, LocalDataAccessConstants.DEFAULT_ANSI_STRING_SIZE_50, LocalDataAccessConstants.DEFAULT_ANSI_STRING_FIX_SIZE_FALSE);
						DBFactory.AddParameterAnsiString(command, "@Attr1", attr1 != null ? attr1 : string.Empty, LocalDataAccessConstants.DEFAULT_STRING_SIZE_254, LocalDataAccessConstants.DEFAULT_STRING_FIX_SIZE_FALSE);
						DBFactory.AddParameterAnsiString(command, "@Attr2", attr2 != null ? attr2 : string.Empty, LocalDataAccessConstants.DEFAULT_STRING_SIZE_254, LocalDataAccessConstants.DEFAULT_STRING_FIX_SIZE_FALSE);

						if(schemaVersion >= DBSchemaVersions.Phase8)
						{
							query += "AND (PriceBook IS NULL OR PriceBook = 0 OR PriceBook = @PriceBook) ";
							DBFactory.AddParameterInt32(command, "@PriceBook", priceBook);
						}

						if(schemaVersion >= DBSchemaVersions.Phase25)
						{
							// The filters and ordering match the nondimensional lookup, but no TOP
							// or LIMIT is added. ExecuteScalar therefore takes the first column of
							// the first row of the sorted result.
							query += " AND (BizSegment = @BizSegment OR BizSegment = '' or BizSegment IS NULL) AND (EffectiveDate <= @EffectiveDate OR EffectiveDate is null) AND (pg.StartQuoteDate <= @EffectiveDate OR pg.StartQuoteDate IS NULL) AND (pg.StopQuoteDate >= @EffectiveDate OR pg.StopQuoteDate IS NULL) ORDER BY pg.StartQuoteDate DESC, EffectiveDate DESC";
							DBFactory.AddParameterAnsiString(command, "@BizSegment", bizSegment != null ? bizSegment : string.Empty, LocalDataAccessConstants.DEFAULT_STRING_SIZE_254, LocalDataAccessConstants.DEFAULT_STRING_FIX_SIZE_FALSE);
						}
						else if(schemaVersion >= DBSchemaVersions.Phase2)
						{
							query += " AND (EffectiveDate <= @EffectiveDate OR EffectiveDate is null) ORDER BY EffectiveDate DESC";
						}					

						if(schemaVersion >= DBSchemaVersions.Phase2)
						{
							// Only the date part is sent, so the comparison is against midnight.
							// An effectiveDate of 14:30 on a given day matches rows effective up
							// to 00:00 of that day.
							DBFactory.AddParameterDate(command, "@EffectiveDate", effectiveDate.Date);
						}
					}

					command.CommandText = query;
					command.CommandType = CommandType.Text;

					var val = command.ExecuteScalar();

					if(val != null)
					{
						retVal = (float)Convert.ToDouble(val);
					}
				}
			}

			return retVal;
		}

		/// <summary>
		/// Lists every price book as an ID and a name. Schemas below Phase8 have no price book
		/// table, so an empty list is returned without querying. From Phase55 the rows come from
		/// PriceBooksIdentityID instead of PriceBooks.
		/// </summary>
		internal static PKPriceBookList GetAllPriceBooks(IDbConnection Connection, bool RemoteMode, DBSchemaVersions SchemaVersion)
		{
			PKPriceBookList retVal = new PKPriceBookList();

			if(SchemaVersion >= DBSchemaVersions.Phase8)
			{
				string query = "SELECT * FROM " + (SchemaVersion >= DBSchemaVersions.Phase55 ? "PriceBooksIdentityID" : "PriceBooks");

				if(RemoteMode)
				{
					query += " WITH (NOLOCK)";
				}

				using (IDbCommand cmd = Connection.CreateCommand())
				{
					cmd.CommandText = query;

					using (IDataReader rdr = cmd.ExecuteReader())
					{
						while(rdr.Read())
						{
							retVal.Add(new PKPriceBook(Convert.ToInt32(rdr["ID"]), (string)rdr["Name"]));
						}
					}
				}
			}

			return retVal;
		}	

		/// <summary>
		/// Copies only the DesignPoint, TabletBrabeRen and WebAPI entries into a new table. Any
		/// other keys in propBag are not carried to the clone.
		/// </summary>
		internal static Hashtable GetPropertyBagForClone(Hashtable propBag)
		{
			Hashtable retVal = new Hashtable();
		
			if(propBag.Contains("DesignPoint"))
			{
				retVal.Add("DesignPoint", propBag["DesignPoint"]);
			}

			if(propBag.Contains("TabletBrabeRen"))
			{
				retVal.Add("TabletBrabeRen", propBag["TabletBrabeRen"]);
			}

			if(propBag.Contains("WebAPI"))
			{
				retVal.Add("WebAPI", propBag["WebAPI"]);
			}
			return retVal;
		}

		/// <summary>
		/// Phase87 is the first schema whose Nomenclatures rows are selected by NomenclatureRole.
		/// The methods below call this to decide whether to filter or read by role.
		/// </summary>
		internal static bool HasNomenclatureRole(DBSchemaVersions schemaVersion)
		{
			return schemaVersion >= DBSchemaVersions.Phase87;
		}

		/// <summary>
		/// Collects the TreeID of every window set that has a nomenclature, then passes the tree,
		/// that set and skipIDs to TrimTree. It returns false only when the tree is empty
		/// afterwards and no collected TreeID is 0; otherwise it returns true.
		/// </summary>
		internal static bool PruneNomenclatureProductSearchTree(IDbConnection connection, DataProviderType? providerType, TreeNodeList tree, DBSchemaVersions schemaVersion, System.Collections.Generic.HashSet<int> skipIDs)
		{
			System.Collections.Generic.HashSet<int> wsidSet = new System.Collections.Generic.HashSet<int>();

			using(IDbCommand command = connection.CreateCommand())
			{
			    // A null providerType is treated as the remote case here, so only then are NOLOCK
			    // hints added.
			    string remote = !providerType.HasValue ? " with (NOLOCK)" : string.Empty;

				string query = "select distinct ws.TreeID from Nomenclatures n" + remote + " inner join Windowsets ws" + remote + " on n.WindowSetID = ws.WindowSetID";

				// When roles exist, only nomenclatures with a NULL or 0 role count here. Role 1
				// rows are the ones GetAssessmentNomenclatureProducts reads.
				if(HasNomenclatureRole(schemaVersion))
				{
					query += " where (n.NomenclatureRole is null or n.NomenclatureRole = 0)";
				}

				command.CommandText = query;

				using(IDataReader reader = command.ExecuteReader())
				{
					while(reader.Read())
					{
						wsidSet.Add(Convert.ToInt32(reader[0]));
					}
				}
			}

			TrimTree(tree, wsidSet, skipIDs);

			return tree.Count == 0 && !wsidSet.Contains(0) ? false : true;
		}

		/// <summary>
		/// Builds one AssessmentTQProduct for each nomenclature with role 1, in window set fldOrder
		/// order, each one enabled and with ProductId 0. It returns an empty list when the schema
		/// has no role column.
		/// </summary>
		internal static System.Collections.Generic.List<AssessmentTQProduct> GetAssessmentNomenclatureProducts(IDbConnection Connection, DBSchemaVersions SchemaVersion)
		{
			System.Collections.Generic.List<AssessmentTQProduct> retList = new System.Collections.Generic.List<AssessmentTQProduct>();
			if (HasNomenclatureRole(SchemaVersion))
			{
				using (IDbCommand cmd = Connection.CreateCommand())
				{
					cmd.CommandText = "SELECT N.ID," +
										"N.BackendName," +
										"N.DisplayName," +
										"N.WindowSetID," +
										"WS.Icon," +
										"WS.DISPNAME " +
										"FROM " +
										"Nomenclatures N " +
										"INNER JOIN WindowSets WS ON N.WindowSetID = WS.WindowSetID " +
										"WHERE " +
										"N.NomenclatureRole = 1 " +
										"ORDER BY WS.fldOrder";
					using (IDataReader reader = cmd.ExecuteReader())
					{
						while (reader.Read())
						{
							AssessmentTQProduct wi = new AssessmentTQProduct();
							wi.NomenclatureID = Convert.ToInt32(reader[0]);
							wi.NomenclatureBackendName = reader[1].ToString();
							wi.NomenclatureDisplayName = reader[2].ToString();
							wi.WSID = Convert.ToInt32(reader[3]);
							object value = reader[4];
							// A NULL icon becomes null instead of being cast to a byte array.
							wi.Icon = value == null || value == DBNull.Value ? null : (byte[])value;
							wi.WSDisplayName = reader[5].ToString();
							wi.Enabled = true;
							wi.ProductId = 0;
							retList.Add(wi);
						}
					}
				}
			}
			return retList;
		}

		/// <summary>
		/// Loads a single nomenclature by ID without filtering by role. It returns null when the
		/// schema has no role column or when no row has that ID. Icon and WSDisplayName are left
		/// unset.
		/// </summary>
		internal static AssessmentTQProduct GetAssessmentNomenclatureInfo(int NomenclatureID, IDbConnection Connection, DBSchemaVersions SchemaVersion)
		{
			AssessmentTQProduct retValue = null;
			if (HasNomenclatureRole(SchemaVersion))
			{
				using (IDbCommand cmd = Connection.CreateCommand())
				{
					DBFactory.AddParameterInt32(cmd, "@NomenclatureID", NomenclatureID);
					cmd.CommandText = "SELECT " +
										"ID," +
										"BackendName," +
										"DisplayName," +
										"WindowSetID " +
										"FROM " +
										"Nomenclatures " +
										"WHERE " +
										"ID = @NomenclatureID";
					using (IDataReader reader = cmd.ExecuteReader())
					{
						if (reader.Read())
						{
							retValue = new AssessmentTQProduct();
							retValue.NomenclatureID = Convert.ToInt32(reader[0]);
							retValue.NomenclatureBackendName = reader[1].ToString();
							retValue.NomenclatureDisplayName = reader[2].ToString();
							retValue.WSID = Convert.ToInt32(reader[3]);
							retValue.ProductId = 0;
							retValue.Enabled = true;
						}
					}
				}
			}
			return retValue;
		}

		internal static NomenclatureMappingRuleList GetAllNomenclatureMappingRules(IDbConnection connection, bool remote, DataProviderType? providerType, int versionID, DBSchemaVersions eDBSchemaVersion)
		{
			NomenclatureMappingRuleList nomenclatureMappingRuleList = new NomenclatureMappingRuleList();
			// Indexes the rules by ID. Child rows whose RuleID is not among the loaded rules are
			// ignored. If an ID repeats, the index keeps the last rule while the list keeps both.
			System.Collections.Generic.Dictionary<int, NomenclatureMappingRule> dictMappingsById = new System.Collections.Generic.Dictionary<int, NomenclatureMappingRule>();
			using (IDbCommand command = connection.CreateCommand())
			{
				DBFactory.AddParameterInt32(command, "@VersionID", versionID);
				string query;
				if (remote)
				{
					query = "SELECT ID, NomenclatureQuestionID, NomenclatureAnswerID FROM NomenclatureMappingRules WITH (NOLOCK) WHERE VersionID = @VersionID ORDER BY RuleOrder";
				}
				else
				{
					query = "SELECT ID, NomenclatureQuestionID, NomenclatureAnswerID FROM NomenclatureMappingRules WHERE VersionID = @VersionID ORDER BY RuleOrder";
				}
				command.CommandText = query;
				using (IDataReader rs = command.ExecuteReader())
				{
					while (rs.Read())
					{
						NomenclatureMappingRule rule = new NomenclatureMappingRule();
						rule.ID = Convert.ToInt32(rs.GetValue(0));
						// The rule's own question and answer come from columns 1 and 2, each
						// converted through GetGUID for the provider.
						rule.NomenclatureAnswer = new QAPair(DBFactory.GetGUID(providerType, rs.GetValue(1)), DBFactory.GetGUID(providerType, rs.GetValue(2)));
						nomenclatureMappingRuleList.Add(rule);
						dictMappingsById[rule.ID] = rule;
					}
				}
				// When there are no rules, every child query is skipped, because no child row
				// could be attached.
				if (nomenclatureMappingRuleList.Count > 0)
				{
					if (remote)
					{
						query = "SELECT RuleID, WindowSetID FROM NomenclatureMappingRulesToWindowSets WITH (NOLOCK) WHERE VersionID = @VersionID";
					}
					else
					{
						query = "SELECT RuleID, WindowSetID FROM NomenclatureMappingRulesToWindowSets WHERE VersionID = @VersionID";
					}
					command.CommandText = query;
					using (IDataReader rs = command.ExecuteReader())
					{
						while (rs.Read())
						{
							int ruleId = Convert.ToInt32(rs.GetValue(0));
							NomenclatureMappingRule rule;
							if (dictMappingsById.TryGetValue(ruleId, out rule))
							{
								// Child lists are created on the first matching row. A rule with
								// no rows of a given kind keeps that list null rather than empty.
								if (rule.WindowSetIDs == null)
								{
									rule.WindowSetIDs = new System.Collections.Generic.List<int>();
								}
								rule.WindowSetIDs.Add(Convert.ToInt32(rs.GetValue(1)));
							}
						}
					}
					if (remote)
					{
						query = "SELECT RuleID, TemplateType, TemplateID FROM NomenclatureMappingRulesToTemplates WITH (NOLOCK) WHERE VersionID = @VersionID";
					}
					else
					{
						query = "SELECT RuleID, TemplateType, TemplateID FROM NomenclatureMappingRulesToTemplates WHERE VersionID = @VersionID";
					}
					command.CommandText = query;
					using (IDataReader rs = command.ExecuteReader())
					{
						while (rs.Read())
						{
							int ruleId = Convert.ToInt32(rs.GetValue(0));
							NomenclatureMappingRule rule;
							if (dictMappingsById.TryGetValue(ruleId, out rule))
							{
								int templateType = Convert.ToInt32(rs.GetValue(1));
								int templateId = Convert.ToInt32(rs.GetValue(2));
								// Only Series templates are kept; template rows of any other type
								// are read and dropped.
								if (templateType == (int)NomenclatureTemplateType.Series)
								{
									if (rule.SeriesIDs == null)
									{
										rule.SeriesIDs = new System.Collections.Generic.List<int>();
									}
									rule.SeriesIDs.Add(templateId);
								}
							}
						}
					}
					if (remote)
					{
						query = "SELECT RuleID, QuestionID, AnswerID, GroupID, GroupOrder, QuestionOrder FROM NomenclatureMappingRulesToAnswers WITH (NOLOCK) WHERE VersionID = @VersionID";
					}
					else
					{
						query = "SELECT RuleID, QuestionID, AnswerID, GroupID, GroupOrder, QuestionOrder FROM NomenclatureMappingRulesToAnswers WHERE VersionID = @VersionID";
					}
					command.CommandText = query;
					using (IDataReader rs = command.ExecuteReader())
					{
						while (rs.Read())
						{
							int ruleId = Convert.ToInt32(rs.GetValue(0));
							NomenclatureMappingRule rule;
							if (dictMappingsById.TryGetValue(ruleId, out rule))
							{
								if (rule.WindowAnswers == null)
								{
									rule.WindowAnswers = new QAPairList();
								}
                                // Window answers keep the group ID, the group order and the
                                // question order alongside the pair, and are tagged as window
                                // level.
                                rule.WindowAnswers.Add(new QAPair(DBFactory.GetGUID(providerType, rs.GetValue(1)), DBFactory.GetGUID(providerType, rs.GetValue(2)))
                                                                { GroupID = DBFactory.GetGUID(providerType, rs.GetValue(3)),
                                                                GroupOrder = Convert.ToInt32(rs.GetValue(4)),
                                                                QuestionOrder = Convert.ToInt32(rs.GetValue(5)),
                                                                QuestionLevel = QAPairQuestionLevel.Window});
							}
						}
					}
					// Child tables depend on the schema: wrapping answers from Phase66, layout
					// answers and grille patterns from Phase65, and grille apps from Phase91.
					if (eDBSchemaVersion >= DBSchemaVersions.Phase66)
					{
						if (remote)
						{
							query = "SELECT RuleID, QuestionID, AnswerID, GroupID, GroupOrder, QuestionOrder FROM NomenclatureMappingRulesToWrappingAnswers WITH (NOLOCK) WHERE VersionID = @VersionID";
						}
						else
						{
							query = "SELECT RuleID, QuestionID, AnswerID, GroupID, GroupOrder, QuestionOrder FROM NomenclatureMappingRulesToWrappingAnswers WHERE VersionID = @VersionID";
						}
						command.CommandText = query;
						using (IDataReader rs = command.ExecuteReader())
						{
							while (rs.Read())
							{
								int ruleId = Convert.ToInt32(rs.GetValue(0));
								NomenclatureMappingRule rule;
								if (dictMappingsById.TryGetValue(ruleId, out rule))
								{
									if (rule.WrappingAnswers == null)
									{
										rule.WrappingAnswers = new QAPairList();
									}
                                    rule.WrappingAnswers.Add(new QAPair(DBFactory.GetGUID(providerType, rs.GetValue(1)), DBFactory.GetGUID(providerType, rs.GetValue(2)))
                                                                    { GroupID = DBFactory.GetGUID(providerType, rs.GetValue(3)),
                                                                    GroupOrder = Convert.ToInt32(rs.GetValue(4)),
                                                                    QuestionOrder = Convert.ToInt32(rs.GetValue(5)),
                                                                    QuestionLevel = QAPairQuestionLevel.Wrapping});
								}
							}
						}
					}
					if (eDBSchemaVersion >= DBSchemaVersions.Phase65)
					{
						if (remote)
						{
							query = "SELECT RuleID, QuestionID, AnswerID FROM NomenclatureMappingRulesToLayoutAnswers WITH (NOLOCK) WHERE VersionID = @VersionID";
						}
						else
						{
							query = "SELECT RuleID, QuestionID, AnswerID FROM NomenclatureMappingRulesToLayoutAnswers WHERE VersionID = @VersionID";
						}
						command.CommandText = query;
						using (IDataReader rs = command.ExecuteReader())
						{
							while (rs.Read())
							{
								int ruleId = Convert.ToInt32(rs.GetValue(0));
								NomenclatureMappingRule rule;
								if (dictMappingsById.TryGetValue(ruleId, out rule))
								{
									if (rule.LayoutAnswers == null)
									{
										rule.LayoutAnswers = new QAPairList();
									}
									// Layout answers carry only the question and the answer, with
									// no group or order values.
									rule.LayoutAnswers.Add(new QAPair(DBFactory.GetGUID(providerType, rs.GetValue(1)), DBFactory.GetGUID(providerType, rs.GetValue(2)))
                                                                    { QuestionLevel = QAPairQuestionLevel.Layout });
								}
							}
						}
						if (remote)
						{
							query = "SELECT RuleID, GrillePatternID FROM NomenclatureMappingRulesToGrillePatterns WITH (NOLOCK) WHERE VersionID = @VersionID";
						}
						else
						{
							query = "SELECT RuleID, GrillePatternID FROM NomenclatureMappingRulesToGrillePatterns WHERE VersionID = @VersionID";
						}
						command.CommandText = query;
						using (IDataReader rs = command.ExecuteReader())
						{
							while (rs.Read())
							{
								int ruleId = Convert.ToInt32(rs.GetValue(0));
								NomenclatureMappingRule rule;
								if (dictMappingsById.TryGetValue(ruleId, out rule))
								{
									// A rule holds a single grille pattern, so when several rows
									// share a RuleID the last one read wins.
									rule.GrillePatternAnswer = Convert.ToInt32(rs.GetValue(1));
								}
							}
						}
					}
					if (eDBSchemaVersion >= DBSchemaVersions.Phase91)
					{
						if (remote)
						{
							query = "SELECT RuleID, GrilleAppID FROM NomenclatureMappingRulesToGrilleApps WITH (NOLOCK) WHERE VersionID = @VersionID";
						}
						else
						{
							query = "SELECT RuleID, GrilleAppID FROM NomenclatureMappingRulesToGrilleApps WHERE VersionID = @VersionID";
						}
						command.CommandText = query;
						using (IDataReader rs = command.ExecuteReader())
						{
							while (rs.Read())
							{
								int ruleId = Convert.ToInt32(rs.GetValue(0));
								NomenclatureMappingRule rule;
								if (dictMappingsById.TryGetValue(ruleId, out rule))
								{
									// The same last-row-wins rule applies to the single grille app
									// value.
									rule.GrilleAppAnswer = Convert.ToInt32(rs.GetValue(1));
								}
							}
						}
					}
				}
			}
			return nomenclatureMappingRuleList;
		}

		/// <summary>
		/// Finds the window sets of a version that match every question and answer pair in
		/// questionCriteria, skipping any window set in lFilteredWindowsCache. matchCount counts
		/// the surviving rows in both modes. In countOnly mode the list stays empty and the query
		/// reads only IDs, without sorting.
		/// </summary>
		internal static NomenclatureSearchResultList RunNomenclatureSearch(IDbConnection connection, bool remote, DataProviderType? providerType, int versionID, QAPairList questionCriteria, bool countOnly, out int matchCount, ClientInfo client, clsUser user, WebConfiguratorContext currentContext, DBSchemaVersions dbSchema, 
																			ref System.Collections.Generic.HashSet<int> lFilteredWindowsCache, CentralizedProductFilterRuleSet crpfRules, 
																			bool EnableTranslator, Translator Translator, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
		{
			// The exclusion set is computed once and written back through ref, so a caller that
			// keeps it avoids recomputing it on later searches. A non-null set that is passed in
			// is used as it is.
			if (lFilteredWindowsCache == null)
			{
				lFilteredWindowsCache = GetFilteredWindowsets(new FENMERO.ParadigmSqlRetry.OnDemandConnection(connection), providerType, client, user, currentContext, dbSchema, cache, cacheSettings, crpfRules);
			}
			matchCount = 0;
			NomenclatureSearchResultList returnList = new NomenclatureSearchResultList();
			using (IDbCommand command = connection.CreateCommand())
			{
				DBFactory.AddParameterInt32(command, "@VID", versionID);
				string nolockText = remote ? " WITH (NOLOCK)" : string.Empty;
				string topText = string.Empty;
				string limitText = string.Empty;
				string columnList = countOnly ? " ws.WindowSetID" : " ws.WindowSetID, ws.Name, vws.ProductDescription";
				string orderBy = countOnly ? string.Empty : " order by ws.Name";
				// The capacity is only an estimate of the final length: a base of 250 characters
				// plus about 230 per criterion.
				System.Text.StringBuilder commandTextBldr = new System.Text.StringBuilder(250 + (questionCriteria.Count * 230) + topText.Length + limitText.Length + columnList.Length + orderBy.Length);
				commandTextBldr.Append("select").Append(topText).Append(columnList).Append(" from WindowSets ws").AppendLine(nolockText);
				commandTextBldr.Append(" inner join NomenclatureVersionsToWindowSets vws").Append(nolockText).AppendLine(" on ws.WindowSetID = vws.WindowSetID");
				commandTextBldr.Append(" where vws.VersionID = @VID");
				// Each pair adds an IN subquery with its own alias and parameters, so the criteria
				// combine with AND. For two pairs the text gains naws0 with @Q0 and @A0, then
				// naws1 with @Q1 and @A1, and a window set must have both answers in that version.
				for (int i = 0; i < questionCriteria.Count; ++i)
				{
					QAPair pair = questionCriteria[i];
					string iAsString = i.ToString();
					string subTableAlias = "naws" + iAsString;
					string questionParamName = "@Q" + iAsString;
					string answerParamName = "@A" + iAsString;
					DBFactory.AddParameterGuid(command, questionParamName, pair.QuestionID, providerType); 
					DBFactory.AddParameterGuid(command, answerParamName, pair.AnswerID, providerType); 
					commandTextBldr.AppendLine();
					commandTextBldr.Append(" and ws.WindowSetID in (");
					commandTextBldr.Append("select ").Append(subTableAlias).Append(".WindowSetID");
					commandTextBldr.Append(" from NomenclatureAnswersToWindowSets ").Append(subTableAlias).Append(nolockText);
					commandTextBldr.Append(" where ").Append(subTableAlias).Append(".VersionID = @VID");
					commandTextBldr.Append(" and ").Append(subTableAlias).Append(".NomenclatureQuestionID = ").Append(questionParamName);
					commandTextBldr.Append(" and ").Append(subTableAlias).Append(".NomenclatureAnswerID = ").Append(answerParamName);
					commandTextBldr.Append(")");
				}
				commandTextBldr.AppendLine();
				commandTextBldr.Append(orderBy).Append(limitText);
				command.CommandText = commandTextBldr.ToString();

				using (IDataReader rs = command.ExecuteReader())
				{
					while (rs.Read())
					{
						int wsID = Convert.ToInt32(rs[0]);
						// Window sets in the exclusion set are neither counted nor returned.
						if (!lFilteredWindowsCache.Contains(wsID))
						{
							++matchCount;
							if (!countOnly)
							{
								// The name is translated with the window set ID as its key. The
								// description is translated with the key "versionID_wsID"; for
								// example, version 12 and window set 345 give "12_345".
								returnList.Add(new NomenclatureSearchResult()
								{
									WindowSetID = wsID,
									WindowSetName = Translate(rs.GetString(1), TranslationTables.WindowSets, wsID.ToString(), "Name", EnableTranslator, Translator),
									Description = rs.IsDBNull(2) ? null : Translate(rs.GetString(2), TranslationTables.NomenclatureVersionsToWindowSets, string.Format("{0}_{1}", versionID, wsID), "ProductDescription", EnableTranslator, Translator)
								});
							}
						}
					}
				}
			}
			return returnList;
		}

        /// <summary>
        /// Returns the first effective version, as of the given version's EffectiveFrom, whose
        /// nomenclature backend name matches; it returns null when none matches.
        /// </summary>
        private static NomenclatureVersion GetNomenclatureVersionForBackendName(IDbConnection connection, bool remote, DBSchemaVersions schemaVersion, NomenclatureVersion nomenclatureVersion)
        {
            return GetEffectiveNomenclatureVersions(connection, remote, schemaVersion, nomenclatureVersion.EffectiveFrom, true).FirstOrDefault(o => o.NomenclatureBackendName == nomenclatureVersion.NomenclatureBackendName);
        }

		/// <summary>
		/// Resolves the ID of a version row named by the effective version's VersionBackendName.
		/// Only versions with at least one answer-to-window-set row count. It returns 0 when no
		/// effective version matches or no such row exists.
		/// </summary>
		internal static int GetNomenclatureVersionID(IDbConnection connection, bool remote, DBSchemaVersions schemaVersion, NomenclatureVersion nomenclatureVersion)
		{
            NomenclatureVersion efVersion = GetNomenclatureVersionForBackendName(connection, remote, schemaVersion, nomenclatureVersion);

            if (efVersion != null)
			{
				using (IDbCommand command = connection.CreateCommand())
				{
                    DBFactory.AddParameterAnsiString(command, "@BackendName", efVersion.VersionBackendName, LocalDataAccessConstants.DEFAULT_STRING_SIZE_50, LocalDataAccessConstants.DEFAULT_STRING_FIX_SIZE_FALSE);

					string queryText;
                    if (remote)
                    {
						queryText = "SELECT nv.ID FROM NomenclatureVersions nv WITH (NOLOCK) WHERE BackendName = @BackendName AND EXISTS (SELECT 1 FROM NomenclatureAnswersToWindowSets naws WITH (NOLOCK) WHERE naws.VersionID = nv.ID)";
                    }
					else
					{
						queryText = "SELECT nv.ID FROM NomenclatureVersions nv WHERE BackendName = @BackendName AND EXISTS (SELECT 1 FROM NomenclatureAnswersToWindowSets naws WHERE naws.VersionID = nv.ID)";
					}
					command.CommandText = queryText;
					object res = command.ExecuteScalar();
					// ExecuteScalar yields null when there are no rows and DBNull when the ID is
					// NULL, and both fall through to 0. If several versions share the name, no
					// ordering fixes which ID is returned.
					if (res != null && res != DBNull.Value)
					{
						return Convert.ToInt32(res);
					}
				}
			}
            return 0;
		}

		/// <summary>
		/// Returns true when the version links at least one row to the window set; only the
		/// existence of a first row is checked.
		/// </summary>
		internal static bool DoesNomenclatureVersionsToWindowSetsContainWSID(IDbConnection connection, bool remote, int versionID, int wsid)
		{
			bool result = false;
			using (IDbCommand command = connection.CreateCommand())
			{
				DBFactory.AddParameterInt32(command, "@WSID", wsid);
				DBFactory.AddParameterInt32(command, "@VersionID", versionID);
				string query;
				if (remote)
				{
					query = "SELECT 1 FROM NomenclatureVersionsToWindowSets WITH (NOLOCK) WHERE WindowSetID = @WSID AND VersionID = @VersionID";
				}
				else
				{
					query = "SELECT 1 FROM NomenclatureVersionsToWindowSets WHERE WindowSetID = @WSID AND VersionID = @VersionID";
				}
				command.CommandText = query;
				using (IDataReader rs = command.ExecuteReader())
				{
					if (rs.Read())
					{
						result = true;
					}
				}
			}
			return result;
		}
	}
	#endregion
}
