/*
 * Persists PKTest records and their related rows to SQL Server, along with test group attribute
 * blobs and market-check test sessions. AddPKTest is the main path: it inserts or updates the
 * PKTest row through a command-builder adapter and obtains the identity for a new row. It then
 * clears and rewrites the price modifier, customer list and discount tables, the nomenclature rows
 * and the QA snapshot. Most methods open their own connection from sDataBaseLocation or
 * GetSqlConnection, so the steps of one save do not share a single connection or transaction.
 * Session saves write the session first, then attach test cases and conformance rules by the
 * returned session ID.
 */
#region Using directives

using System;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using System.Text;
using TormeVex.Preferences;
using TormeVex.PKConformanceRules;
using System.Collections.Generic;
using System.Transactions;
#endregion

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{
		#region "User"


		/// <summary>
		/// Removes every price modifier row for the test; AddPKTest calls it before inserting the
		/// current list, so the rows are replaced rather than appended to.
		/// </summary>
		private void DeletePKTestPriceMods(int pkTestID, SqlConnection pplusConn)
		{
			string cmdText = "delete FROM PKTestPriceMods where PKTestID = @id";
			using (SqlCommand pCmd = new SqlCommand(cmdText, pplusConn))
			{
				pCmd.Parameters.AddWithValue("@id", pkTestID);
				pCmd.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Same delete-before-rewrite step as above, for the dealer discount table.
		/// </summary>
		private void DeletePKTestDiscounts(int pkTestID, SqlConnection pplusConn)
		{
			string cmdText = "delete FROM PKTestDiscounts where PKTestID = @id";
			using (SqlCommand pCmd = new SqlCommand(cmdText, pplusConn))
			{
				pCmd.Parameters.AddWithValue("@id", pkTestID);
				pCmd.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Same delete-before-rewrite step, for the customer list price modifier table.
		/// </summary>
		private void DeletePKTestPriceModsCustomer(int pkTestID, SqlConnection pplusConn)
		{
			string cmdText = "delete FROM PKTestPriceModsCustomerList where PKTestID = @id";
			using (SqlCommand pCmd = new SqlCommand(cmdText, pplusConn))
			{
				pCmd.Parameters.AddWithValue("@id", pkTestID);
				pCmd.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Deletes only the PKTest row itself, on a fresh connection; the price modifier, discount,
		/// customer list and nomenclature tables are not touched by this method.
		/// </summary>
		public override void DeletePKTest(int ID)
		{

			string cmdText = "delete FROM PKTest where PKTestID = @id";
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open();
				using (SqlCommand pCmd = new SqlCommand(cmdText, pplusConn))
				{
					pCmd.Parameters.AddWithValue("@id", ID);
					pCmd.ExecuteNonQuery();
				}
			}
		}

		private void AddPKTestPriceMods(int PKTestID, PKTestPriceModList alList, string tableName, SqlConnection pplusConn)
		{
			System.Text.StringBuilder sSql = new System.Text.StringBuilder();
			if (alList != null && alList.Count > 0)
			{
				// A batch is sent when the index is a nonzero multiple of this value, after that
				// item's parameters are added. With a value of 10 the first command carries items
				// 0 to 10 (eleven inserts), the next carries 11 to 20, and any tail goes out after
				// the loop. A value of zero makes the modulo throw DivideByZeroException.
				int batchSizeToExecute = NumberOfExtraFields;
				using (SqlCommand pCmd = new SqlCommand())
				{
					pCmd.Connection = pplusConn;
					pCmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
					// @PKTestID is shared by every INSERT in a batch, so it is added once here and
					// added again after each Parameters.Clear.
					pCmd.Parameters.AddWithValue("@PKTestID", PKTestID);
					for (int i = 0; i < alList.Count; i++)
					{
						PKTestPriceMod praAdjust = (PKTestPriceMod)alList[i];
						sSql.AppendLine("INSERT INTO [dbo].[" + tableName + "]([PKTestID],[ModName],[ModValue],[ModVisible],[ModOrder],[LineItemNumber])");
						sSql.AppendLine("VALUES (@PKTestID,@modName" + i.ToString() + ",@modValue" + i.ToString() + ",@modVisible" + i.ToString() + ",@modOrder" + i.ToString() + ",@lineItemNumber" + i.ToString() + ")");
						pCmd.Parameters.AddWithValue("@modName" + i.ToString(), praAdjust.ModName);
						pCmd.Parameters.AddWithValue("@modValue" + i.ToString(), praAdjust.ModValue);
						pCmd.Parameters.AddWithValue("@modVisible" + i.ToString(), praAdjust.ModVisible);
						pCmd.Parameters.AddWithValue("@modOrder" + i.ToString(), praAdjust.ModOrder);
						pCmd.Parameters.AddWithValue("@lineItemNumber" + i.ToString(), praAdjust.LineItemNumber);
						if (i > 0 && (i % batchSizeToExecute) == 0)
						{
							pCmd.CommandText = sSql.ToString();
							pCmd.ExecuteNonQuery();
							// Each batch gets its own parameter set; later items keep their
							// list-index suffix, which stays unique within the new batch.
							pCmd.Parameters.Clear();
							pCmd.CommandText = "";
							pCmd.Parameters.AddWithValue("@PKTestID", PKTestID);
							sSql = new System.Text.StringBuilder(); //Reset for next batch
						}
					}
					//If there is remaining items to execute
					if (sSql.Length > 0)
					{
						pCmd.CommandText = sSql.ToString();
						pCmd.ExecuteNonQuery();
					}
				}
			}
		}

		/// <summary>
		/// Moves a test to another group by updating both PKTest and its PKTestNomenclature rows,
		/// so the group ID on the nomenclature rows stays in step with the test. The two updates
		/// share one connection and run without a transaction.
		/// </summary>
		public override void MovePKTest(int PKTestID, int GroupID)
		{
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open();

				string cmdText = "update pktest set pktestgroupid = @groupID where pktestid = @pkTestID";
				using (SqlCommand cmd = new SqlCommand(cmdText, pplusConn))
				{
					cmd.Parameters.AddWithValue("@groupID", GroupID);
					cmd.Parameters.AddWithValue("@pkTestID", PKTestID);
					cmd.ExecuteNonQuery();
				}

				string updateNomenclatureGroup = string.Format(@"UPDATE PKTestNomenclature SET PKTestGroupID = @PKTestGroupID WHERE PKTestID = @PKTestID");
				using (SqlCommand cmd = new SqlCommand(updateNomenclatureGroup, pplusConn))
				{
					cmd.Parameters.AddWithValue("@PKTestGroupID", GroupID);
					cmd.Parameters.AddWithValue("@PKTestID", PKTestID);
					cmd.ExecuteNonQuery();
				}
			}
		}


		/// <summary>
		/// Saves a test and returns its ID. It loads the row by Test.PKTestID, edits that row if
		/// found or creates a new one otherwise, and writes it back through the adapter. A test
		/// whose ID matches no row, for example 0, is inserted and gets a new identity, which is
		/// also written into Test.PKTestID.
		/// </summary>
		public override int AddPKTest(PKTest Test)
		{
			int iPKTestID = 0;
			SqlDataAdapter pPKTestView;
			DataSet dsTest;
			DataRow drNewTest;
			bool bEdit = false;
			var cmdText = "SELECT PKTest.* FROM PKTest where PKTestID = @PKTestID";
			SqlCommand sqlCmd;
			using (SqlConnection pplusConn = new SqlConnection(this.sDataBaseLocation))
			{
				try
				{
					pplusConn.Open();
					sqlCmd = new SqlCommand(cmdText, pplusConn);
					sqlCmd.CommandType = CommandType.Text;
					sqlCmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
					sqlCmd.Parameters.AddWithValue("@PKTestID", Test.PKTestID);
					pPKTestView = new SqlDataAdapter(sqlCmd);
					// The builder derives the INSERT and UPDATE used by Update from this SELECT;
					// it relies on the key information that AddWithKey loads with the schema.
					new SqlCommandBuilder(pPKTestView); //Will auto create insert, update and delete commands
					pPKTestView.MissingSchemaAction = MissingSchemaAction.AddWithKey;

					dsTest = new DataSet();

					pPKTestView.Fill(dsTest, "PKTest");
					if (dsTest.Tables[0].Rows.Count > 0)
					{
						drNewTest = (DataRow)dsTest.Tables[0].Rows[0];
						bEdit = true;
					}
					else
					{
						drNewTest = dsTest.Tables[0].NewRow();
						bEdit = false;
					}

					drNewTest["Name"] = Test.Name;
					drNewTest["Price"] = Test.Price;
					drNewTest["DealerPrice"] = Test.DealerPrice;
					drNewTest["PKVersion"] = Test.PKVersion;
					drNewTest["PKTestGroupID"] = Test.PKTestGroupID;
					drNewTest["SyncPrice"] = Test.SyncPrice;
					drNewTest["MaxRunTime"] = Test.MaxRunTime;
					drNewTest["CustomerListPrice"] = Test.PriceCustomer;
					// Null or empty text and zero-length byte arrays are stored as SQL NULL rather
					// than as empty values.
					if (Test.ProductCode != null && Test.ProductCode.Length > 0)
					{
						drNewTest["ProductCode"] = Test.ProductCode;
					}
					else
					{
						drNewTest["ProductCode"] = System.DBNull.Value;
					}
					drNewTest["PartNumber"] = Test.PartNumber;
					if (Test.Comment != null && Test.Comment.Length > 0)
					{
						drNewTest["Comment"] = Test.Comment;
					}
					else
					{
						drNewTest["Comment"] = System.DBNull.Value;
					}
					if (Test.UnitConfigurationNative != null && Test.UnitConfigurationNative.GetLength(0) > 0)
					{
						drNewTest["UnitConfiguration"] = Test.UnitConfigurationNative;
					}
					else
					{
						drNewTest["UnitConfiguration"] = System.DBNull.Value;
					}
					if (Test.UnitConfigurationNative != null && Test.UnitConfigurationNative.GetLength(0) > 0)
					{
						drNewTest["UnitConfiguration"] = Test.UnitConfigurationNative;
					}
					else
					{
						drNewTest["UnitConfiguration"] = System.DBNull.Value;
					}
					if (Test.BOMNative != null && Test.BOMNative.GetLength(0) > 0)
					{
						drNewTest["BOM"] = Test.BOMNative;
					}
					else
					{
						drNewTest["BOM"] = System.DBNull.Value;
					}
					if (Test.DrawingNative != null && Test.DrawingNative.GetLength(0) > 0)
					{
						drNewTest["Drawing"] = Test.DrawingNative;
					}
					else
					{
						drNewTest["Drawing"] = System.DBNull.Value;
					}
					drNewTest["BOMOverRide"] = Test.BOMOverRide;
					// A BrandID of zero or less is stored as NULL.
					if (Test.BrandID > 0)
					{
						drNewTest["BrandID"] = Test.BrandID;
					}
					else
					{
						drNewTest["BrandID"] = System.DBNull.Value;
					}
					drNewTest["EDIImported"] = Test.EDIImported;
					if (!bEdit)
					{
						// A new row must be added to the table for Update to issue an INSERT; the
						// fields set after this still land on that added row.
						dsTest.Tables[0].Rows.Add(drNewTest);
					}
					if (string.IsNullOrEmpty(Test.WidthDisplayName))
					{
						drNewTest["WidthDisplayName"] = System.DBNull.Value;
					}
					else
					{
						drNewTest["WidthDisplayName"] = Test.WidthDisplayName;
					}
					if (string.IsNullOrEmpty(Test.HeightDisplayName))
					{
						drNewTest["HeightDisplayName"] = System.DBNull.Value;
					}
					else
					{
						drNewTest["HeightDisplayName"] = Test.HeightDisplayName;
					}
					if (Test.BaselineSessionID.HasValue)
					{
						drNewTest["BaselineSessionID"] = Test.BaselineSessionID;
					}
					else
					{
						drNewTest["BaselineSessionID"] = System.DBNull.Value;
					}
					drNewTest["ConfiguratorContext"] = (int) Test.ConfiguratorContext;
					// Writes the single row: an UPDATE when bEdit is true, an INSERT otherwise.
					pPKTestView.Update(dsTest, "PKTest");
					//Now get PKTestID for new test just added.
					if (!bEdit)
					{
						// Reads @@IDENTITY on this same connection, so it has to run right after
						// the insert above and before any other insert on pplusConn.
						iPKTestID = this.GetPKTestID(pplusConn);
						Test.PKTestID = iPKTestID;
					}
					else
					{
						iPKTestID = Test.PKTestID;
					}
					// Child lists are replaced wholesale: all existing rows for the test are
					// deleted, then the current lists are inserted. These steps run on pplusConn
					// with no enclosing transaction, so an exception part way through leaves the
					// earlier deletes applied.
					DeletePKTestPriceMods(iPKTestID, pplusConn);
					DeletePKTestPriceModsCustomer(iPKTestID, pplusConn);
					DeletePKTestDiscounts(iPKTestID, pplusConn);
					AddPKTestPriceMods(iPKTestID, Test.PriceMods, "PKTestPriceMods", pplusConn);
					AddPKTestPriceMods(iPKTestID, Test.PriceModsCustomer, "PKTestPriceModsCustomerList", pplusConn);
					AddPKTestPriceMods(iPKTestID, Test.DealerDiscounts, "PKTestDiscounts", pplusConn);
					SavePKTestTotalLinePKAttributes(Test, pplusConn);
					DeleteNomenclature(iPKTestID, pplusConn);
					// Nomenclature rows are always deleted but rewritten only when data is
					// supplied; AddNomenclaturePKTestResultData opens its own connection for the
					// inserts.
					if (Test.NomenclaturePKTestData != null)
					{
						AddNomenclaturePKTestResultData(Test.NomenclaturePKTestData, Test.PKTestGroupID, iPKTestID);
					}

					// The snapshot is written only when one is supplied; a null or empty
					// QASnapshot leaves any stored snapshot unchanged.
					if(!string.IsNullOrEmpty(Test.QASnapshot))
					{
						SavePKTestSnapshot(Test.PKTestID, Test.QASnapshot);
					}
				}
				finally
				{
					if (pplusConn != null)
					{
						pplusConn.Dispose();
					}
				}
			}
			return iPKTestID;
		}



		private void SavePKTestSnapshot(int pkTestID, string qaSnapshot)
		{
			using (SqlConnection conn = GetSqlConnection())
			{
				StringBuilder sql = new StringBuilder();
				sql.AppendLine("UPDATE PKTestQASnapshot SET QASnapshot = @QASnapshot WHERE PKTestID = @pkTestID ");
				sql.AppendLine("IF @@ROWCOUNT = 0 INSERT INTO PKTestQASnapshot (PKTestID, QASnapshot) VALUES (@pkTestID, @QASnapshot) ");

				using (SqlCommand cmd = new SqlCommand(sql.ToString(), conn))
				{
					cmd.Parameters.AddWithValue("@pkTestID", pkTestID);
					cmd.Parameters.AddWithValue("@QASnapshot", Zip.ZipData(qaSnapshot));
					cmd.ExecuteNonQuery();
				}
			}
		}



		/// <summary>
		/// Inserts one PKTestNomenclature row per question, reading Questions, NomenclatureAnswers
		/// and NomenclatureAnswerVersion at the same index, so the other two lists must be at least
		/// as long as Questions. Returns false as soon as an insert reports a negative row count,
		/// leaving earlier rows in place. Returns true otherwise, including when there are no
		/// questions.
		/// </summary>
		public bool AddNomenclaturePKTestResultData(NomenclaturePKTestResultData nomenclaturePKTestData, int PKTestGroupID, int PKTestID)
		{
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open();

				string cmdText = "INSERT INTO dbo.PKTestNomenclature (PKTestGroupID, PKTestID, Question, Answer, ProductSearchVersion) VALUES (@PKTestGroupID, @PKTestID, @Question, @Answer, @ProductSearchVersion)";

				using (SqlCommand pCmd = new SqlCommand())
				{
					pCmd.Connection = pplusConn;
					pCmd.CommandText = cmdText;
					pCmd.Parameters.AddWithValue("@PKTestGroupID", PKTestGroupID);
					pCmd.Parameters.AddWithValue("@PKTestID", PKTestID);
					for (int i = 0; i < nomenclaturePKTestData.Questions.Count; i++)
					{
						// Parameters are created on the first pass and only their values are
						// replaced afterwards, so one command serves every row.
						if (i > 0)
						{
							pCmd.Parameters["@Question"].Value = nomenclaturePKTestData.Questions[i];

							// A null answer is sent as DBNull so the column is written as NULL.
							if (nomenclaturePKTestData.NomenclatureAnswers[i] == null)
							{
								pCmd.Parameters["@Answer"].Value = DBNull.Value;
							}
							else
							{
								pCmd.Parameters["@Answer"].Value = nomenclaturePKTestData.NomenclatureAnswers[i];
							}
							pCmd.Parameters["@ProductSearchVersion"].Value = nomenclaturePKTestData.NomenclatureAnswerVersion[i];
						}
						else
						{
							pCmd.Parameters.AddWithValue("@Question", nomenclaturePKTestData.Questions[i]);
							if (nomenclaturePKTestData.NomenclatureAnswers[i] == null)
							{
								pCmd.Parameters.AddWithValue("@Answer", DBNull.Value);
							}
							else
							{
								pCmd.Parameters.AddWithValue("@Answer", nomenclaturePKTestData.NomenclatureAnswers[i]);
							}
							pCmd.Parameters.AddWithValue("@ProductSearchVersion", nomenclaturePKTestData.NomenclatureAnswerVersion[i]);
						}
						int iResults = pCmd.ExecuteNonQuery();
						if (iResults < 0)
						{
							return false;
						}
					}
					return true;
				}
			}
		}

		/// <summary>
		/// Looks up a test by name within a group and returns the first match's ID, or 0 when
		/// nothing matches; a null name is searched as an empty string.
		/// </summary>
		private int GetPKTestID(string Name, int GroupID)
		{
			int retval = 0;
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open();
				string cmdText = "select PKTestID from pktest where name = @name and PKTestGroupID = @groupID";
				using (SqlCommand cmd = new SqlCommand(cmdText, pplusConn))
				{
					cmd.Parameters.AddWithValue("@name", Name ?? string.Empty);
					cmd.Parameters.AddWithValue("@groupID", GroupID);
					using (SqlDataReader rdr = cmd.ExecuteReader())
					{
						if (rdr.Read())
						{
							if (!rdr.IsDBNull(0))
							{
								retval = Convert.ToInt32(rdr[0]);
							}
						}
					}
				}
			}
			return retval;
		}

		private int GetPKTestID(SqlConnection pplusConn)
		{
			int retval = 0;
			SqlCommand cmd = new SqlCommand("select @@Identity as newid", pplusConn);
			SqlDataReader dr = cmd.ExecuteReader();
			if (dr.Read())
			{
				if (!dr.IsDBNull(0))
				{
					retval = Convert.ToInt32(dr[0]);
				}
			}
			dr.Close();
			return retval;
		}
		#endregion

		#region PricingAttributes
		/// <summary>
		/// A null or empty list is saved as a null blob; otherwise the serialized list passes
		/// through Zip.ZipData before being stored.
		/// </summary>
		public override void AddEditPKTestGroupAttributes(int groupID, clsPreferencesList attributes)
		{
			byte[] attributesComp = null;
			if ((attributes != null) && (attributes.Count > 0))
			{
				attributesComp = Zip.ZipData(attributes.GetSerialization());
			}
			this.AddEditPKTestGroupAttributesComp(groupID, attributesComp);
		}

		/// <summary>
		/// Returns the first column of the first row from the stored procedure, or an empty string
		/// when it returns no rows.
		/// </summary>
		public override string GetTranslatedPrefsGlobalChanges(int LCID, bool isGlobalChange, Guid configuratorGuid)
		{
			string globalAttributeChanges = string.Empty;
			using (SqlConnection sqlConn = this.GetSqlConnection())
			{
				using (SqlCommand cmd = new SqlCommand("GetPreferencesGlobalChangesXml", sqlConn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@LCID", LCID);
					cmd.Parameters.AddWithValue("@isGlobalChange", isGlobalChange);
					cmd.Parameters.AddWithValue("@configID", configuratorGuid);
					using (SqlDataReader rdr = cmd.ExecuteReader())
					{
						if (rdr.Read())
						{
							globalAttributeChanges = rdr.GetString(0);
						}
					}
				}
			}
			return globalAttributeChanges;
		}

		public override void AddEditPKTestGroupAttributesComp(int groupID, byte[] attributes)
		{
			using (SqlConnection pplusConn = new SqlConnection(this.sDataBaseLocation))
			{
				pplusConn.Open();
				SqlCommand sqlProcedure = new SqlCommand("AddEditPKTestGroupAttributes", pplusConn);
				sqlProcedure.CommandType = CommandType.StoredProcedure;
				sqlProcedure.Parameters.AddWithValue("@PKTestGroupID", groupID);
				sqlProcedure.Parameters.AddWithValue("@AttributesXMLComp", attributes);
				sqlProcedure.ExecuteNonQuery();
			}
		}      

		/// <summary>
		/// Reverses AddEditPKTestGroupAttributes by unzipping and deserializing the blob. A group
		/// with no stored attributes yields an empty list rather than null.
		/// </summary>
		public override clsPreferencesList GetPKTestGroupAttributes(int groupID)
		{
			clsPreferencesList prefs = new clsPreferencesList();
			byte[] attributesComp = GetPKTestGroupAttributesComp(groupID);
			if (attributesComp != null)
			{
				string strAttributes = Zip.UnZipData(attributesComp);
				prefs.LoadSerialization(strAttributes);
			}
			return prefs;
		}

		/// <summary>
		/// Returns null when the group has no row or the column is NULL. NOLOCK lets the read
		/// proceed without waiting on locks, so it can see uncommitted data.
		/// </summary>
		public override byte[] GetPKTestGroupAttributesComp(int groupID)
		{
			byte[] attributesComp = null;
			using (SqlConnection pplusConn = new SqlConnection(this.sDataBaseLocation))
			{
				pplusConn.Open();
				string cmdText = "select top 1 AttributesXMLComp from PKTestGroupAttributes with (NOLOCK) where PKTestGroupID = @groupID";
				SqlCommand sqlCommand = new SqlCommand(cmdText, pplusConn);
				sqlCommand.Parameters.AddWithValue("@groupID", groupID);
				object val = sqlCommand.ExecuteScalar();
				if (val != null && val != System.DBNull.Value)
				{
					attributesComp = (byte[])val;
				}
			}
			return attributesComp;
		}

		#endregion

		#region MarketCheckTool		
		/// <summary>
		/// Saves test case IDs in order and stops at the first null entry; entries after it are
		/// ignored. Complete is reached only after every call has returned, so an exception leaves
		/// the scope uncompleted. An empty array completes without any calls.
		/// </summary>
		public override void SavePKTestSessionTestCases(int PKTestSessionID, int?[] PKTestCaseID)
		{
			using (TransactionScope ts = new TransactionScope())
			{
				using (SqlConnection conn = GetSqlConnection())
				{
					foreach (int? item in PKTestCaseID)
					{
						if (!item.HasValue)
						{
							break; 
						}
						else
						{
							using (SqlCommand cmd = new SqlCommand("dbo.SavePKTestSessionTestCases", conn))
							{
								cmd.CommandType = CommandType.StoredProcedure;
								cmd.Parameters.AddWithValue("@PKTestSessionID", PKTestSessionID);
								cmd.Parameters.AddWithValue("@PKTestCaseID", item);
								cmd.ExecuteNonQuery();
							}
						}
					}
					ts.Complete();
				}
			}
		}

		/// <summary>
		/// Saves each test case with its three prices. The second price set is sent only when
		/// nonzero, so a zero Price2, CustomerListPrice2 or DealerPrice2 leaves that parameter out
		/// of the call. A null or empty list does nothing.
		/// </summary>
		public override void SavePKTestSessionTestCases(SavePKTestSessionTestCaseInputParam inputParam)
		{
			if (inputParam.TestSessionTestCases != null && inputParam.TestSessionTestCases.Count > 0)
			{
				using (SqlConnection conn = GetSqlConnection())
				{
					foreach (PKTestSessionTestCase item in inputParam.TestSessionTestCases)
					{
						using (SqlCommand cmd = new SqlCommand("dbo.SavePKTestSessionTestCases", conn))
						{
							cmd.CommandType = CommandType.StoredProcedure;
							cmd.Parameters.AddWithValue("@PKTestSessionID", item.PKTestSessionID);
							cmd.Parameters.AddWithValue("@PKTestCaseID", item.PKTestCaseID);
							cmd.Parameters.AddWithValue("@Price", item.Price);
							cmd.Parameters.AddWithValue("@CustomerListPrice", item.CustomerListPrice);
							cmd.Parameters.AddWithValue("@DealerPrice", item.DealerPrice);

							if (item.Price2 != default(double))
							{
								cmd.Parameters.AddWithValue("@Price2", item.Price2);
							}

							if (item.CustomerListPrice2 != default(double))
							{
								cmd.Parameters.AddWithValue("@CustomerListPrice2", item.CustomerListPrice2);
							}

							if (item.DealerPrice2 != default(double))
							{
								cmd.Parameters.AddWithValue("@DealerPrice2", item.DealerPrice2);
							}

							cmd.ExecuteNonQuery();
						}
					}
				}
			}
		}


		/// <summary>
		/// Saves the session and returns the ID the procedure selects. It returns -1 when the
		/// result is missing, NULL or not parseable as an int. Conformance rules are saved on the
		/// same connection only for a non-negative ID.
		/// </summary>
		public override int SavePKTestSessionInformation(PKTestRunSessionInformation session)
		{
			int ret = -1;
			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand cmd = new SqlCommand("dbo.SavePKTestsession", conn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@RunDate", session.RunDate);
					cmd.Parameters.AddWithValue("@Username", session.Username);
					cmd.Parameters.AddWithValue("@Compare2PKVersions", session.Compare2PKVersions);
					cmd.Parameters.AddWithValue("@FirstPKVersion", session.FirstPKVersion);
					cmd.Parameters.AddWithValue("@SecondPKVersion", session.SecondPKVersion);
					cmd.Parameters.AddWithValue("@TestCaseCount", session.TestCaseCount);
					// FirstPriceDate and SessionLabel are sent only when present; otherwise the
					// parameter is left out of the call.
					if (session.FirstPriceDate != null && session.FirstPriceDate.HasValue)
					{
						cmd.Parameters.AddWithValue("@FirstPriceDate", session.FirstPriceDate.Value);
					}
					if (!string.IsNullOrEmpty(session.SessionLabel))
					{
						cmd.Parameters.AddWithValue("@SessionLabel", session.SessionLabel);
					}
					object session_id = cmd.ExecuteScalar();
					// A failed TryParse sets ret to 0, so it is set back to -1 here; a null result
					// skips the parse and keeps the initial -1.
					if (session_id != null && session_id != DBNull.Value && !int.TryParse(session_id.ToString(), out ret))
					{
						ret = -1;
					}
				}
				if (ret > -1)
				{
					SavePKTestSessionConformanceRules(conn, ret, session.ConformanceRules);
				}

			}
			return ret;
		}

		/// <summary>
		/// Inserts one link row per rule through a DataSet and an adapter whose insert command is
		/// the stored procedure, so the rows can be sent in batches. A null or empty list does
		/// nothing.
		/// </summary>
		private void SavePKTestSessionConformanceRules(SqlConnection conn, int pkTestSesssionID, TormeVex.PKConformanceRules.PKConformanceRuleList rules)
		{
			if (rules == null || rules.Count == 0)
			{
				return;
			}
			DataSet ds = new DataSet();
			// WHERE 1=0 loads the table's schema without any rows, giving new rows the right
			// columns.
			using (SqlDataAdapter adapter = new SqlDataAdapter("SELECT * FROM PKTestSessionConformanceRules WHERE 1=0", conn))
			{
				SqlCommandBuilder cb = new SqlCommandBuilder(adapter);
				adapter.Fill(ds, "PKTestSessionConformanceRules");
				// A batch size of 0 lets the adapter use the largest batch the server can handle.
				// Batching requires UpdatedRowSource to be None or OutputParameters, which is set
				// below.
				adapter.UpdateBatchSize = 0;
				adapter.InsertCommand = new SqlCommand("dbo.SavePKTestSessionConformanceRules", conn);
				adapter.InsertCommand.CommandType = CommandType.StoredProcedure;
				adapter.InsertCommand.UpdatedRowSource = UpdateRowSource.None;
				// Each parameter is bound to the DataRow column of the same name, and Update fills
				// it from every row it sends.
				adapter.InsertCommand.Parameters.AddRange(new SqlParameter[] { new SqlParameter("@PKTestSessionID", SqlDbType.Int, 32, "PKTestSessionID"), new SqlParameter("@PKConformanceRuleID", SqlDbType.Int, 32, "PKConformanceRuleID") });

				foreach (TormeVex.PKConformanceRules.PKConformanceRule rule in rules)
				{
					DataRow row = ds.Tables[0].NewRow();
					row["PKTestSessionID"] = pkTestSesssionID;
					row["PKConformanceRuleID"] = rule.ID;
					ds.Tables[0].Rows.Add(row);
				}
				// Every row is in the Added state, so Update calls the insert procedure once per
				// rule.
				adapter.Update(ds, "PKTestSessionConformanceRules");
			}
		}

		#endregion
	}
}
