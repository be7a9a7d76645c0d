/*
 * Builds and runs a parameterized lookup of NFRC rating rows from a set of search fields, and
 * separately reads call size grid headers and per-window or per-windowset flags. The lookup first
 * settles which ratings table to query (release, staging, or the NFRCRatings table). For release
 * and staging it also loads manufacturer and IA code id maps into the column mappings object the
 * caller passes by ref, so later calls reuse them. Each search field then adds parameters, WHERE
 * conditions and sometimes joins; the SELECT list is built to match, and rows are read back by
 * position in that same order. Rows whose CPD or ratings differ mark the result ambiguous, and the
 * entry limit decides whether that yields null or a capped list. The call size grid methods query
 * only when the schema version is at least _00077_FallenSpirits, and otherwise return an empty
 * dictionary or false.
 */
using System.Text;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using TormeVex;
using System.Data.OleDb;
using System.Globalization;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {

		/// <summary>
		/// Returns null when no rows match, when any search field is malformed or cannot be mapped
		/// to an id, or when results disagree and ReturnAmbiguousEntriesLimit is 0 or less.
		/// Otherwise it returns the matching entries, with Ambiguous set when they disagree.
		/// NFRCRatingsDynamicColumns is filled when passed as null and should be handed back on
		/// later calls, so that table detection and id map loading are not repeated.
		/// </summary>
		internal static List<NFRCAnswerValues> GetNFRCRatingsValuesFromDatabase(IDbConnection connection, Dictionary<NFRCFields, NFRCFieldInfo> dFields, ref NFRCRatingsDynamicTableColumnMappings NFRCRatingsDynamicColumns, bool RemoteMode, int ReturnAmbiguousEntriesLimit, out bool Ambiguous, int pkVersion)
		{
			Ambiguous = false;
			// Stays null until the first row is read, so a query with no matches returns null
			// rather than an empty list.
			List<NFRCAnswerValues> returnValues = null;
			NFRCAnswerValues r = new NFRCAnswerValues();
			// A limit of 0 or less means any ambiguity makes the method return null; a positive
			// limit lets up to that many entries come back instead.
			bool returnAmbi = ReturnAmbiguousEntriesLimit > 0;

			// Detection and map loading happen only when the caller passes null; a non-null
			// mappings object is used as is, including its table type and dictionaries.
			if (NFRCRatingsDynamicColumns == null)
			{
				// OleDb connections skip table detection entirely and use the parameterless
				// mappings.
				if (connection is OleDbConnection)
					NFRCRatingsDynamicColumns = new NFRCRatingsDynamicTableColumnMappings();
				else
				{
					bool speculativeCPD = RemoteMode && pkVersion < 0;//hack put here since PK versions have negative value while project pk version is default at 0 
					bool releaseExists = DoesTableExist(connection, "dbo", "NFRCRatingsRelease");
					bool releaseHasData = false;
					if (releaseExists)
						releaseHasData = TableHasData(connection, "dbo", "NFRCRatingsRelease");
					bool stagingExists = DoesTableExist(connection, "dbo", "NFRCRatingsStaging");
					bool stagingHasData = false;
					if (stagingExists)
						stagingHasData = TableHasData(connection, "dbo", "NFRCRatingsStaging");
					// Outside remote mode the release table is used whenever it exists, even if it
					// is empty. In remote mode a negative pkVersion prefers staging and otherwise
					// release, and each is chosen only when it holds rows; when neither qualifies,
					// the parameterless mappings are used.
					if (!RemoteMode && releaseExists)
						NFRCRatingsDynamicColumns = new NFRCRatingsDynamicTableColumnMappings(GetTableColumns(connection, "dbo", "NFRCRatingsRelease"), NFRCRatingsTableTypes.NFRCRatingsRelease);
					else if (speculativeCPD && stagingExists && stagingHasData)
						NFRCRatingsDynamicColumns = new NFRCRatingsDynamicTableColumnMappings(GetTableColumns(connection, "dbo", "NFRCRatingsStaging"), NFRCRatingsTableTypes.NFRCRatingsStaging);
					else if (!speculativeCPD && releaseExists && releaseHasData)
						NFRCRatingsDynamicColumns = new NFRCRatingsDynamicTableColumnMappings(GetTableColumns(connection, "dbo", "NFRCRatingsRelease"), NFRCRatingsTableTypes.NFRCRatingsRelease);
					else
						NFRCRatingsDynamicColumns = new NFRCRatingsDynamicTableColumnMappings();
				}
				// Release and staging rows store manufacturer identifiers and IA codes as integer
				// ids. Both forward (text to id) and reverse (id to text) maps are loaded here for
				// the search cases and result building below. If a text or id appears twice, the
				// later row overwrites the earlier one in that map.
				if (NFRCRatingsDynamicColumns.NFRCRatingsTableType == NFRCRatingsTableTypes.NFRCRatingsRelease ||
					NFRCRatingsDynamicColumns.NFRCRatingsTableType == NFRCRatingsTableTypes.NFRCRatingsStaging)
				{
					NFRCRatingsDynamicColumns.CPDManufacturerIdentifierMapping = new Dictionary<string, int>();
					NFRCRatingsDynamicColumns.CPDManufacturerIdentifierReverseMapping = new Dictionary<int, string>();
					using (IDbCommand cmd = connection.CreateCommand())
					{
						cmd.CommandText = "SELECT CPDManufacturerIdentifier,ID FROM NFRCRatingsUniqueCPDManufacturerIdentifier";
						using (IDataReader reader = cmd.ExecuteReader())
						{
							while (reader.Read())
							{
								string manufacturerIdentifier = reader[0].ToString();
								int ID = Convert.ToInt32(reader[1]);
								NFRCRatingsDynamicColumns.CPDManufacturerIdentifierMapping[manufacturerIdentifier] = ID;
								NFRCRatingsDynamicColumns.CPDManufacturerIdentifierReverseMapping[ID] = manufacturerIdentifier;
							}
						}
					}
					NFRCRatingsDynamicColumns.CPDIACodeMapping = new Dictionary<string, int>();
					NFRCRatingsDynamicColumns.CPDIACodeReverseMapping = new Dictionary<int, string>();
					using (IDbCommand cmd = connection.CreateCommand())
					{
						cmd.CommandText = "SELECT CPDIACode,ID FROM NFRCRatingsUniqueCPDIACode";
						using (IDataReader reader = cmd.ExecuteReader())
						{
							while (reader.Read())
							{
								string iaCode = reader[0].ToString();
								int ID = Convert.ToInt32(reader[1]);
								NFRCRatingsDynamicColumns.CPDIACodeMapping[iaCode] = ID;
								NFRCRatingsDynamicColumns.CPDIACodeReverseMapping[ID] = iaCode;
							}
						}
					}
				}
			}

			// The table type reported by the mappings picks the branches below; None sends the
			// query to the NFRCRatings branches, which filter on field names directly and read
			// results by fixed ordinals.
			NFRCRatingsTableTypes NFRCTable = NFRCRatingsDynamicColumns.NFRCRatingsTableType;
			bool NFRCRatingsTableExists = NFRCTable != NFRCRatingsTableTypes.None;
			StringBuilder selectFields = new StringBuilder();
			List<string> whereClauses = new List<string>();
			List<string> joinsAndTables = new List<string>();

			// These hold the manufacturer identifier and IA code, as text and as ids, once any
			// search field supplies them. Several fields may set them, and they must agree. After
			// the loop, whichever is still unset is joined and selected from its lookup table
			// instead.
			string CPDManufacturerIdentifier = string.Empty;
			string CPDIACode = string.Empty;
			bool noCPDManufacturerIdentifier = false;
			bool noCPDIACode = false;
			bool noCPDManufacturerID = false;
			bool noCPDIAID = false;
			int CPDManufacturerID = 0;
			int CPDIAID = 0;

			using (IDbCommand cmd = connection.CreateCommand())
			{
				if (NFRCRatingsTableExists)
				{
					string NFRCRatings = NFRCTable.ToString();
					joinsAndTables.Add("FROM " + NFRCRatings + " NR" + (RemoteMode ? " WITH (NOLOCK)" : string.Empty));
					foreach (KeyValuePair<NFRCFields, NFRCFieldInfo> dField in dFields)
					{
						NFRCFields nfrcF = dField.Key;
						NFRCFieldInfo nfrcFieldInfo = dField.Value;
						string id = nfrcFieldInfo.ID;
						int idValue = 0;
						// A non-empty ID that is not an integer rejects the whole search; an empty
						// or null ID leaves idValue at 0, which the cases below treat as no id
						// given.
						if (!string.IsNullOrEmpty(id) && !int.TryParse(id, out idValue))
							return null;
						string nfrcVal = nfrcFieldInfo.Value;
						switch (nfrcF)
						{
							#region CPD-1-AA-12345-67890
							case NFRCFields.CPD:
								{
									string[] cpdParts = nfrcVal.Split('-');
									if (cpdParts.Length < 4 || cpdParts.Length > 5)
										return null;
									int prodLine;
									if (!int.TryParse(cpdParts[2], out prodLine))
										return null;
									int prodNum;
									if (!int.TryParse(cpdParts[3], out prodNum))
										return null;
									int prodIndex = 0;
									if (cpdParts.Length == 5 && !int.TryParse(cpdParts[4], out prodIndex))
										return null;
									string manufID = cpdParts[0];
									// The manufacturer identifier and IA code must equal any value
									// an earlier field already set. The comparison is ordinal and
									// case-sensitive, so a differing value returns null. The text
									// must also be in the map loaded above so it can be turned
									// into its integer id.
									if (string.IsNullOrEmpty(CPDManufacturerIdentifier))
										CPDManufacturerIdentifier = manufID;
									else if (!string.Equals(manufID, CPDManufacturerIdentifier))
										return null;
									if (!NFRCRatingsDynamicColumns.CPDManufacturerIdentifierMapping.TryGetValue(CPDManufacturerIdentifier, out CPDManufacturerID))
										return null;
									string iac = cpdParts[1];
									if (string.IsNullOrEmpty(CPDIACode))
										CPDIACode = iac;
									else if (!string.Equals(iac, CPDIACode))
										return null;
									if (!NFRCRatingsDynamicColumns.CPDIACodeMapping.TryGetValue(CPDIACode, out CPDIAID))
										return null;
									// Parameter names carry the CPDNumber prefix so they do not
									// collide with those of the CPDProductLine or single-component
									// cases when those fields are also supplied.
									IDbDataParameter parameter;
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDNumberCPDManufacturerIdentifierID";
									parameter.Value = CPDManufacturerID;
									cmd.Parameters.Add(parameter);
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDNumberCPDIACodeID";
									parameter.Value = CPDIAID;
									cmd.Parameters.Add(parameter);
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDNumberCPDProductLineNumber";
									parameter.Value = prodLine;
									cmd.Parameters.Add(parameter);
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDNumberCPDProductNumber";
									parameter.Value = prodNum;
									cmd.Parameters.Add(parameter);
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDNumberCPDProductIndex";
									parameter.Value = prodIndex;
									cmd.Parameters.Add(parameter);
									whereClauses.Add("(NR.CPDManufacturerIdentifierID = @CPDNumberCPDManufacturerIdentifierID AND NR.CPDIACodeID = @CPDNumberCPDIACodeID AND NR.CPDProductLineNumber = @CPDNumberCPDProductLineNumber AND NR.CPDProductNumber = @CPDNumberCPDProductNumber AND NR.CPDProductIndex = @CPDNumberCPDProductIndex)");
									break;
								} 
							#endregion CPD-1-AA-12345-67890

							#region CPDProductLine-1-AA-12345
							case NFRCFields.CPDProductLine:
								{
									// A product line value has exactly three parts: manufacturer
									// identifier, IA code and product line number, as in
									// 'AB-CD-12'.
									string[] cpdParts = nfrcVal.Split('-');
									if (cpdParts.Length != 3)
										return null;
									int prodLine;
									if (!int.TryParse(cpdParts[2], out prodLine))
										return null;
									string manufID = cpdParts[0];
									if (string.IsNullOrEmpty(CPDManufacturerIdentifier))
										CPDManufacturerIdentifier = manufID;
									else if (!string.Equals(manufID, CPDManufacturerIdentifier))
										return null;
									if (!NFRCRatingsDynamicColumns.CPDManufacturerIdentifierMapping.TryGetValue(CPDManufacturerIdentifier, out CPDManufacturerID))
										return null;
									string iac = cpdParts[1];
									if (string.IsNullOrEmpty(CPDIACode))
										CPDIACode = iac;
									else if (!string.Equals(iac, CPDIACode))
										return null;
									if (!NFRCRatingsDynamicColumns.CPDIACodeMapping.TryGetValue(CPDIACode, out CPDIAID))
										return null;
									IDbDataParameter parameter;
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDProductLineCPDManufacturerIdentifierID";
									parameter.Value = CPDManufacturerID;
									cmd.Parameters.Add(parameter);
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDProductLineCPDIACodeID";
									parameter.Value = CPDIAID;
									cmd.Parameters.Add(parameter);
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDProductLineCPDProductLineNumber";
									parameter.Value = prodLine;
									cmd.Parameters.Add(parameter);
									whereClauses.Add("(NR.CPDManufacturerIdentifierID = @CPDProductLineCPDManufacturerIdentifierID AND NR.CPDIACodeID = @CPDProductLineCPDIACodeID AND NR.CPDProductLineNumber = @CPDProductLineCPDProductLineNumber)");
									break;
								} 
							#endregion CPDProductLine-1-AA-12345

							#region ManufacturerIdentifier
							case NFRCFields.CPDManufacturerIdentifierString:
								{
									string manufID;
									// A positive ID is used directly and translated back to text
									// through the reverse map; with no ID, the text in Value is
									// translated to an id. Either way both text and id are known
									// afterwards, so no manufacturer lookup join is added later.
									if (idValue > 0)
									{
										CPDManufacturerID = idValue;
										if (!NFRCRatingsDynamicColumns.CPDManufacturerIdentifierReverseMapping.TryGetValue(idValue, out manufID))
											return null;
									}
									else if (!NFRCRatingsDynamicColumns.CPDManufacturerIdentifierMapping.TryGetValue(nfrcVal, out CPDManufacturerID))
										return null;
									else
										manufID = nfrcVal;
									if (string.IsNullOrEmpty(CPDManufacturerIdentifier))
										CPDManufacturerIdentifier = manufID;
									else if (!string.Equals(CPDManufacturerIdentifier, manufID))
										return null;
									IDbDataParameter parameter;
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDManufacturerIdentifierID";
									parameter.Value = CPDManufacturerID;
									cmd.Parameters.Add(parameter);
									whereClauses.Add("(NR.CPDManufacturerIdentifierID = @CPDManufacturerIdentifierID)");
									break;
								} 
							#endregion ManufacturerIdentifier

							#region IACode
							case NFRCFields.CPDIACodeString:
								{
									string iac;
									// Works like the manufacturer case: a positive ID must exist
									// in the reverse map, otherwise the text Value must exist in
									// the forward map.
									if (idValue > 0)
									{
										CPDIAID = idValue;
										if (!NFRCRatingsDynamicColumns.CPDIACodeReverseMapping.TryGetValue(idValue, out iac))
											return null;
									}
									else if (!NFRCRatingsDynamicColumns.CPDIACodeMapping.TryGetValue(nfrcVal, out CPDIAID))
										return null;
									else
										iac = nfrcVal;
									if (string.IsNullOrEmpty(CPDIACode))
										CPDIACode = iac;
									else if (!string.Equals(CPDIACode, iac))
										return null;
									IDbDataParameter parameter;
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDIACodeID";
									parameter.Value = CPDIAID;
									cmd.Parameters.Add(parameter);
									whereClauses.Add("(NR.CPDIACodeID = @CPDIACodeID)");
									break;
								} 
							#endregion IACode

							#region ProductLineNumber
							case NFRCFields.CPDProductLineNumber:
								{
									int prodLine;
									// Product line, product number, product index and GRPID each
									// must parse as an integer, otherwise the whole search returns
									// null.
									if (!int.TryParse(nfrcVal, out prodLine))
										return null;
									IDbDataParameter parameter;
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDProductLineNumber";
									parameter.Value = prodLine;
									cmd.Parameters.Add(parameter);
									whereClauses.Add("(NR.CPDProductLineNumber = @CPDProductLineNumber)");
									break;
								}
							#endregion ProductLineNumber

							#region ProductNumber
							case NFRCFields.CPDProductNumber:
								{
									int prodNum;
									if (!int.TryParse(nfrcVal, out prodNum))
										return null;
									IDbDataParameter parameter;
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDProductNumber";
									parameter.Value = prodNum;
									cmd.Parameters.Add(parameter);
									whereClauses.Add("(NR.CPDProductNumber = @CPDProductNumber)");
									break;
								}
							#endregion ProductNumber

							#region ProductIndex
							case NFRCFields.CPDProductIndex:
								{
									int prodIndex;
									if (!int.TryParse(nfrcVal, out prodIndex))
										return null;
									IDbDataParameter parameter;
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@CPDProductIndex";
									parameter.Value = prodIndex;
									cmd.Parameters.Add(parameter);
									whereClauses.Add("(NR.CPDProductIndex = @CPDProductIndex)");
									break;
								}
							#endregion ProductIndex

							#region GRPID
							case NFRCFields.GRPID:
								{
									int grpid;
									if (!int.TryParse(nfrcVal, out grpid))
										return null;
									IDbDataParameter parameter;
									parameter = cmd.CreateParameter();
									parameter.ParameterName = "@GRPID";
									parameter.Value = grpid;
									cmd.Parameters.Add(parameter);
									whereClauses.Add("(NR.GRPID = @GRPID)");
									break;
								}
							#endregion GRPID

							default:
								{
									string columnName;
									// Other fields search only through a column the mappings know
									// for them, and the column name's prefix or suffix picks how
									// the value is matched. A mapped name that fits no branch
									// throws. An unmapped field is skipped only when its ID and
									// Value are both null; otherwise it returns null.
									if (NFRCRatingsDynamicColumns.TypeToNameMapping.TryGetValue(nfrcF, out columnName))
									{
										// OUTPUT columns hold results and cannot be searched. A
										// field whose ID and Value are both null matches rows
										// where the column is NULL.
										if (columnName.StartsWith("OUTPUT"))
											return null;
										else if (id == null && nfrcVal == null)
											whereClauses.Add("(NR." + columnName + " IS NULL)");
										else if (columnName.EndsWith("DEC"))
										{
											decimal decVal;
											IDbDataParameter parameter;
											// DEC columns hold the number scaled by 100000000 as
											// an integer, so the parsed value is scaled the same
											// way: '0.25' becomes 25000000. A product too large
											// for a long makes Convert.ToInt64 throw, which
											// returns null. Digits beyond the eighth decimal place
											// are rounded to the nearest integer.
											if (decimal.TryParse(nfrcVal, NumberStyles.Float, CultureInfo.InvariantCulture, out decVal))
											{
												parameter = cmd.CreateParameter();
												parameter.ParameterName = "@" + columnName;
												long longDecVal;
												try
												{
													longDecVal = Convert.ToInt64((decVal * 100000000));
												}
												catch
												{
													return null;
												}
												parameter.Value = longDecVal;
												cmd.Parameters.Add(parameter);
												whereClauses.Add("(NR." + columnName + " = @" + columnName + ")");
											}
											else
												return null;
										}
										else if (columnName.EndsWith("ID"))
										{
											// With a positive ID the column is compared with it
											// directly; otherwise the text Value is matched
											// through an inner join on the column's lookup table.
											if (idValue > 0)
											{
												IDbDataParameter parameter = cmd.CreateParameter();
												parameter.ParameterName = "@" + columnName;
												parameter.Value = idValue;
												cmd.Parameters.Add(parameter);
												whereClauses.Add("(NR." + columnName + " = @" + columnName + ")");
											}
											else
											{
												// The lookup table name drops the trailing ID and
												// any trailing digits, except for EXTRACODE columns,
												// which keep their digits. For example FRAME2ID
												// gives alias UnqFRAME2, joined to
												// NFRCRatingsUniqueFRAME and compared on its FRAME
												// column. FRAME1ID and FRAME2ID therefore share one
												// table under different aliases and parameter names.
												string traitStr = columnName.Substring(0, columnName.Length - 2);
												string dataColumn = traitStr;
												if (!dataColumn.StartsWith("EXTRACODE"))
												{
													while (Char.IsDigit(dataColumn[dataColumn.Length - 1]))
													{
														dataColumn = dataColumn.Substring(0, dataColumn.Length - 1);
													}
												}
												string tableAlias = "Unq" + traitStr;
												joinsAndTables.Add("INNER JOIN NFRCRatingsUnique" + dataColumn + " " + tableAlias + (RemoteMode ? " WITH (NOLOCK)" : string.Empty) + " ON NR." + columnName + " = " + tableAlias + ".ID");
												IDbDataParameter parameter = cmd.CreateParameter();
												parameter.ParameterName = "@" + traitStr;
												parameter.Value = nfrcVal;
												cmd.Parameters.Add(parameter);
												whereClauses.Add("(" + tableAlias + "." + dataColumn + " = @" + traitStr + ")");
											}
										}
										else if (columnName.StartsWith("PANE") && columnName.Length == 5)
										{
											// Only five-character names starting with PANE reach
											// this branch, and their value must parse as an
											// integer.
											int paneInt;
											if (!int.TryParse(nfrcVal, out paneInt))
												return null;
											IDbDataParameter parameter = cmd.CreateParameter();
											parameter.ParameterName = "@" + columnName;
											parameter.Value = paneInt;
											cmd.Parameters.Add(parameter);
											whereClauses.Add("(NR." + columnName + " = @" + columnName + ")");
										}
										else
											throw new Exception("Invalid NFRC column");
									}
									else if (nfrcVal != null || id != null)
										return null;
								}
								break;
						}
					}
					// A missing text or a non-positive id means the search did not fix it, so its
					// lookup table is joined to resolve it per row. The same flags decide below
					// which lookup columns are selected and read.
					noCPDManufacturerIdentifier = string.IsNullOrEmpty(CPDManufacturerIdentifier);
					noCPDManufacturerID = CPDManufacturerID <= 0;
					noCPDIACode = string.IsNullOrEmpty(CPDIACode);
					noCPDIAID = CPDIAID <= 0;
					if (noCPDManufacturerIdentifier || noCPDManufacturerID)
					{
						joinsAndTables.Add("INNER JOIN NFRCRatingsUniqueCPDManufacturerIdentifier CPDMI" + (RemoteMode ? " WITH (NOLOCK)" : string.Empty) + " ON NR.CPDManufacturerIdentifierID = CPDMI.ID");
					}
					if (noCPDIACode || noCPDIAID)
					{
						joinsAndTables.Add("INNER JOIN NFRCRatingsUniqueCPDIACode CPDIAC" + (RemoteMode ? " WITH (NOLOCK)" : string.Empty) + " ON NR.CPDIACodeID = CPDIAC.ID");
					}
				}
				else //NFRCRatings Table
				{
					// Each field filters a column and a parameter that are both named after the
					// enum value, with Value passed unconverted.
					joinsAndTables.Add("FROM NFRCRatings" + (RemoteMode ? " WITH (NOLOCK)" : string.Empty));

					#region Add Where Clauses and Sql Params to search values
					foreach (KeyValuePair<NFRCFields, NFRCFieldInfo> dField in dFields)
					{
						NFRCFields nfrcF = dField.Key;
						NFRCFieldInfo nfrcF1 = dField.Value;

						// Fields in the enum range that begins at CPDManufacturerIdentifierString
						// are skipped and never filter this table.
						if (nfrcF >= NFRCFields.CPDManufacturerIdentifierString && nfrcF <= NFRCFields.CPDManufacturerIdentifierString + 17)
						{
							continue;
						}
						string nfrcFieldName = nfrcF.ToString();

						// Where Clause on each of the NFRC parameters (NFRCFields Enums that have a Value)
						whereClauses.Add("(" + nfrcFieldName + " = @" + nfrcFieldName + ")");

						// Add each SQL Parameter with value for each NFRC Field Enum
						IDbDataParameter parameter1 = cmd.CreateParameter();
						parameter1.ParameterName = nfrcFieldName;
						parameter1.Value = nfrcF1.Value;
						cmd.Parameters.Add(parameter1);
					}
					#endregion Add Where Clauses and Sql Params to search values
				}

				#region Add Select Clauses and other support Joins based on the table result columns
				if (NFRCRatingsTableExists)
				{
					// The column order built here is the order the reader loop consumes by index.
					// It runs: optional manufacturer identifier and IA code text, the fixed
					// product and output columns, optional OutputExtraFields, then optional
					// manufacturer and IA code ids. Adding or reordering a column needs the same
					// change in the loop.
					StringBuilder selectStat = new StringBuilder();
					selectStat.Append("SELECT ");
					if (noCPDManufacturerIdentifier)
					{
						selectStat.Append("CPDMI.CPDManufacturerIdentifier,");
					}
					if (noCPDIACode)
					{
						selectStat.Append("CPDIAC.CPDIACode,");
					}
					selectStat.Append("NR.CPDProductLineNumber,NR.CPDProductNumber,NR.CPDProductIndex,NR.GRPID,NR.OutputUFactorDec,NR.OutputCR,NR.OutputSHGCDec,NR.OutputVTDec");
					if (NFRCRatingsDynamicColumns.TypeToNameMapping.ContainsKey(NFRCFields.ExtraFields))
					{
						selectStat.Append(",NR.OutputExtraFields");
					}
					if (noCPDManufacturerID)
					{
						selectStat.AppendLine(",CPDMI.ID");
					}
					if (noCPDIAID)
					{
						selectStat.AppendLine(",CPDIAC.ID");
					}
					selectFields = selectStat;
				}
				else //NFRCRatings Table
				{
					//Add Select Clauses
					selectFields.Append("SELECT ");
					// These six columns are read by ordinals 0 to 5 in the NFRCRatings branch of
					// the reader loop.
					selectFields.Append("UFactor, CR, SHGC, VT, ExtraFields, CPDNumber");
				}
				#endregion Add Select Clauses and other support Joins based on the table result columns

				// For example, a non-remote search by manufacturer identifier on the release table
				// gives 'SELECT CPDIAC.CPDIACode,NR.CPDProductLineNumber,... FROM
				// NFRCRatingsRelease NR INNER JOIN NFRCRatingsUniqueCPDIACode CPDIAC ON
				// NR.CPDIACodeID = CPDIAC.ID WHERE (NR.CPDManufacturerIdentifierID =
				// @CPDManufacturerIdentifierID)'. CPDIAC.ID is appended to its select list.
				string sql = selectFields.ToString() + " " + string.Join(" ", joinsAndTables.ToArray());
				if (whereClauses.Count > 0)
					sql += " WHERE " + string.Join(" AND ", whereClauses.ToArray());
				cmd.CommandText = sql;
				int count = 0;
				Ambiguous = false;
				// lastCPD keeps the first row's CPD; every later row is compared with it, not with
				// the row just before.
				string lastCPD = string.Empty;
				using (IDataReader reader = cmd.ExecuteReader())
				{
					while (reader.Read())
					{
						count++;
						if (NFRCRatingsTableExists)
						{
							// index walks the columns in the select order built above. Lookup text
							// read from the joined tables is upper-cased before the CPD is built.
							int index = 0;
							if (noCPDManufacturerIdentifier)
								CPDManufacturerIdentifier = reader[index++].ToString().ToUpper();
							if (noCPDIACode)
								CPDIACode = reader[index++].ToString().ToUpper();
							int prodLineNum = Convert.ToInt32(reader[index++]);
							int prodNum = Convert.ToInt32(reader[index++]);
							string prodNumStr = prodNum.ToString().PadLeft(5, '0');
							StringBuilder cpdSB = new StringBuilder(CPDManufacturerIdentifier);
							cpdSB.Append("-");
							cpdSB.Append(CPDIACode);
							cpdSB.Append("-");
							cpdSB.Append(prodLineNum);
							cpdSB.Append("-");
							cpdSB.Append(prodNumStr);
							int prodIndex = Convert.ToInt32(reader[index++]);
							if (prodIndex > 0)
							{
								cpdSB.Append("-");
								cpdSB.Append(prodIndex.ToString().PadLeft(5, '0'));
							}
							string cpd = cpdSB.ToString();
							int grpid = Convert.ToInt32(reader[index++]);
							bool addAnsw = false;
							bool addAmbig = false;
							bool stopNow = false;
							if (count == 1)
							{
								addAnsw = true;
								returnValues = new List<NFRCAnswerValues>();
								lastCPD = cpd;
							}
							else
							{
								// A row with a different CPD makes the result ambiguous from then
								// on. With a positive limit, rows are kept while count is at most
								// the limit, and reading stops once count reaches it: with limit 3
								// and CPDs A, B, C, D the list holds A, B, C. Without a limit the
								// method returns null.
								if (!Ambiguous)
									Ambiguous = !lastCPD.Equals(cpd);
								if (Ambiguous)
								{
									if (returnAmbi)
									{
										addAnsw = count <= ReturnAmbiguousEntriesLimit;
										stopNow = count >= ReturnAmbiguousEntriesLimit;
										if (returnValues.Count > ReturnAmbiguousEntriesLimit)
											returnValues = returnValues.GetRange(0, ReturnAmbiguousEntriesLimit);
									}
									else
										return null;
								}
								else
								{
									// Rows sharing the first row's CPD are kept, but their ratings
									// are compared below, and differing values also count as
									// ambiguous.
									addAnsw = true;
									addAmbig = true;
								}
							}
							if (addAnsw)
							{
								object value;
								// UFactor, SHGC and VT are stored scaled by 100000000 and divided
								// back here, so 25000000 becomes 0.25; CR is read unscaled.
								value = reader[index++];
								float ufactf = value == DBNull.Value ? -1f : (float)(Convert.ToSingle(value) / 100000000f);//use -1 if DB return null
								value = reader[index++];
								float crf = value == DBNull.Value ? -1f : (float)Convert.ToSingle(value);//use -1 if DB return null
								value = reader[index++];
								float shgcf = value == DBNull.Value ? -1f : (float)(Convert.ToSingle(value) / 100000000f);//use -1 if DB return null
								value = reader[index++];
								float vtf = value == DBNull.Value ? -1f : (float)(Convert.ToSingle(value) / 100000000f);//use -1 if DB return null
								string ef = string.Empty;
								// The ExtraFields column is present, and consumed from the reader,
								// only when the mappings list it, matching the select built above.
								if (NFRCRatingsDynamicColumns.TypeToNameMapping.ContainsKey(NFRCFields.ExtraFields))
								{
									value = reader[index++];
									if (value != DBNull.Value)
										ef = value.ToString();
								}
								if (addAmbig)
								{
									// The comparison is against the ratings last written into r,
									// that is, the previously kept row. Once count passes the
									// limit, the kept list is cut to the limit and returned at
									// once. Reaching the limit exactly stops reading after this
									// row is added.
									if (ufactf != r.UFactor || crf != r.CR || shgcf != r.SHGC || vtf != r.VT || !string.Equals(ef, r.extraFields))
									{
										Ambiguous = true;
										if (!returnAmbi)
											return null;
										if (count > ReturnAmbiguousEntriesLimit)
										{
											if (returnValues.Count > ReturnAmbiguousEntriesLimit)
											{
												List<NFRCAnswerValues> nl = new List<NFRCAnswerValues>();
												for (int i = 0; i < ReturnAmbiguousEntriesLimit; i++)
													nl.Add(returnValues[i]);
												returnValues = nl;
											}
											return returnValues;
										}
										if (count == ReturnAmbiguousEntriesLimit)
											stopNow = true;
									}
								}
								r.UFactor = ufactf;
								r.CR = crf;
								r.SHGC = shgcf;
								r.VT = vtf;
								r.extraFields = ef;
								r.CPD = cpd;
								r.GRPID = grpid;
								// The id columns come last in the select, so they are read only
								// now, and only when the search did not already fix them.
								r.CPDManufacturerID = noCPDManufacturerID ? Convert.ToInt32(reader[index++]) : CPDManufacturerID;
								r.CPDIACodeID = noCPDIAID ? Convert.ToInt32(reader[index++]) : CPDIAID;
								r.CPDProductIndex = prodIndex;
								r.CPDProductLineNumber = prodLineNum;
								r.CPDProductNumber = prodNum;
								returnValues.Add(r);
							}
							if (stopNow)
								return returnValues;
						}
						else //NFRCRatings Table
						{
							bool addAnsw = false;
							bool stopNow = false;
							// Here any second row counts as ambiguous, whatever its values; with a
							// positive limit, rows are kept until count equals the limit.
							if (count == 1)
							{
								addAnsw = true;
								returnValues = new List<NFRCAnswerValues>();
							}
							else
							{
								Ambiguous = true;
								if (returnAmbi)
								{
									addAnsw = count <= ReturnAmbiguousEntriesLimit;
									stopNow = count == ReturnAmbiguousEntriesLimit;
								}
								else
									return null;
							}

							if (addAnsw)
							{
								// Values here are taken unscaled, and GRPID is always set to 1
								// because this select has no group column.
								r.UFactor = reader.IsDBNull(0) ? -1f : Convert.ToSingle(reader[0]);//use -1 if DB return null
								r.CR = reader.IsDBNull(1) ? -1f : Convert.ToSingle(reader[1]);//use -1 if DB return null
								r.SHGC = reader.IsDBNull(2) ? -1f : Convert.ToSingle(reader[2]);//use -1 if DB return null
								r.VT = reader.IsDBNull(3) ? -1f : Convert.ToSingle(reader[3]);//use -1 if DB return null
								r.extraFields = reader.IsDBNull(4) ? string.Empty : reader[4].ToString();
								r.CPD = reader.IsDBNull(5) ? string.Empty : reader[5].ToString();
								r.GRPID = 1;
								returnValues.Add(r);
							}
							if (stopNow)
								return returnValues;
						}
					}
				}
				return returnValues;
			}
		}
		#region Call Size Grid

		#region Call Size Grid Headers

		/// <summary>
		/// Returns the custom column names for a given DBSchemaVersion.
		/// </summary>
		public static Dictionary<TipToTipTypes, string> GetCallSizeGridHeaders(DBSchemaVersions schemaVersion, IDbConnection connection, bool enableTranslator, Translator translator)
		{
			// For schemas older than _00077_FallenSpirits no query runs, and the dictionary comes
			// back empty.
			Dictionary<TipToTipTypes, string> headers = new Dictionary<TipToTipTypes, string>();
			
			if (schemaVersion >= DBSchemaVersions._00077_FallenSpirits)
			{
				using (IDbCommand command = connection.CreateCommand())
				{
					// Only selected headers are returned, in OrderNumber order. Each
					// CallSizeGridHeaderID is cast to a TipToTipTypes value, so the ids must line
					// up with that enum.
					command.CommandText = "SELECT CallSizeGridHeaderID, DisplayText FROM CallSizeGridHeaders WHERE selected <> 0 ORDER BY OrderNumber";

					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							int id = Convert.ToInt32(reader[0]);
							TipToTipTypes tipToTipType = (TipToTipTypes)id;
							string displayText = reader[1].ToString();


							// Display text goes through the translator, keyed by the header id and
							// the DisplayText column of the CallSizeGridHeaders translation table.
							displayText = DataAccessStatic.Translate( displayText,
																								TranslationTables.CallSizeGridHeaders, id.ToString(), "DisplayText",
																								enableTranslator, translator);
							// Dictionary.Add throws if two selected rows share an id.
							headers.Add(tipToTipType, displayText);
						}
					}
				}
			}

			return headers;
		}	

		#endregion Call Size Grid Headers

		/// <summary>
		/// Reads the UsesCallSizeGrid flag for the window with the given short description. It
		/// returns false for older schemas, when no row matches, or when the flag is NULL.
		/// </summary>
		public static bool UsesCallSizeGridForWindow(DataProviderType? providerType, DBSchemaVersions schemaVersion, IDbConnection connection, string shortDescription)
		{
			bool callSizeGrid = false;

			if (schemaVersion >= DBSchemaVersions._00077_FallenSpirits)
			{
				using (IDbCommand command = connection.CreateCommand())
				{
					bool isOleDB = false;

					// A null providerType counts as not OleDb, so the TOP 1 form of the query is
					// used.
					if (providerType.HasValue)
					{
						switch (providerType.Value)
						{
							case DataProviderType.OleDb:
								isOleDB = true;
								break;
						}
					}

					string commandText = "SELECT ";


					// Some DB Providers require the TOP/LIMIT to control the number of returned rows
					if (!isOleDB)
						commandText += " TOP 1 ";

					commandText += " UsesCallSizeGrid FROM WindowCallSizeAnswers WHERE ShortDescription = @ShortDescription";

					if (isOleDB)
						commandText += " LIMIT 1 ";

					// Create Command Parameters
					IDbDataParameter param = command.CreateParameter();
					param.ParameterName = "@ShortDescription";
					param.DbType = DbType.String;
					param.Value = shortDescription;
					command.Parameters.Add(param);


					// Command Text with Input Parameters.
					command.CommandText = commandText;

					using (IDataReader reader = command.ExecuteReader())
					{
						// Only the first returned row is read, so when several rows share a short
						// description, the database's row order decides which flag wins.
						if (reader.Read() && reader[0] != DBNull.Value)
							callSizeGrid = Convert.ToBoolean(reader[0]);
					}
				}
			}

			return callSizeGrid;
		}

		/// <summary>
		/// Performs the same lookup as UsesCallSizeGridForWindow but against
		/// WindowsetCallSizeAnswers, with the same schema gate, provider handling and NULL
		/// handling.
		/// </summary>
		public static bool UsesCallSizeGridForWindowset(DataProviderType? providerType, DBSchemaVersions schemaVersion, IDbConnection connection, string shortDescription)
		{
			bool callSizeGrid = false;

			if (schemaVersion >= DBSchemaVersions._00077_FallenSpirits)
			{
				using (IDbCommand command = connection.CreateCommand())
				{
					bool isOleDB = false;

					if (providerType.HasValue)
					{
						switch (providerType.Value)
						{
							case DataProviderType.OleDb:
								isOleDB = true;
								break;
						}
					}

					string commandText = "SELECT ";


					// Some DB Providers require the TOP/LIMIT to control the number of returned rows
					if (!isOleDB)
						commandText += " TOP 1 ";


					commandText += " UsesCallSizeGrid FROM WindowsetCallSizeAnswers WHERE ShortDescription = @ShortDescription";

					if (isOleDB)
						commandText += " LIMIT 1 ";

					// Create Command Parameters
					IDbDataParameter param = command.CreateParameter();
					param.ParameterName = "@ShortDescription";
					param.DbType = DbType.String;
					param.Value = shortDescription;
					command.Parameters.Add(param);


					// Command Text with Input Parameters.
					command.CommandText = commandText;

					using (IDataReader reader = command.ExecuteReader())
					{
						if (reader.Read() && reader[0] != DBNull.Value)
							callSizeGrid = Convert.ToBoolean(reader[0]);
					}
				}
			}

			return callSizeGrid;
		}


		#endregion Call Size Grid

	}
}
