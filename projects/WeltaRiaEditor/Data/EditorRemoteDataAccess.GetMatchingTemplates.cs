/*
 * Reads and writes template, wrapping, window group and mull records in SQL Server, and every
 * query opens its own SqlConnection inside a using block. Template lookups lead into two private
 * GetMatchingTemplates overloads. Both run the same Templates query joined to SeriesToSeriesFamily
 * and map each row to a Template: one filters in SQL with a WHERE text built by the caller, the
 * other filters in memory by IDs gathered from DrawingOffsetGroupCases. Mull options (int IDs) and
 * mull values (Guid IDs) each have a row reader shared by several queries. Their add and clear
 * methods for window set links open one connection and pass it to per-row helpers, which reopen it
 * only if it is closed.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using TormeVex;
using TormeVex.ProductGroups;
using ZALDETIA.PKToolsBusinessLogic;
using ZALDETIA.PKToolsBusinessLogic.Entities;
using ZALDETIA.PKToolsBusinessLogic.Utilities;
using ZALDETIA.Services.Data;
using ZALDETIA.Services.Utilities;
using Newtonsoft.Json;
using RaptorDB;
using BackendVersioning = ZALDETIA.PKToolsBusinessLogic.DataObjects.BackendVersioning;
using Formulas = ZALDETIA.PKToolsBusinessLogic.DataObjects.Formulas;
using GenericIDToIDList = ZALDETIA.PKToolsBusinessLogic.DataObjects.GenericIDToIDList;
using MullAttributeValuesTTPsDataObject = ZALDETIA.PKToolsBusinessLogic.DataObjects.MullAttributeValuesTTPsDataObject;
using MullGroupsToglSliderFormulasDataObject = ZALDETIA.PKToolsBusinessLogic.DataObjects.MullGroupsToglSliderFormulasDataObject;
using MullTTP = ZALDETIA.PKToolsBusinessLogic.DataObjects.MullTTP;
using MullTTPList = ZALDETIA.PKToolsBusinessLogic.DataObjects.MullTTPList;
using PanelConfiguration = ZALDETIA.PKToolsBusinessLogic.DataObjects.PanelConfiguration;
using PanelConfigurationsDataObject = ZALDETIA.PKToolsBusinessLogic.DataObjects.PanelConfigurationsDataObject;
using PanelConfigurationsOptionTTPs = ZALDETIA.PKToolsBusinessLogic.DataObjects.PanelConfigurationsOptionTTPs;
using ProductCategory = TormeVex.ProductGroups.ProductCategory;
using ProductType = ZALDETIA.PKToolsBusinessLogic.DataObjects.ProductType;
using ProjectSelection = ZALDETIA.PKToolsBusinessLogic.Entities.ProjectSelection;
using Series = ZALDETIA.PKToolsBusinessLogic.DataObjects.Series;
using SpecialOptionHelp = ZALDETIA.PKToolsBusinessLogic.DataObjects.SpecialOptionHelp;
using StoredProcedures = ZALDETIA.PKToolsBusinessLogic.DataObjects.StoredProcedures;
using Style = TormeVex.ProductGroups.Style;
using ZALDETIA.Services;
using ZALDETIA.Services.BaseClasses.OptionData;
using ZALDETIA.Services.CADToolsInterface;
using ZALDETIA.Services.CADToolsInterface.APGDataObjects;

using APGTestManifestCombination = ZALDETIA.Services.Data.APGTestManifestCombination;
using ExtendedTTP = ZALDETIA.PKToolsBusinessLogic.DataObjects.ExtendedTTP;
using MiscMullSetup = ZALDETIA.PKToolsBusinessLogic.DataObjects.MiscMullSetup;
using OptionAvailability = ZALDETIA.PKToolsBusinessLogic.DataObjects.OptionAvailability;
using OptionLimits = ZALDETIA.PKToolsBusinessLogic.DataObjects.OptionLimits;
using ProductConfiguration = ZALDETIA.PKToolsBusinessLogic.DataObjects.ProductConfiguration;
using ProductConfigurationOption = ZALDETIA.PKToolsBusinessLogic.DataObjects.ProductConfigurationOption;
using ProductConfigurationOptionGroup = ZALDETIA.PKToolsBusinessLogic.DataObjects.ProductConfigurationOptionGroup;
using ProductConfigurationOptionTTPs = ZALDETIA.PKToolsBusinessLogic.DataObjects.ProductConfigurationOptionTTPs;
using ProductConfigurationsDataObject = ZALDETIA.PKToolsBusinessLogic.DataObjects.ProductConfigurationsDataObject;
using ProductConfigurationsOptionGroupsDataObject = ZALDETIA.PKToolsBusinessLogic.DataObjects.ProductConfigurationsOptionGroupsDataObject;
using ProductConfigurationsOptionsTTPs = ZALDETIA.PKToolsBusinessLogic.DataObjects.ProductConfigurationsOptionsTTPs;
using ProductConfigurationTemplate = ZALDETIA.PKToolsBusinessLogic.DataObjects.ProductConfigurationTemplate;
using TTPDefinition = ZALDETIA.PKToolsBusinessLogic.DataObjects.TTPDefinition;
using UsageMode = ZALDETIA.PKToolsBusinessLogic.DataObjects.UsageMode;

namespace WeltaRiaEditor.Data
{
	public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
	{
		#region Remote Templates Definitions

		/// <summary>
		/// Module Name: ZalnoTix Class/Method: Template/GetTemplatesByType Data Access:
		/// Templates/SELECT
		/// </summary>
		/// <select>Templates.Type = eType</select>
		/// <remarks>The calling method will pass in the parameter needed.</remarks>
		private TemplateList GetMatchingTemplates(string WhereClause, string OrderClause)
		{
			// Stays empty, never null, when the connection string check fails or no rows match.
			var ReturnList = new TemplateList();
			// When the connection string is not valid, no query runs and the empty list is
			// returned.
			if (ValidPPConnectionString())
			{
				// The Templates.Type = 1 test sits in the ON clause, not in a WHERE. It only
				// decides which rows can pick up a SeriesFamilyID; template rows of any other type
				// still come back, with SeriesFamilyID as NULL.
				var sSQL = "SELECT Templates.*, STSF.SeriesFamilyID FROM Templates " +
						   "LEFT OUTER JOIN SeriesToSeriesFamily STSF " +
							"ON STSF.SeriesID = Templates.ID " +
							"AND Templates.Type = 1";
				// WhereClause is appended as raw SQL text, so callers pass a finished predicate
				// such as the "Templates.Type = ... AND Active = 1" text that GetTemplatesByType
				// builds.
				if (!string.IsNullOrEmpty(WhereClause))
				{
					sSQL += " WHERE " + WhereClause;
				}

				// A null or empty OrderClause adds no ORDER BY, and rows come back in whatever
				// order the server returns them.
				if (!string.IsNullOrEmpty(OrderClause))
				{
					sSQL += " ORDER BY " + OrderClause;
				}

				using (var Conn = new SqlConnection(m_sPPlusConnectionString))
				{
					using (var Command = new SqlCommand(sSQL, Conn))
					{
						// The command is built before the connection opens. The using blocks
						// dispose both the command and the connection even if reading a row
						// throws.
						Conn.Open();
						using (var Reader = Command.ExecuteReader())
						{
							// The result set is checked once for a ProfileSeriesBackendName
							// column, because reading a missing column by name throws
							// IndexOutOfRangeException; rows are only read by that name when the
							// column exists.
							bool ProfileSeriesBackendNameOnThere = false;

							for (var i = 0; i < Reader.FieldCount; i++)
							{
								if (Reader.GetName(i) == "ProfileSeriesBackendName")
								{
									ProfileSeriesBackendNameOnThere = true;
									break;
								}
							}

							while (Reader.Read())
							{
								// The first seven columns are read by position, which relies on
								// Templates.* returning Type, ID, BackendName, DisplayName, WID,
								// WSID and Active in that order. A NULL column leaves that
								// Template property at its default.
								var NewTemplate = new Template();
								if (!Convert.IsDBNull(Reader[0]))
								{
									// Type goes through its string form and int.Parse, so any
									// integer column type works; a stored 3 becomes
									// (TemplateTypes)3.
									NewTemplate.Type = (TemplateTypes) int.Parse(Reader[0].ToString());
								}

								if (!Convert.IsDBNull(Reader[1]))
								{
									NewTemplate.ID = Reader.GetInt32(1);
								}

								if (!Convert.IsDBNull(Reader[2]))
								{
									NewTemplate.BackendName = Reader.GetString(2);
								}

								if (!Convert.IsDBNull(Reader[3]))
								{
									NewTemplate.DisplayName = Reader.GetString(3);
								}

								if (!Convert.IsDBNull(Reader[4]))
								{
									// WID and WSID are kept as strings on Template; concatenating
									// with "" turns an integer 42 into "42".
									NewTemplate.WID = Reader.GetInt32(4) + "";
								}

								if (!Convert.IsDBNull(Reader[5]))
								{
									NewTemplate.WSID = Reader.GetInt32(5) + "";
								}

								if (!Convert.IsDBNull(Reader[6]))
								{
									NewTemplate.Active = Reader.GetBoolean(6);
								}

								if (ProfileSeriesBackendNameOnThere)
								{
									var tempProfileSeriesBackendName = Reader["ProfileSeriesBackendName"];
									if (tempProfileSeriesBackendName != DBNull.Value)
									{
										NewTemplate.ProfileSeriesBackendName = (string) tempProfileSeriesBackendName;
									}
								}

								// ImageLocation is read by name and so must exist in the Templates
								// table. SeriesFamilyID always exists because the join adds it.
								if (!Convert.IsDBNull(Reader["ImageLocation"]))
								{
									NewTemplate.ImagePath = Reader["ImageLocation"].ToString();
								}

								if (!Convert.IsDBNull(Reader["SeriesFamilyID"]))
								{
									// Convert.ToInt32 accepts any numeric type the join returns.
									// Rows with no family match give NULL, which sets
									// SeriesFamilyID to null explicitly.
									NewTemplate.SeriesFamilyID = Convert.ToInt32(Reader["SeriesFamilyID"]);
								}
								else
								{
									NewTemplate.SeriesFamilyID = null;
								}

								ReturnList.Add(NewTemplate);
							}

							Reader.Close();
						}
					}
				}
			}

			return ReturnList;
		}

		/// <summary>
		/// Returns every active template, plus each inactive template whose ID appears, for its own
		/// type, among the DrawingOffsetGroupCases rows of GroupID. Both queries share one
		/// connection. The first reader is fully consumed and closed before the second command
		/// runs, because without multiple active result sets a SqlConnection allows only one open
		/// reader at a time.
		/// </summary>
		private TemplateList GetMatchingTemplates(int GroupID, string OrderClause)
		{
			// Templates/SELECT
			// Selects DISTINCT SeriesID, ProductTypeID, ShapeID, BaseProductTypeID from DrawingOffsetGroupCases where GroupID = @GroupID.
			// Then selects all Templates if any of those criteria match Templates.Type, Templates.ID, or a second criteria
			// are the same.

			var ReturnList = new TemplateList();
			// One ID list per template type the filter below checks; the Contains checks keep each
			// list free of duplicates.
			var SeriesIDs = new List<int>();
			var ProdTypeIDs = new List<int>();
			var ShapeIDs = new List<int>();
			var ProdConfigIDs = new List<int>();
			if (ValidPPConnectionString())
			{
				using (var Conn = new SqlConnection(m_sPPlusConnectionString))
				{
					Conn.Open();
					// DISTINCT only removes whole duplicate rows. The same SeriesID can still
					// appear in several rows next to different other columns, so each column is
					// deduplicated separately below.
					using (var MSSQLComm = new SqlCommand("SELECT DISTINCT SeriesID, ProductTypeID, ShapeID, BaseProductTypeID, ProductConfigurationID " +
								"FROM DrawingOffsetGroupCases WHERE GroupID = @GroupID", Conn))
					{
						MSSQLComm.Parameters.AddWithValue("GroupID", GroupID);
						using (var MSSQLReader = MSSQLComm.ExecuteReader())
						{
							while (MSSQLReader.Read())
							{
								// Each column is tested for NULL first, because GetInt32 throws on
								// a NULL value.
								if (!Convert.IsDBNull(MSSQLReader[0]) && !SeriesIDs.Contains(MSSQLReader.GetInt32(0)))
								{
									SeriesIDs.Add(MSSQLReader.GetInt32(0));
								}

								if (!Convert.IsDBNull(MSSQLReader[1]) && !ProdTypeIDs.Contains(MSSQLReader.GetInt32(1)))
								{
									ProdTypeIDs.Add(MSSQLReader.GetInt32(1));
								}

								if (!Convert.IsDBNull(MSSQLReader[2]) && !ShapeIDs.Contains(MSSQLReader.GetInt32(2)))
								{
									ShapeIDs.Add(MSSQLReader.GetInt32(2));
								}

								// BaseProductTypeID goes into the same list as ProductTypeID, so a
								// ProductType template matches when its ID is either the product
								// type or the base product type of any case in the group.
								if (!Convert.IsDBNull(MSSQLReader[3]) && !ProdTypeIDs.Contains(MSSQLReader.GetInt32(3)))
								{
									ProdTypeIDs.Add(MSSQLReader.GetInt32(3));
								}

								if (!Convert.IsDBNull(MSSQLReader[4]) && !ProdConfigIDs.Contains(MSSQLReader.GetInt32(4)))
								{
									ProdConfigIDs.Add(MSSQLReader.GetInt32(4));
								}
							}
							MSSQLReader.Close();
						}
					}

					// Unlike the string overload, this query has no WHERE clause: every template
					// row is read and filtering happens in code.
					var sSQL = "SELECT Templates.*, STSF.SeriesFamilyID FROM Templates " +
								"LEFT OUTER JOIN SeriesToSeriesFamily STSF " +
								"ON STSF.SeriesID = Templates.ID " +
								"AND Templates.Type = 1";
				
					// We're going to handle the where clause later, so lets finish the SQL statement.
					if (!string.IsNullOrEmpty(OrderClause))
					{
						sSQL += " ORDER BY " + OrderClause;
					}

					// Runs on the still-open Conn; it works only because the group reader above
					// has already been closed.
					using (var MSSQLCommand = new SqlCommand(sSQL, Conn))
					{
						using (var MSSQLDataReader = MSSQLCommand.ExecuteReader())
						{
							bool ProfileSeriesBackendNameOnThere = false;

							for (int i = 0; i < MSSQLDataReader.FieldCount; i++)
							{
								if (MSSQLDataReader.GetName(i) == "ProfileSeriesBackendName")
								{
									ProfileSeriesBackendNameOnThere = true;
									break;
								}
							}

							// Row mapping matches the string overload column for column, including
							// the positional reads and the ProfileSeriesBackendName check.
							while (MSSQLDataReader.Read())
							{
								var NewTemplate = new Template();
								if (!Convert.IsDBNull(MSSQLDataReader[0]))
								{
									NewTemplate.Type = (TemplateTypes) int.Parse(MSSQLDataReader[0].ToString());
								}

								if (!Convert.IsDBNull(MSSQLDataReader[1]))
								{
									NewTemplate.ID = MSSQLDataReader.GetInt32(1);
								}

								if (!Convert.IsDBNull(MSSQLDataReader[2]))
								{
									NewTemplate.BackendName = MSSQLDataReader.GetString(2);
								}

								if (!Convert.IsDBNull(MSSQLDataReader[3]))
								{
									NewTemplate.DisplayName = MSSQLDataReader.GetString(3);
								}

								if (!Convert.IsDBNull(MSSQLDataReader[4]))
								{
									NewTemplate.WID = MSSQLDataReader.GetInt32(4) + "";
								}

								if (!Convert.IsDBNull(MSSQLDataReader[5]))
								{
									NewTemplate.WSID = MSSQLDataReader.GetInt32(5) + "";
								}

								if (!Convert.IsDBNull(MSSQLDataReader[6]))
								{
									NewTemplate.Active = MSSQLDataReader.GetBoolean(6);
								}

								if (ProfileSeriesBackendNameOnThere)
								{
									var tempProfileSeriesBackendName = MSSQLDataReader["ProfileSeriesBackendName"];
									if (tempProfileSeriesBackendName != DBNull.Value)
									{
										NewTemplate.ProfileSeriesBackendName = (string) tempProfileSeriesBackendName;
									}
								}

								if (!Convert.IsDBNull(MSSQLDataReader["ImageLocation"]))
								{
									NewTemplate.ImagePath = MSSQLDataReader["ImageLocation"].ToString();
								}

								if (!Convert.IsDBNull(MSSQLDataReader["SeriesFamilyID"]))
								{
									NewTemplate.SeriesFamilyID = Convert.ToInt32(MSSQLDataReader["SeriesFamilyID"]);
								}
								else
								{
									NewTemplate.SeriesFamilyID = null;
								}

								// Active templates are kept whatever the group; only inactive ones
								// are checked against the group's ID lists. For example, an
								// inactive Shape template with ID 7 is kept only if some case in
								// the group has ShapeID 7.
								if (NewTemplate.Active)
								{
									ReturnList.Add(NewTemplate);
								}
								else
								{
									// An inactive template of any type not named in these cases
									// matches no list and is dropped.
									switch (NewTemplate.Type)
									{
										case TemplateTypes.Series: // Its a series, Matching IDs
											if (SeriesIDs.Contains(NewTemplate.ID))
											{
												ReturnList.Add(NewTemplate);
											}

											break;
										case TemplateTypes.ProductType:
											if (ProdTypeIDs.Contains(NewTemplate.ID))
											{
												ReturnList.Add(NewTemplate);
											}

											break;
										case TemplateTypes.Shape:
											if (ShapeIDs.Contains(NewTemplate.ID))
											{
												ReturnList.Add(NewTemplate);
											}

											break;
										case TemplateTypes.ProductConfiguration:
											if (ProdConfigIDs.Contains(NewTemplate.ID))
											{
												ReturnList.Add(NewTemplate);
											}
											break;
									}
								}
							}

							MSSQLDataReader.Close();
						}
					}

					Conn.Close();
				}
			}

			return ReturnList;
		}

		/// <summary>
		/// Module Name: ZalnoTix Class/Method: Template/GetTemplatesByType Data Access:
		/// Templates/SELECT
		/// </summary>
		/// <select>Templates.Type = eType</select>
		/// <param name="eType">The type of template to get.</param>
		/// <remarks>The calling method will pass in the parameter needed.</remarks>
		public TemplateList GetTemplatesByType(TemplateTypes eType)
		{
			// Templates/SELECT
			// Selects all Templates based on eType.Type.
			return GetTemplatesByType(eType, true);
		}

		/// <summary>
		/// The SQL orders by DisplayName. The in-memory filter only drops rows, so the returned
		/// list keeps that order.
		/// </summary>
		public TemplateList GetTemplatesByGroupId(int GroupID)
		{
			// Templates/SELECT
			// Selects DISTINCT SeriesID, ProductTypeID, ShapeID, BaseProductTypeID from DrawingOffsetGroupCases where GroupID = @GroupID.
			// Then selects all Templates if any of those criteria match Templates.Type, Templates.ID, or a second criteria
			// are the same.

			// In the latest version there are more templates if there is such a thing as a series family.
			// Create the list to filter on and pass it along.
			// We could add this in the select but we don't wan't to break the function of the existing application.
			return GetMatchingTemplates(GroupID, "DisplayName");
		}

		/// <summary>
		/// Module Name: ZalnoTix Class/Method: Template/GetTemplatesByType Data Access:
		/// Templates/SELECT
		/// </summary>
		/// <select>Templates.Type = eType</select>
		/// <param name="eType">The type of template to get.</param>
		/// <param name="ActiveOnly">Whether or not to only get the active records back.</param>
		/// <remarks>The calling method will pass in the parameter needed.</remarks>
		public TemplateList GetTemplatesByType(TemplateTypes eType, bool ActiveOnly)
		{
			// Templates/SELECT
			if (eType == TemplateTypes.PRODUCT_CONFIGURATION_MULLED)
			{
				// PRODUCT_CONFIGURATION_MULLED is looked up as ProductType, so the type is swapped
				// before the WHERE text is built.
				eType = TemplateTypes.ProductType;
			}

			// The enum's integer value is written into the SQL text. With ActiveOnly and a type
			// value N, the clause becomes "Templates.Type = N AND Active = 1".
			string WhereString = "Templates.Type = " + ((int) eType).ToString();
			if (ActiveOnly)
			{
				WhereString += " AND Active = 1";
			}

			return GetMatchingTemplates(WhereString, "DisplayName");
		}

		/// <summary>
		/// Module Name: ZalnoTix Class/Method: Template/GetTemplatesByTypeID Data Access:
		/// Templates/SELECT
		/// </summary>
		/// <select>Templates.Type = eType AND Templates.ID = RecordID</select>
		/// <param name="eType">The type of template to get.</param>
		/// <param name="RecordID">The ID of the record to get</param>
		/// <remarks>The calling method will pass in the parameter needed.</remarks>
		public Template GetTemplateByTypeAndID(TemplateTypes eType, int RecordID)
		{
			// Templates/SELECT
			if (eType == TemplateTypes.PRODUCT_CONFIGURATION_MULLED)
			{
				eType = TemplateTypes.ProductType;
			}

			var WhereString = "Templates.Type = " + ((int) eType).ToString();
			// Adds the record ID to the type filter, so at most the rows with this type and ID
			// match.
			WhereString += " AND ID = " + RecordID.ToString();
			// The null OrderClause adds no ORDER BY; if several rows matched, the first one the
			// server returns would be used.
			var tList = GetMatchingTemplates(WhereString, null);
			if (tList.Count > 0)
			{
				return tList[0];
			}

			return null;
		}

		/// <summary>
		/// Checks the caller's cache before querying the database. With zeroMeansNull set, recordID
		/// 0 returns null without any lookup. On a miss, the public overload queries the database
		/// and a found template is added to the cache, so later calls for the same type and ID are
		/// served from memory. A not-found result is not cached, so each repeated miss queries
		/// again.
		/// </summary>
		private Template GetTemplateByTypeAndID(TemplateTypes type, int recordID, bool zeroMeansNull, TemplateList cache)
		{
			if (zeroMeansNull && recordID == 0)
			{
				return null;
			}

			Template recordTemplate = null;

			// The mulled type is mapped before the cache lookup, so lookups and cached entries
			// both use the ProductType key.
			if (type == TemplateTypes.PRODUCT_CONFIGURATION_MULLED)
			{
				type = TemplateTypes.ProductType;
			}

			if (cache != null)
			{
				recordTemplate = cache.GetByID(recordID, type);
			}

			if (recordTemplate == null)
			{
				recordTemplate = GetTemplateByTypeAndID(type, recordID);

				if (cache != null && recordTemplate != null)
				{
					cache.Add(recordTemplate);
				}
			}

			return recordTemplate;
		}
		#endregion

		/// <summary>
		/// Returns the wrapping IDs in ascending order. Unlike the template methods, it opens the
		/// connection without calling ValidPPConnectionString first.
		/// </summary>
		public WrappingList GetAllWrappings()
		{
			var wrappingList = new WrappingList();
			using (var sqlConn = new SqlConnection(m_sPPlusConnectionString))
			{
				sqlConn.Open();

				// The reader is declared outside the try so the finally block can close it even
				// when ExecuteReader or a row cast throws.
				SqlDataReader reader = null;
				try
				{
					var command = new SqlCommand(
						"SELECT WrapID FROM Wrapping ORDER BY WrapID",
						sqlConn);

					reader = command.ExecuteReader();
					while (reader.Read())
					{
						var wrapping = new Wrapping();
						// The (int) cast needs a non-NULL int WrapID; a NULL throws
						// InvalidCastException.
						wrapping.ID = (int) reader["WrapID"];
						wrappingList.Add(wrapping);
					}
				}
				finally
				{
					if (reader != null)
					{
						reader.Close();
					}

					sqlConn.Close();
				}
			}

			return wrappingList;
		}

		/// <summary>
		/// The query has no ORDER BY, so the IDs are sorted in memory after the connection is
		/// released.
		/// </summary>
		public List<int> GetWindowGroupIDs()
		{
			var returnList = new List<int>();
			using (var sqlConn = new SqlConnection(m_sPPlusConnectionString))
			{
				using (var command = sqlConn.CreateCommand())
				{
					// Opening after CreateCommand works because the command needs an open
					// connection only when it executes.
					sqlConn.Open();
					command.CommandText = "select ID from WindowGroup";
					using (var reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							returnList.Add(reader.GetInt32(0));
						}
					}
				}
			}

			returnList.Sort();
			return returnList;
		}

		/// <summary>
		/// Rows from the stored procedure are mapped by ReadMullOptionData, which
		/// GetMullOptionsForWindowSet also uses, so both procedures must return the same column
		/// names.
		/// </summary>
		public List<ExtensibleMull> GetAllMullOptions()
		{
			var returnList = new List<ExtensibleMull>();
			using (var sqlConn = new SqlConnection(m_sPPlusConnectionString))
			{
				sqlConn.Open();
				using (var command = new SqlCommand("GetAllMullsForDisplay", sqlConn))
				{
					command.CommandType = CommandType.StoredProcedure;
					// The procedure takes its ordering choice as a TinyInt; this call passes 2.
					command.Parameters.Add("@OrderByOption", SqlDbType.TinyInt)
						.Value = 2;

					using (var reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							returnList.Add(ReadMullOptionData(reader));
						}
					}
				}
			}

			return returnList;
		}

		/// <summary>
		/// Maps one row to an ExtensibleMull. MullID and DisplayName are cast directly and must be
		/// non-NULL. Orientation and Visible go through Convert, so any numeric column type works.
		/// BackendName, HelpImage and HelpDescription keep the ExtensibleMull defaults when NULL.
		/// </summary>
		private static ExtensibleMull ReadMullOptionData(SqlDataReader reader)
		{
			var mull = new ExtensibleMull();
			mull.MullID = (int) reader["MullID"];
			mull.DisplayName = (string) reader["DisplayName"];
			mull.MullOrientation = (MullOrientations) Convert.ToInt32(reader["Orientation"]);
			mull.Visible = Convert.ToBoolean(reader["Visible"]);
			if (reader["BackendName"] != DBNull.Value)
			{
				mull.BackendName = (string) reader["BackendName"];
			}

			if (reader["HelpImage"] != DBNull.Value)
			{
				mull.ImageLocation = (string) reader["HelpImage"];
			}

			if (reader["HelpDescription"] != DBNull.Value)
			{
				mull.ImageDescription = (string) reader["HelpDescription"];
			}

			return mull;
		}

		/// <summary>
		/// Returns null, not an empty list, when the connection string is not valid, so callers
		/// must check for null.
		/// </summary>
		public GenericIDToIDList GetAllMullsToWindowSets()
		{
			if (!ValidPPConnectionString())
			{
				return null;
			}

			var list = new GenericIDToIDList("MullsToWindowSets");
			using (var conn = new SqlConnection(m_sPPlusConnectionString))
			{
				conn.Open();
				using (var cmd = new SqlCommand("SELECT * FROM MullsToWindowSets", conn))
				{
					using (var r = cmd.ExecuteReader())
					{
						while (r.Read())
						{
							// Each row becomes one MullID-to-WindowSetID pair with a fixed
							// Description; a mull linked to three window sets yields three
							// entries.
							var gitti = new GenericIDToID();
							gitti.ID = (int) r["MullID"];
							gitti.ToID = (int) r["WindowSetID"];
							gitti.Description = "MullToWindowSet";
							list.Add(gitti);
						}
					}
				}
			}

			return list;
		}

		/// <summary>
		/// Only adds links; ClearMullOptionToWindowSet is the method that removes existing ones. A
		/// null list or an invalid connection string returns without touching the database.
		/// </summary>
		public void AddMullOptionToWindowSet(GenericIDToIDList mullsToWindowSets)
		{
			if (!ValidPPConnectionString())
			{
				return;
			}

			if (mullsToWindowSets == null)
			{
				return;
			}

			// Opens PPConnectionString rather than the m_sPPlusConnectionString field that the
			// read methods use.
			using (var connection = new SqlConnection(PPConnectionString))
			{
				connection.Open();

				// No transaction wraps the loop, so if one insert fails, the inserts made before
				// it stay in place.
				foreach (var gitti in mullsToWindowSets)
				{
					AddMullOptionToWindowSet(gitti.ID, gitti.ToID, connection);
				}
			}
		}

		private void AddMullOptionToWindowSet(int MullID, int WindowSetID, SqlConnection oConn)
		{
			// A pair with a negative ID is skipped without error, so the other pairs in the same
			// list are still processed.
			if (MullID < 0 || WindowSetID < 0)
			{
				return;
			}

			using (var command = new SqlCommand("AddMullToWindowSet", oConn))
			{
				// Reopens the connection only if it is not open, so the helper also works when
				// given a closed connection.
				if (oConn.State != ConnectionState.Open)
				{
					oConn.Open();
				}

				command.CommandType = CommandType.StoredProcedure;
				command.Parameters.AddWithValue("@MullID", MullID);
				command.Parameters.AddWithValue("@WindowSetID", WindowSetID);
				command.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Runs one RemoveMullsToWindowSets call per window set on a single connection. A null list
		/// throws at the foreach, after the connection has opened.
		/// </summary>
		public void ClearMullOptionToWindowSet(List<int> WindowSetIDs)
		{
			using (var connection = new SqlConnection(PPConnectionString))
			{
				connection.Open();
				foreach (var id in WindowSetIDs)
				{
					DeleteMullOptionToWindowSet(id, connection);
				}
			}
		}

		/// <summary>
		/// Which rows are removed for the window set is decided by the RemoveMullsToWindowSets
		/// procedure.
		/// </summary>
		private void DeleteMullOptionToWindowSet(int WindowSetID, SqlConnection oConn)
		{
			using (var command = new SqlCommand("RemoveMullsToWindowSets", oConn))
			{
				if (oConn.State != ConnectionState.Open)
				{
					oConn.Open();
				}

				command.CommandType = CommandType.StoredProcedure;
				command.Parameters.AddWithValue("@WindowSetID", WindowSetID);
				command.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Keys are mull value Guids and each list holds window set IDs; one row is inserted per
		/// pair, so a key g with the list [1, 2] inserts (1, g) and (2, g). A null dictionary
		/// returns without opening a connection.
		/// </summary>
		public void AddMullValueToWindowSet(Dictionary<Guid, List<int>> mullValuesToWindowSets)
		{
			if (mullValuesToWindowSets == null)
			{
				return;
			}

			using (var connection = new SqlConnection(PPConnectionString))
			{
				connection.Open();
				foreach (var mullID in mullValuesToWindowSets.Keys)
				{
					foreach (var windowsetID in mullValuesToWindowSets[mullID])
					{
						AddMullValueToWindowSet(mullID, windowsetID, connection);
					}
				}
			}
		}

		private void AddMullValueToWindowSet(Guid MullID, int WindowSetID, SqlConnection oConn)
		{
			// A pair whose Guid equals Guid.Empty or whose window set ID is negative inserts no
			// row.
			if (MullID == Guid.Empty || WindowSetID < 0)
			{
				return;
			}

			using (var command = oConn.CreateCommand())
			{
				if (oConn.State != ConnectionState.Open)
				{
					oConn.Open();
				}

				command.CommandText = "Insert into WindowSetsToMulls (WindowSetID, MullID) values (@WindowSetID, @MullID)";
				command.Parameters.AddWithValue("@WindowSetID", WindowSetID);
				command.Parameters.AddWithValue("@MullID", MullID);
				command.CommandType = CommandType.Text;
				command.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Runs one plain DELETE per window set on one shared connection; a null list throws at the
		/// foreach.
		/// </summary>
		public void ClearMullValueToWindowSet(List<int> WindowSetIDs)
		{
			using (var connection = new SqlConnection(PPConnectionString))
			{
				connection.Open();
				foreach (var id in WindowSetIDs)
				{
					DeleteMullValueToWindowSet(id, connection);
				}
			}
		}

		private void DeleteMullValueToWindowSet(int WindowSetID, SqlConnection oConn)
		{
			using (var command = oConn.CreateCommand())
			{
				if (oConn.State != ConnectionState.Open)
				{
					oConn.Open();
				}

				command.CommandText = "DELETE FROM WindowSetsToMulls where WindowSetID = @WindowSetID";
				command.Parameters.AddWithValue("@WindowSetID", WindowSetID);
				command.CommandType = CommandType.Text;
				command.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Rows come back ordered by DisplayName, then MullType, MullOrientation and MullOrder, and
		/// each is mapped by ReadMullValuesData.
		/// </summary>
		public List<MullValues> GetAllMullValues()
		{
			var mullValues = new List<MullValues>();

			using (var sqlConn = new SqlConnection(m_sPPlusConnectionString))
			{
				sqlConn.Open();

				using (var command = new SqlCommand(
					"SELECT * FROM MullValues ORDER BY DisplayName, MullType, MullOrientation, MullOrder;",
					sqlConn))
				{
					using (var reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							mullValues.Add(ReadMullValuesData(reader));
						}
					}
				}
			}

			return mullValues;
		}

		/// <summary>
		/// Groups WindowSetsToMulls rows by mull value Guid into the same shape
		/// AddMullValueToWindowSet takes. Within each list, window set IDs keep the order the
		/// server returned the rows in.
		/// </summary>
		public Dictionary<Guid, List<int>> GetAllMullValuesToWindowSets()
		{
			var mullValuesToWindowSets = new Dictionary<Guid, List<int>>();

			using (var sqlConn = new SqlConnection(m_sPPlusConnectionString))
			{
				sqlConn.Open();

				using (var command = new SqlCommand(
					"SELECT * FROM WindowSetsToMulls",
					sqlConn))
				{
					using (var reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							// The cast needs MullID to be a non-NULL uniqueidentifier column.
							var mullID = (Guid) reader["MullID"];

							if (mullValuesToWindowSets.ContainsKey(mullID))
							{
								mullValuesToWindowSets[mullID].Add((int) reader["WindowSetID"]);
							}
							else
							{
								var list = new List<int>();
								list.Add((int) reader["WindowSetID"]);
								mullValuesToWindowSets.Add(mullID, list);
							}
						}
					}
				}
			}

			return mullValuesToWindowSets;
		}

		/// <summary>
		/// Runs RemoveMull with a 900-second command timeout instead of the 30-second default, and
		/// does nothing when the connection string is not valid.
		/// </summary>
		public void DeleteMullOption(int mullID)
		{
			if (!ValidPPConnectionString())
			{
				return;
			}

			using (var sqlConn = new SqlConnection(m_sPPlusConnectionString))
			{
				sqlConn.Open();
				using (var comm = new SqlCommand("RemoveMull", sqlConn))
				{
					comm.CommandType = CommandType.StoredProcedure;
					comm.CommandTimeout = 900;
					comm.Parameters.AddWithValue("MullID", mullID);
					comm.ExecuteNonQuery();
				}
			}
		}

		/// <summary>
		/// Returns the incoming mullID unchanged when the connection string is not valid. Otherwise
		/// it returns the MullID from the first row of AddEditMulls, or -1 if the procedure returns
		/// no row.
		/// </summary>
		public int AddEditMullOption(int mullID, bool visible, string displayName, string backendName,
			MullOrientations orientation, string helpImage, string helpDescription)
		{
			if (!ValidPPConnectionString())
			{
				return mullID;
			}

			// If no row comes back, -1 remains the result and is also the MullOptionID used in the
			// cleanup delete below.
			var newMullID = -1;

			using (var sqlConn = new SqlConnection(m_sPPlusConnectionString))
			{
				sqlConn.Open();
				// this adds or edits the mull option.  If we pass in a mullID then the
				// sproc assumes that we want to edit and only edits the parameters below.
				// Otherwise it performs an add and will add this new mull option.
				using (var comm = new SqlCommand("AddEditMulls", sqlConn))
				{
					comm.CommandType = CommandType.StoredProcedure;
					comm.CommandTimeout = 900; // the must be greater than the default 30 seconds.  SQlAnywhere was set at 40 seconds. Microsoft set to 30 seconds.
					CreateParams(comm, "@MullID", SqlDbType.Int, mullID);
					CreateParams(comm, "@Visible", SqlDbType.Bit, visible);
					CreateParams(comm, "@DisplayName", SqlDbType.NVarChar, displayName);
					// A null or empty backend name is sent as NULL rather than an empty string.
					CreateParams(comm, "@BackendName", SqlDbType.NVarChar, !string.IsNullOrEmpty(backendName) ? (object) backendName : DBNull.Value);
					CreateParams(comm, "@Orientation", SqlDbType.TinyInt, (int) orientation);
					CreateParams(comm, "@HelpImage", SqlDbType.NVarChar, helpImage);
					CreateParams(comm, "@HelpDescription", SqlDbType.NVarChar, helpDescription);
					// Read as a result set rather than with ExecuteNonQuery, because the procedure
					// returns the added or edited MullID in its first row.
					using (var read = comm.ExecuteReader())
					{
						if (read.Read())
						{
							newMullID = Convert.ToInt32(read["MullID"]);
						}
					}
				}
				// now we need to be sure to remove any links to mull values with different orientation
				// than the mull option. In other words, when we edit a mull option we make sure to associate
				// it with mull values that are viable for that set. We set checks in the editor but this will
				// resolve any cross contamination that occurred from the prior method of saving data.
				using (var comm = sqlConn.CreateCommand())
				{
					// mv.MullID is the MullValues key that MullsToMullValues.MullValueID refers
					// to. After saving an option with orientation X, a link to a value whose
					// MullOrientation is Y is deleted, while links to values with orientation X
					// stay.
					comm.CommandText = "delete from MullsToMullValues where MullID = @MullOptionID" +
									   " and MullValueID not in " +
									   "(select mv.MullID from MullValues mv where mv.MullOrientation = @Orientation)";
					CreateParams(comm, "@MullOptionID", SqlDbType.Int, newMullID);
					CreateParams(comm, "@Orientation", SqlDbType.TinyInt, (int) orientation);
					comm.ExecuteNonQuery();
				}
			}

			return newMullID;
		}

		/// <summary>
		/// Uses GetMullsByWindowSet with the same row mapping as GetAllMullOptions; an invalid
		/// connection string gives an empty list.
		/// </summary>
		public List<ExtensibleMull> GetMullOptionsForWindowSet(int windowSetID)
		{
			var returnList = new List<ExtensibleMull>();
			if (ValidPPConnectionString())
			{
				using (var sqlConn = new SqlConnection(m_sPPlusConnectionString))
				{
					sqlConn.Open();
					using (var command = new SqlCommand("GetMullsByWindowSet", sqlConn))
					{
						command.CommandType = CommandType.StoredProcedure;
						command.Parameters.AddWithValue("WindowSetID", windowSetID);
						using (var reader = command.ExecuteReader())
						{
							while (reader.Read())
							{
								returnList.Add(ReadMullOptionData(reader));
							}
						}
					}
				}
			}

			return returnList;
		}

		public List<MullValues> GetMullValues(int windowSetID)
		{
			var returnList = new List<MullValues>();
			if (ValidPPConnectionString())
			{
				string query = "SELECT * FROM MullValues";
				// A negative windowSetID means no filter, so all mull values are returned. Zero or
				// above limits the result to values linked to that window set through
				// WindowSetsToMulls.
				if (windowSetID >= 0)
				{
					query += " WHERE MullID IN (SELECT MullID FROM WindowSetsToMulls WHERE WindowSetID = @WindowSetID)";
				}

				query += " ORDER BY MullOrientation, DisplayName";

				using (var sqlConn = new SqlConnection(m_sPPlusConnectionString))
				{
					sqlConn.Open();
					using (var command = new SqlCommand(query, sqlConn))
					{
						// The parameter is added under the same test that put @WindowSetID into
						// the query text, keeping the two in step.
						if (windowSetID >= 0)
						{
							command.Parameters.AddWithValue("WindowSetID", windowSetID);
						}

						using (var reader = command.ExecuteReader())
						{
							while (reader.Read())
							{
								returnList.Add(ReadMullValuesData(reader));
							}
						}
					}
				}
			}

			return returnList;
		}

		/// <summary>
		/// Maps one MullValues row. MullID, Visible, DisplayName, MullOrder and MullOrientation are
		/// cast directly and must be non-NULL. Visible is read as an int and is true for any
		/// nonzero value. A NULL MullType becomes TUBE, and NULL text columns become empty strings.
		/// </summary>
		private MullValues ReadMullValuesData(SqlDataReader reader)
		{
		 	var mv = new MullValues();
			mv.ID = (Guid) reader["MullID"];
			mv.Visible = Convert.ToBoolean((int) reader["Visible"]);
			mv.DisplayName = (string) reader["DisplayName"];
			mv.MullValue = (float) Convert.ToDouble(reader["MullValue"]);
			mv.MullOrder = (int) reader["MullOrder"];
			mv.MullOrientation = (MullOrientations) ((int) reader["MullOrientation"]);
			if (reader["MullType"] != DBNull.Value)
			{
				mv.MullType = (MullTypes) (int) reader["MullType"];
			}
			else
			{
				mv.MullType = MullTypes.TUBE;
			}

			if (reader["BackendName"] != DBNull.Value)
			{
				mv.BackendName = (string) reader["BackendName"];
			}
			else
			{
				mv.BackendName = string.Empty;
			}

			if (reader["HelpImage"] != DBNull.Value)
			{
				mv.HelpImageLocation = (string) reader["HelpImage"];
			}
			else
			{
				mv.HelpImageLocation = string.Empty;
			}

			if (reader["HelpDescription"] != DBNull.Value)
			{
				mv.HelpImageDescription = (string) reader["HelpDescription"];
			}
			else
			{
				mv.HelpImageDescription = string.Empty;
			}

			return mv;
		}

		/// <summary>
		/// Inserts when ID is Guid.Empty and otherwise updates the row with that ID. Does nothing
		/// when the connection string is not valid.
		/// </summary>
		public void SaveMullValue(MullValues mullValue)
		{
			if (ValidPPConnectionString())
			{
				string query = string.Empty;

				// The new Guid is written back onto the passed object, so the caller holds the
				// stored ID after the insert.
				if (mullValue.ID == Guid.Empty)
				{
					mullValue.ID = Guid.NewGuid();
					query = "INSERT INTO MullValues " +
							"(MullID, Visible, DisplayName, MullValue, MullOrder, MullOrientation, MullType, BackendName, HelpImage, HelpDescription) " +
							"VALUES " +
							"(@MullID, @Visible, @DisplayName, @MullValue, @MullOrder, @MullOrientation, @MullType, @BackendName, @HelpImage, @HelpDescription)";
				}
				else
				{
					// MullID appears in both SET and WHERE with the same value, so the key is
					// rewritten to itself. An update for an ID with no row changes nothing and
					// raises no error.
					query = "UPDATE MullValues " +
							"SET MullID = @MullID," +
							"Visible = @Visible," +
							"DisplayName = @DisplayName," +
							"MullValue = @MullValue," +
							"MullOrder= @MullOrder," +
							"MullOrientation = @MullOrientation," +
							"MullType = @MullType," +
							"BackendName = @BackendName," +
							"HelpImage = @HelpImage," +
							"HelpDescription = @HelpDescription " +
							"WHERE MullID = @MullID";
				}

				using (var connection = new SqlConnection(m_sPPlusConnectionString))
				{
					connection.Open();

					using (var command = new SqlCommand(query, connection))
					{
						command.Parameters.AddWithValue("MullID", mullValue.ID);
						// Visible is written through ToBit; ReadMullValuesData reads the column
						// back as an int.
						command.Parameters.AddWithValue("Visible", mullValue.Visible.ToBit());
						command.Parameters.AddWithValue("DisplayName", mullValue.DisplayName);
						// MullValue gets an explicit Float type and a double value, because
						// AddWithValue on a float would infer a Real parameter.
						command.Parameters.Add("MullValue", SqlDbType.Float).Value = (double) mullValue.MullValue;
						command.Parameters.AddWithValue("MullOrder", mullValue.MullOrder);
						command.Parameters.AddWithValue("MullOrientation", (int) mullValue.MullOrientation);
						command.Parameters.AddWithValue("MullType", (int) mullValue.MullType);
						command.Parameters.AddWithValue("HelpImage", mullValue.HelpImageLocation);
						command.Parameters.AddWithValue("HelpDescription", mullValue.HelpImageDescription);

						// A null or empty BackendName is stored as NULL, which ReadMullValuesData
						// turns back into an empty string.
						if (!string.IsNullOrEmpty(mullValue.BackendName))
						{
							command.Parameters.AddWithValue("BackendName", mullValue.BackendName);
						}
						else
						{
							command.Parameters.AddWithValue("BackendName", DBNull.Value);
						}

						command.ExecuteNonQuery();
					}
				}
			}
		}

		/// <summary>
		/// One batch deletes the MullsToMullValues links first, then the WindowSetsToMulls links,
		/// then the MullValues row, so no link row outlives its value; no transaction wraps the
		/// batch. Product group links are removed afterward in a separate call, once the SQL batch
		/// has completed.
		/// </summary>
		public void DeleteMullValue(Guid mullID)
		{
			using (var sqlConn = new SqlConnection(m_sPPlusConnectionString))
			{
				sqlConn.Open();

				using (var command = new SqlCommand(
					"DELETE From MullsToMullValues WHERE MullValueID = @MullValueID; " +
					"DELETE FROM WindowSetsToMulls WHERE MullID = @MullValueID; " +
					"DELETE FROM MullValues WHERE MullID = @MullValueID",
					sqlConn))
				{
					command.Parameters.AddWithValue("MullValueID", mullID);
					command.ExecuteNonQuery();
				}
			}

			// Remove Links for other databases we don't sue in input tool yet
			DeleteProductGroupLinks(LinkedObjectsForProductGroups.MullValue, mullID);
		}
	}
}
