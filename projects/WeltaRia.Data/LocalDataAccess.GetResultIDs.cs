/*
 * Loads design-point results, room questions with their answers, and parts lists from databases,
 * and turns each row into an object for the caller. Design-point queries open their own OleDb
 * connection from sDesignPointConnectionString and close it before returning, while room and parts
 * queries run on the shared pplusConn with m_ProviderType and expect it to be open already.
 * GetRoom builds a room from this instance's shared settings, then loads its questions, then each
 * question's answers, then default answers. LoadResultWindowsetDimensions calls
 * LoadResultWindowsetDimensionAnswers once per dimension row. The public loaders serialize on
 * m_oLocker, and the parts-list loaders drop any exception so the caller gets whatever rows were
 * collected.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.Common;

using TormeVex;
using ZALDETIA.LocalDataAccess;

namespace WeltaRia.Data
{
	public partial class LocalDataAccess : IAppDataAccess
	{
        #region  Methods

        //Our method to get matching design points for the room
        //If WSID is zero we return all design points
        private System.Collections.ArrayList GetResultIDs(int WSID, float Width, float Height)
        {
            // Every method here pairs AddDebugTrace with EndDebugTrace just before returning; if
            // Open or the query throws, the exception leaves before EndDebugTrace is reached.
            DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig
                                   , LocalDataAccess.m_cTracePrefix
                                   , "GetResultIDs"
            );

            // The list holds boxed Guid values and comes back empty when there is no connection
            // string or no row matches.
            System.Collections.ArrayList al = new ArrayList();

            // A null connection string skips the query entirely, so the caller gets an empty list
            // instead of an exception.
            if (this.sDesignPointConnectionString != null)
            {
                // A new connection is made for each call and closed in the finally block, apart
                // from the shared pplusConn used elsewhere in this class.
                IDbConnection iDbConn = new System.Data.OleDb.OleDbConnection();
                iDbConn.ConnectionString = sDesignPointConnectionString;
                iDbConn.Open();
                try
                {
                // Rows must have the exact WSID, and each row accepts a range of sizes: MinHeight
                // to Height and MinWidth to Width. For example, Width 36 and Height 48 match a row
                // with MinWidth 24, Width 40, MinHeight 30 and Height 60. The invariant culture
                // writes 1.5 as "1.5" and never "1,5", so the SQL stays valid on any machine
                // locale.
                string sqlSelectResults = "select ID from results inner join reports on reports.reportid = results.reportid where WSID = " + WSID.ToString();
                sqlSelectResults += " and Height >= " + Height.ToString(System.Globalization.CultureInfo.InvariantCulture);
                sqlSelectResults += " and MinHeight <= " + Height.ToString(System.Globalization.CultureInfo.InvariantCulture);
                sqlSelectResults += " and Width >= " + Width.ToString(System.Globalization.CultureInfo.InvariantCulture);
                sqlSelectResults += " and MinWidth <= " + Width.ToString(System.Globalization.CultureInfo.InvariantCulture);
                // The order of the returned IDs follows the joined report's DPNegative and then
                // DPPositive columns.
                sqlSelectResults += " order by reports.DPNegative, reports.DPPositive";

				using (DbCommand cmd = DBFactory.GetCommand(DataProviderType.OleDb, sqlSelectResults, iDbConn))
				{
					using (DbDataReader dri = cmd.ExecuteReader())
					{
						// GetGuid(0) needs the ID column to come back as a GUID type; any other
						// type throws here, and the finally block still closes the connection.
						while (dri.Read())
							al.Add(dri.GetGuid(0));
					}
				}
                }
                finally
                {
                    iDbConn.Close();
                }
			}

			DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);

			return al;
		}

		/// <summary>
		/// Reads the dimension rows on the connection the caller passes in, but each dimension's
		/// answers are read on a separate design-point connection opened by
		/// LoadResultWindowsetDimensionAnswers.
		/// </summary>
		private DimensionList LoadResultWindowsetDimensions(Guid ID, IDbConnection conn, bool SelectedQuestionsOnly)
		{
			DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig
								   , LocalDataAccess.m_cTracePrefix
								   , "LoadResultWindowsetDimensions"
			);

            DimensionList dl = new DimensionList();
            // GetGuidSyntax formats the ID as a literal the OleDb provider accepts, so the result
            // ID is written directly into the SQL text.
            string where = "select * from ResultWindowsetDimensions where resultid = " + DBFactory.GetGuidSyntax(DataProviderType.OleDb, ID);
            // With the flag set only selected dimensions are returned, and the same flag is passed
            // on so their answers are filtered the same way.
            if (SelectedQuestionsOnly)
            {
                where += " and selected = 1";
            }
            where += " order by selected desc, displayname";

            using (DbCommand cmd = DBFactory.GetCommand(DataProviderType.OleDb, where, conn))
			{
				using (DbDataReader dr = cmd.ExecuteReader())
				{
					while (dr.Read())
					{
						Dimension d = new Dimension();
						// The stored CurrentFloatValue is recorded with AnsweredBy.Code;
						// Convert.ToSingle throws on a DBNull value, so every row needs a value in
						// this column, and the same holds for the DisplayName cast below.
						d.SetValueAndAnsweredBy(Convert.ToSingle(dr["CurrentFloatValue"]), AnsweredBy.Code);
						d.DisplayName = (string)dr["DisplayName"];
						// Parsing from the string form works whether the provider returns the
						// column as a Guid or as text.
						d.DimensionID = new Guid(dr["DimensionID"].ToString());
						d.MeasurementKind = (MeasurementTypes)Convert.ToInt32(dr["MeasurementTypes"]);

						// This runs while the dimension reader is still open, so each dimension
						// opens and closes one more connection.
						d.Answers = LoadResultWindowsetDimensionAnswers(ID, d.DimensionID, SelectedQuestionsOnly);
						dl.Add(d);
					}
				}
			}

			DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);

			return dl;
		}

		/// <summary>
		/// Takes no connection argument; it opens its own from sDesignPointConnectionString for
		/// each call and closes it in the finally block.
		/// </summary>
		private AnswerList LoadResultWindowsetDimensionAnswers(Guid ID, Guid DimensionID, bool SelectedAnswersOnly)
		{
			DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig
								   , LocalDataAccess.m_cTracePrefix
								   , "LoadResultWindowsetDimensionAnswers"
			);
			AnswerList dl = new AnswerList();

            IDbConnection iDbConn = new System.Data.OleDb.OleDbConnection();
            iDbConn.ConnectionString = sDesignPointConnectionString;
            iDbConn.Open();
            try
            {

            // Answers are matched on both the result and the dimension, so the same dimension
            // under another result is never mixed in.
            string where = "select * from ResultWindowsetDimensionAnswers where resultid = " + DBFactory.GetGuidSyntax(DataProviderType.OleDb, ID) + " and DimensionID = " + DBFactory.GetGuidSyntax(DataProviderType.OleDb, DimensionID);
			if (SelectedAnswersOnly)
				where += " and selected = 1";
			where += " order by selected desc, displayname";

			using (DbCommand cmd = DBFactory.GetCommand(DataProviderType.OleDb, where, iDbConn))
			{
				using (DbDataReader dr = cmd.ExecuteReader())
				{
					while (dr.Read())
					{
						Answer a = new Answer();
						a.ID = new Guid(dr["AnswerID"].ToString());
						a.FloatValue = Convert.ToSingle(dr["FloatValue"]);
						// Only the float value is read from this table; StringValue is always set
						// to null.
						a.StringValue = null;
						a.DisplayName = (string)dr["DisplayName"];
						a.BackendName = (string)dr["BackendName"];
						dl.Add(a);
					}
				}
			}
            }
            finally
            {
                iDbConn.Close();
            }

			DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);

			return dl;
		}

		//Helper method to create room object
		private Room GetRoomStandardObject()
		{
			// Builds a room that shares this instance's configuration, quote, price data and
			// property bag, and points DataAccess back here so the room can call into this class.
			Room oNewRoom = new Room();

			oNewRoom.DataAccess = this;

			oNewRoom.ParadigmPlusAppConfig   = m_oAppConfig;
			oNewRoom.DebugMode               = debugmode;
			oNewRoom.paradigmPerformanceList = ppl;
			oNewRoom.PropertyBag             = m_ahPropertyBag;
			oNewRoom.MarkupDate              = this.MarkupDate;
			oNewRoom.LibraryObject           = this.GetLibraryClass();
			oNewRoom.PricingVersion          = m_ePricingVersion;
			oNewRoom.Quote                   = m_oQuote;

			// Each optional value is copied only when present; when it is null the room keeps
			// whatever its own constructor set.
			if (this.m_oAppConfig != null)
			{
				oNewRoom.CommentRoomField    = this.m_oAppConfig.CommentDefaultValue;
			}

			if (this.m_oAvailableDiscounts != null)
			{
				oNewRoom.AvailableDiscountInfos = this.m_oAvailableDiscounts;
			}

			if (this.m_oAvailablePromotions != null)
			{
				oNewRoom.AvailablePromotions = this.m_oAvailablePromotions;
			}
			if (this.m_oWarrantiesAvailable != null)
			{
				oNewRoom.WarrantiesAvailable = this.m_oWarrantiesAvailable;
			}
			return oNewRoom;
		}

		/// <summary>
		/// Returns the room as object. The lock keeps the shared pplusConn and fields in use by one
		/// loader at a time across the public methods that take m_oLocker.
		/// </summary>
		public object GetRoom()
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig
									, LocalDataAccess.m_cTracePrefix
									, "GetRoom"
				);

				ARoom oNewRoom = this.GetRoomStandardObject();

                if (m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.Version_3_0_1_0)
                {
                    this.LoadRoomQuestions(oNewRoom);
                }

				DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
				return oNewRoom;
			}
		}

		private void LoadRoomQuestions(ARoom oRoom)
		{
			DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig
								   , LocalDataAccess.m_cTracePrefix
								   , "LoadRoomQuestions"
			);

            // The question is filled from the current row and then added to the room; a new
            // instance is made for every row.
            QuestionInt oQuestion;
            //fields we need
            string sSQL = "SELECT Q.QuestionID, Q.Visible, Q.DisplayName, Q.QuestionType, Q.ConvertUOM, Q.QuestionOrder, Q.BackendName, Q.IncludeInAttributeDisplay, Q.DefaultAnswer ";

            if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version_3_1_0_0)
            {
                sSQL += ", Q.ConsistencyCheck, Q.ConsistencyCheckLockedForExternal ";
            }
            // Ordering by QuestionOrder puts RoomQuestions in display order.
            sSQL += "FROM RoomQuestions Q ORDER BY Q.QuestionOrder";

            // pplusConn is not opened in this method, so it must already be open when GetRoom
            // runs.
            using (DbCommand dbCmd = DBFactory.GetCommand(this.m_ProviderType, sSQL, pplusConn))
            {
                dbCmd.CommandType = CommandType.Text;
                using (DbDataReader dr = dbCmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        oQuestion = new QuestionInt();

                        //fields mandatory
                        oQuestion.QuestionID = Convert.ToInt32(dr["QuestionID"]);
                        // The value read is kept in DefaultVisible as well, so the starting
                        // visibility is still known after Visible is changed later.
                        bool visible = Convert.ToBoolean(dr["Visible"]);
                        oQuestion.Visible = visible;
                        oQuestion.DefaultVisible = visible;
                        // Translate gets the table, the question ID as key and the field name,
                        // together with the translator flag and instance of this class.
                        oQuestion.DisplayName = DataAccessStatic.Translate((string)dr["DisplayName"]
                                                        , TranslationTables.RoomQuestions
                                                        , oQuestion.QuestionID.ToString()
                                                        , "DisplayName"
                                                        , this.m_bEnableTranslator
                                                        , this.m_oTranslator
                        );
                        oQuestion.QuestionType = (QuestionTypes)Convert.ToInt32(dr["QuestionType"]);
                        oQuestion.UOMConversion = Convert.ToBoolean(dr["ConvertUOM"]);
                        oQuestion.QuestionOrder = Convert.ToInt32(dr["QuestionOrder"]);

                        //determine how to convert backend name
                        //we're going to do this even if the value is null
                        //because ultimately we need a default name

                        object oResult = dr["BackendName"];
                        // A null BackendName falls back to the untranslated DisplayName from the
                        // row, so every question has a backend name; for example DisplayName
                        // "Color" with no backend name gives BackendName "Color".
                        if (oResult == System.DBNull.Value)
                        {
                            oQuestion.BackendName = (string)dr["DisplayName"];
                        }
                        else
                        {
                            oQuestion.BackendName = (string)oResult;
                        }

                        //Attribute Processing
                        oResult = dr["IncludeInAttributeDisplay"];
                        // A null here leaves IncludeInAttributeDisplay at the value the new object
                        // already had; DefaultAnswer and the two consistency flags below work the
                        // same way.
                        if (oResult != System.DBNull.Value)
                        {
                            oQuestion.IncludeInAttributeDisplay = Convert.ToBoolean(oResult);
                        }

                        //Room Question Default Answer
                        oResult = dr["DefaultAnswer"];
                        if (oResult != System.DBNull.Value)
                        {
                            oQuestion.DefaultAnswer = (string)oResult;
                        }

                        if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version_3_1_0_0)
                        {
                            oResult = dr["ConsistencyCheck"];
                            if (oResult != System.DBNull.Value)
                            {
                                oQuestion.CheckConsistency = Convert.ToBoolean(oResult);
                            }

                            oResult = dr["ConsistencyCheckLockedForExternal"];
                            if (oResult != System.DBNull.Value)
                            {
                                oQuestion.InconsistencyCheckLocked = Convert.ToBoolean(oResult);
                            }
                        }

                        // Questions are only collected here; their answers are loaded after this
                        // reader is disposed.
                        oRoom.RoomQuestions.Add(oQuestion);
                    }
                }
            }

            //for each question we have, load its answers
            foreach (QuestionInt q in oRoom.RoomQuestions)
            {
                // Answers are loaded only after the question reader has been disposed, so the
                // shared pplusConn never has two readers open at once.
                LoadRoomQuestionAnswers(q);
            }

			//Loads Default Answer for ALL Question types (those that have answers AND those that don't - QuestionType will determine
			//that I guess).  SetDefaultAnswer will have no affect on Edit Boxes, but it will have an affect on combo, radio and checkboxes.
			DataAccessStatic.SetDefaultAnswer(oRoom.RoomQuestions, oRoom.ParadigmPlusAppConfig);

			DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
		}

		/// <summary>
		/// Reads the answers linked to one question through the RoomQuestionsToRoomAnswers table,
		/// in AnswerOrder, and appends them to that question's Answers list.
		/// </summary>
		private void LoadRoomQuestionAnswers(QuestionInt oQuestion)
		{
			DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig
								   , LocalDataAccess.m_cTracePrefix
								   , "LoadRoomQuestionAnswers"
			);

            AnswerInt oAnswer;

            string sSQL = "SELECT A.* ";
            // The join goes from question to link table to answer, and only links for this
            // QuestionID are kept.
            sSQL += "FROM (RoomQuestions Q INNER JOIN RoomQuestionsToRoomAnswers QTA ON Q.QuestionID = QTA.QuestionID) INNER JOIN RoomAnswers A ON QTA.AnswerID = A.AnswerID ";
            sSQL = sSQL + "WHERE QTA.QuestionID=" + oQuestion.QuestionID.ToString() + " ";
            sSQL += "ORDER BY AnswerOrder";

            using (DbCommand dbCmd = DBFactory.GetCommand(this.m_ProviderType, sSQL, pplusConn))
            {
                dbCmd.CommandType = CommandType.Text;
                using (DbDataReader dr = dbCmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        oAnswer = new AnswerInt();

                        oAnswer.AnswerID = Convert.ToInt32(dr["AnswerID"]);
                        // As with questions, the visibility read here is also stored as
                        // DefaultVisible.
                        bool visible = Convert.ToBoolean(dr["Visible"]);
                        oAnswer.Visible = visible;
                        oAnswer.DefaultVisible = visible;
                        oAnswer.DisplayName = DataAccessStatic.Translate((string)dr["DisplayName"]
                                                        , TranslationTables.RoomAnswers, oAnswer.ID.ToString()
                                                        , "DisplayName"
                                                        , this.m_bEnableTranslator
                                                        , this.m_oTranslator
                        );
                        // A null AnswerOrder leaves Order at its default, though the query still
                        // sorted on that column.
                        if (dr["AnswerOrder"] != System.DBNull.Value)
                        {
                            oAnswer.Order = Convert.ToInt32(dr["AnswerOrder"]);
                        }
                        // The help image is trimmed first, so a value made only of spaces is
                        // stored as an empty string and does not set HasHelp on the question.
                        if (dr["HelpImage"] != System.DBNull.Value)
                        {
                            oAnswer.HelpImage = ((string)dr["HelpImage"]).Trim();
                            if (oAnswer.HelpImage.Length > 0)
                            {
                                oQuestion.HasHelp = true;
                            }
                        }
                        if (dr["HelpDescription"] != System.DBNull.Value)
                        {
                            // The description is trimmed after translation, so spaces around the
                            // translated text are removed as well.
                            oAnswer.HelpDescription = DataAccessStatic.Translate((string)dr["HelpDescription"]
                                                            , TranslationTables.RoomAnswers
                                                            , oAnswer.ID.ToString()
                                                            , "HelpDescription"
                                                            , this.m_bEnableTranslator
                                                            , this.m_oTranslator
                            ).Trim();
                        }

                        // determine how to create our backend name.
                        // its better to create a default backend name here, but
                        // there could be a reason to avoid this?
                        if (dr["BackendName"] != System.DBNull.Value)
                        {
                            // Like questions, a null BackendName falls back to the raw DisplayName
                            // from the row.
                            oAnswer.BackendName = (string)dr["BackendName"];
                        }
                        else
                        {
                            oAnswer.BackendName = (string)dr["DisplayName"];
                        }

                        //only set values if non-null
                        if (dr["FloatValue"] != System.DBNull.Value)
                        {
                            // The value goes through double before float, so any numeric column
                            // type the provider returns is accepted.
                            oAnswer.FloatValue = Convert.ToSingle(Convert.ToDouble(dr["FloatValue"]));
                        }

                        if (dr["StringValue"] != System.DBNull.Value)
                        {
                            // Only non-null strings are translated; a null leaves StringValue at
                            // its default.
                            oAnswer.StringValue = DataAccessStatic.Translate((string)dr["StringValue"]
                                                            , TranslationTables.RoomAnswers
                                                            , oAnswer.AnswerID.ToString()
                                                            , "StringValue"
                                                            , this.m_bEnableTranslator
                                                            , this.m_oTranslator
                            );
                        }

                        oQuestion.Answers.Add(oAnswer);
                    }
                }
            }
			DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
		}

		private PKDataMethods DeterminePKVersionAccess()
		{
			// The choice of PKDataMethods comes entirely from the static helper, based on
			// sBasePath.
			return DataAccessStatic.DeterminePKVersionAccess(sBasePath);
		}

		// Favorites - unused method, marked obsolete
		[Obsolete()]
		public ArrayList LoadFavorite(int ID)
		{
			// The capacity is 1, but no element is added, so every caller gets an empty list.
			return new ArrayList(1);
		}

		// Favorites - unused method, marked obsolete
		[Obsolete()]
		public ArrayList FindAllFavorite()
		{
			// Always returns an empty list.
			return new ArrayList();
		}

        //Spacer Guard Methods
        public ArrayList GetSGBackerList()
        {
            // Returns Backer objects for every SG_Backer row, or an empty list if anything fails.
            ArrayList alReturn = new ArrayList();

            //need to load all the backers into memory
            lock (m_oLocker)
            {
                // The whole query sits inside this try, whose catch is empty, so a failure returns
                // only the rows added before it.
                try
                {
                    // No WHERE or ORDER BY, so every row is loaded in the order the provider
                    // returns.
                    string sSQL = "SELECT * FROM SG_Backer ";

                    using (DbCommand dbCmd = DBFactory.GetCommand(this.m_ProviderType, sSQL, pplusConn))
                    {
                        dbCmd.CommandType = CommandType.Text;
                        // The adapter's Fill reads all rows into a DataSet at once; the rows are
                        // then turned into objects.
                        using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, dbCmd))
                        {
                            //retrieve the result
                            DataSet oResult = new DataSet();
                            da.Fill(oResult);

                            if (oResult.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow dr in oResult.Tables[0].Rows)
                                {
                                    Backer oResultRow = new Backer();
                                    //replace the PKC stuff - i need to work with NULLS
                                    //note we have no idea if this will work until we
                                    //get this to a client.
                                    try { oResultRow.Thickness = (string)dr["Width"]; }
                                    catch { }
                                    // Each column has its own try, so a DBNull or non-string value
                                    // leaves just that property unset and the row is still added.
                                    // For example, a row with a null Description still yields a
                                    // Backer with its other fields set. Thickness is read from the
                                    // Width column.
                                    try { oResultRow.PartName = (string)dr["Name"]; }
                                    catch { }
                                    try { oResultRow.PartNumber = (string)dr["PartNumber"]; }
                                    catch { }
                                    try { oResultRow.Description = (string)dr["Description"]; }
                                    catch { }
                                    try { oResultRow.Type = (string)dr["Type"]; }
                                    catch { }

                                    alReturn.Add(oResultRow);
                                }
                            }
                        }
                    }
                }
                catch
                {
                }
            }
            return alReturn;
        }

        /// <summary>
        /// An empty string turns a filter off. A null argument throws on Length inside the try, and
        /// the empty catch then returns an empty list.
        /// </summary>
        public ArrayList GetSGSpacerList(string sSpacerType, string sSpacerWidth, float fSpacerMaxThickness)
        {
            ArrayList alReturn = new ArrayList();

            //need to load all the spacers into memory
            lock (m_oLocker)
            {
                try
                {
                    string sSQL;
                    sSQL = "SELECT * FROM SG_Spacer ";
                    // WHERE is added only when at least one filter is given, and AND only when
                    // both are. Type "A" with an empty width gives "SELECT * FROM SG_Spacer  WHERE
                    // (((SG_Spacer.Type)='A')) ORDER BY SG_Spacer.Type ".
                    if (sSpacerType.Length > 0 || sSpacerWidth.Length > 0)
                    {
                        sSQL += " WHERE";
                    }
                    if (sSpacerType.Length > 0)
                    {
                        // Each single quote is doubled so the value stays inside the SQL string
                        // literal; for example 1/2' becomes 1/2''.
                        sSQL = sSQL + " (((SG_Spacer.Type)='" + sSpacerType.Replace("'", "''") + "'))";
                    }
                    if (sSpacerType.Length > 0 && sSpacerWidth.Length > 0)
                    {
                        sSQL += " AND";
                    }
                    if (sSpacerWidth.Length > 0)
                    {
                        sSQL = sSQL + " (((SG_Spacer.Width)='" + sSpacerWidth.Replace("'", "''") + "'))";
                    }
                    sSQL += " ORDER BY SG_Spacer.Type ";

                    using (DbCommand dbCmd = DBFactory.GetCommand(this.m_ProviderType, sSQL, pplusConn))
                    {
                        dbCmd.CommandType = CommandType.Text;
                        using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, dbCmd))
                        {
                            //retrieve the result
                            DataSet oResult = new DataSet();
                            da.Fill(oResult);

                            if (oResult.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow dr in oResult.Tables[0].Rows)
                                {
                                    Spacer oResultRow = new Spacer();
                                    //replace the PKC stuff - i need to work with NULLS
                                    try { oResultRow.Thickness = (string)dr["Thickness"]; }
                                    catch { }
                                    try { oResultRow.WidthInch = (string)dr["Width"]; }
                                    catch { }
                                    try { oResultRow.Heartline = (string)dr["Heartline"]; }
                                    catch { }
                                    try { oResultRow.Type = (string)dr["Type"]; }
                                    catch { }
                                    try { oResultRow.ChannelType = (string)dr["ChannelType"]; }
                                    catch { }
                                    try { oResultRow.PartName = (string)dr["Name"]; }
                                    catch { }
                                    try { oResultRow.PartNumber = (string)dr["PartNumber"]; }
                                    catch { }
                                    try { oResultRow.Description = (string)dr["Description"]; }
                                    catch { }

                                    alReturn.Add(oResultRow);
                                }
                                // Zero or a negative value turns this filter off. Otherwise only
                                // spacers whose parsed Thickness is at most fSpacerMaxThickness
                                // are kept, and all others are removed after loading. The run goes
                                // over the list already built, so it sees every row the query
                                // returned.
                                if (fSpacerMaxThickness > 0)
                                {
                                    for (int m = 0; m < alReturn.Count; m++)
                                    {
                                        if ((float)SGFunctions.GetDecimal(((Spacer)alReturn[m]).Thickness) > fSpacerMaxThickness)
                                        {
                                            // Stepping m back after RemoveAt keeps the loop on the
                                            // element that just shifted into this slot. For
                                            // thicknesses [0.25, 0.5, 0.25] with a maximum of
                                            // 0.25, index 1 is removed, m goes back to 0 and then
                                            // forward to 1, which now holds the third spacer, so
                                            // nothing is skipped.
                                            alReturn.RemoveAt(m--);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                catch
                {
                }
            }

            return alReturn;
        }

        /// <summary>
        /// Builds a WHERE clause from whichever of type and width is non-empty. Empty strings mean
        /// no filter, and a null argument ends in the empty catch with an empty list.
        /// </summary>
        public ArrayList GetSGBoxList(string sBoxType, string sBoxWidth)
        {
            ArrayList alReturn = new ArrayList();

            //need to load all the boxes into memory
            lock (m_oLocker)
            {
                try
                {
                    string sSQL;
                    sSQL = "SELECT * FROM SG_Box ";
                    // The branches cover both filters, type only and width only, and with neither
                    // the query returns every row ordered by type.
                    if (sBoxType.Length > 0 && sBoxWidth.Length > 0)
                    {
                        sSQL = sSQL + "WHERE (((SG_Box.Type)='" + sBoxType.Replace("'", "''") + "') AND ((SG_Box.Width)='" + sBoxWidth.Replace("'", "''") + "')) ";
                    }
                    else if (sBoxType.Length > 0)
                    {
                        sSQL = sSQL + "WHERE (((SG_Box.Type)='" + sBoxType.Replace("'", "''") + "')) ";
                    }
                    else if (sBoxWidth.Length > 0)
                    {
                        sSQL = sSQL + "WHERE (((SG_Box.Width)='" + sBoxWidth.Replace("'", "''") + "')) ";
                    }
                    sSQL += "ORDER BY SG_Box.Type ";

                    using (DbCommand dbCmd = DBFactory.GetCommand(this.m_ProviderType, sSQL, pplusConn))
                    {
                        dbCmd.CommandType = CommandType.Text;
                        using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, dbCmd))
                        {
                            //retrieve the result
                            DataSet oResult = new DataSet();
                            da.Fill(oResult);

                            if (oResult.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow dr in oResult.Tables[0].Rows)
                                {
                                    Box oResultRow = new Box();
                                    //replace the PKC stuff - i need to work with NULLS
                                    try { oResultRow.WidthInch = (string)dr["Width"]; }
                                    catch { }
                                    try { oResultRow.Type = (string)dr["Type"]; }
                                    catch { }
                                    try { oResultRow.Material = (string)dr["Material"]; }
                                    catch { }
                                    try { oResultRow.PartName = (string)dr["Name"]; }
                                    catch { }
                                    try { oResultRow.PartNumber = (string)dr["PartNumber"]; }
                                    catch { }
                                    try { oResultRow.HeartlineInch = (string)dr["HeartlineOffset"]; }
                                    catch { }
                                    try { oResultRow.Description = (string)dr["Description"]; }
                                    catch { }
                                    alReturn.Add(oResultRow);
                                }
                            }
                        }
                    }
                }
                catch
                {
                }
            }
            return alReturn;
        }

        /// <summary>
        /// With a material, the caming rows are those linked to it through SG_BoxToCaming. With an
        /// empty material every SG_Caming row is returned, and a null material ends in the empty
        /// catch with an empty list.
        /// </summary>
        public ArrayList GetSGCamingList(string sMaterial)
        {
            ArrayList alReturn = new ArrayList();

            //need to load all the caming into memory
            lock (m_oLocker)
            {
                try
                {
                    string sSQL;
                    if (sMaterial.Length > 0)
                    {
                        // The join also passes through SG_Box on its Material column, so a link
                        // row produces matches once for each SG_Box row with that material;
                        // DISTINCT keeps each caming row once. For example, two boxes of material
                        // "M" linked to one caming give one result, not two.
                        sSQL = "SELECT DISTINCT SG_Caming.* ";
                        sSQL += "FROM (SG_Box INNER JOIN SG_BoxToCaming ON SG_Box.Material = SG_BoxToCaming.Box) INNER JOIN SG_Caming ON SG_BoxToCaming.Caming = SG_Caming.Material ";
                        sSQL = sSQL + "WHERE (((SG_BoxToCaming.Box)='" + sMaterial.Replace("'", "''") + "')) ";
                    }
                    else
                    {
                        sSQL = "SELECT * FROM SG_Caming ";
                    }

                    using (DbCommand dbCmd = DBFactory.GetCommand(this.m_ProviderType, sSQL, pplusConn))
                    {
                        dbCmd.CommandType = CommandType.Text;
                        using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, dbCmd))
                        {
                            //retrieve the result
                            DataSet oResult = new DataSet();
                            da.Fill(oResult);

                            if (oResult.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow dr in oResult.Tables[0].Rows)
                                {
                                    Caming oResultRow = new Caming();
                                    //replace the PKC stuff - i need to work with NULLS
                                    try { oResultRow.WidthInch = (string)dr["Width"]; }
                                    catch { }
                                    try { oResultRow.Material = (string)dr["Material"]; }
                                    catch { }
                                    try { oResultRow.PartName = (string)dr["Name"]; }
                                    catch { }
                                    try { oResultRow.PartNumber = (string)dr["PartNumber"]; }
                                    catch { }
                                    try { oResultRow.Description = (string)dr["Description"]; }
                                    catch { }
                                    try { oResultRow.HeartlineInch = (string)dr["HeartlineOffset"]; }
                                    catch { }
                                    alReturn.Add(oResultRow);
                                }
                            }
                        }
                    }
                }
                catch
                {
                }
            }
            return alReturn;
        }

        /// <summary>
        /// Returns each distinct SG_Caming width as a string, with no sort order.
        /// </summary>
        public ArrayList GetSGCamingWidths()
        {
            ArrayList alReturn = new ArrayList();

            //need to load all the caming widths into memory
            lock (m_oLocker)
            {
                try
                {
                    string sSQL;
                    sSQL = "SELECT DISTINCT Width FROM SG_Caming ";

                    using (DbCommand dbCmd = DBFactory.GetCommand(this.m_ProviderType, sSQL, pplusConn))
                    {
                        dbCmd.CommandType = CommandType.Text;
                        using (DbDataAdapter da = DBFactory.GetDataAdapter(this.m_ProviderType, dbCmd))
                        {
                            //retrieve the result
                            DataSet oResult = new DataSet();
                            da.Fill(oResult);

                            if (oResult.Tables[0].Rows.Count > 0)
                            {
                                foreach (DataRow dr in oResult.Tables[0].Rows)
                                {
                                    // A null or non-string width is skipped by this try, so it
                                    // never appears in the list.
                                    try { alReturn.Add((string)dr["Width"]); }
                                    catch { }
                                }
                            }
                        }
                    }
                }
                catch
                {
                }
            }
            return alReturn;
        }

        /// <summary>
        /// Returns a Groove for each SG_GrooveTypes row, reading the fields by column position
        /// found through GetOrdinal.
        /// </summary>
        public ArrayList GetSGGrooveTypeList()
        {
            ArrayList alReturn = new ArrayList();

            try
            {
                // The lock covers only the using statement that follows it, which holds all the
                // reading. If it throws, the lock is released as the exception leaves it, and the
                // outer catch hides the error.
                lock (m_oLocker)
                using (DbCommand dbCmd = DBFactory.GetCommand(this.m_ProviderType, "SELECT * FROM SG_GrooveTypes", pplusConn))
				{
					using (DbDataReader dr = dbCmd.ExecuteReader())
					{
						while (dr.Read())
						{
							Groove oGroove = new Groove();
							oGroove.ID = dr.GetInt32(dr.GetOrdinal("ID"));
							oGroove.Name = dr.GetString(dr.GetOrdinal("Name"));
							// GetString throws on a DBNull value; that ends the loop, and the
							// caller gets only the grooves read before that row.
							oGroove.Description = dr.GetString(dr.GetOrdinal("Description"));
							alReturn.Add(oGroove);
						}
                    }
                }
            }
            catch
            {
            }

            return alReturn;
        }

        /// <summary>
        /// Reads SG_MetalMaterials the same way GetSGGrooveTypeList reads grooves: under the lock,
        /// with an empty catch around everything.
        /// </summary>
        public ArrayList GetSGMetalMaterialList()
        {
            ArrayList alReturn = new ArrayList();
            try
            {
                lock (m_oLocker)
                using (DbCommand dbCmd = DBFactory.GetCommand(this.m_ProviderType, "SELECT * FROM SG_MetalMaterials", pplusConn))
				{
					using (DbDataReader dr = dbCmd.ExecuteReader())
					{
						while (dr.Read())
						{
							MetalMaterial oMaterial = new MetalMaterial();
							oMaterial.ID = dr.GetInt32(dr.GetOrdinal("ID"));
							oMaterial.Name = dr.GetString(dr.GetOrdinal("Name"));
							// A null Name or Description makes GetString throw; that stops the
							// loop, and the materials read so far are returned.
							oMaterial.Description = dr.GetString(dr.GetOrdinal("Description"));
							alReturn.Add(oMaterial);
						}
					}
				}
            }
            catch
            {
            }
            return alReturn;
        }
        #endregion   Methods
    }
}
