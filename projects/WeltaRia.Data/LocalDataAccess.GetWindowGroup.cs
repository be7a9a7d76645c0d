/*
 * Builds the window-group, mull-window-group and common objects for this data-access instance,
 * then fills them with question and answer data and with the session state the instance holds. It
 * also reads limitation values and call-size answer lists, each cached by a composite key. In
 * GetMullWindowGroup a new container gets a common object first. Its wrapping object is then
 * either cloned from the PK data cache or created through the class factory and filled by
 * GetWrappingQuestions, which calls LoadWrapAnswers once per question row, or by generated QA.
 * Product groups are loaded last. Most public readers serialize on m_oLocker, and queries branch
 * on m_eCurrentSchemaVersion, so columns appear only in schemas that have them.
 */
using System;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Data;
using System.Data.Common;
using TormeVex;
using WeltaRia;
using ZALDETIA.LocalDataAccess;
using PKDLLTypes = TormeVex.PKDLLTypes;
using SchemaVersionNumber = WeltaRia.DBSchemaVersions;

namespace WeltaRia.Data
{
	public partial class LocalDataAccess : IAppDataAccess, IDataAccess, System.ICloneable, IDisposable
	{
        /// <summary>
        /// Creates the window group through the class factory for the current brand and, for
        /// schemas at or above the minimum version, loads its data by ePKDataMethod: Dimensions
        /// uses this instance's loader and QuestionAnswer uses the static generated-QA loader.
        /// Below that version the object is returned as the factory produced it, with nothing
        /// loaded.
        /// </summary>
        public object GetWindowGroup()
		{
            // Shares m_oLocker with the other readers here. Monitor locks are reentrant, so
            // callers already holding the lock can call in without deadlocking.
            lock (m_oLocker)
            {
                System.Exception e;
                // The as-cast yields null both when the factory returns nothing and when it
                // returns an object of another type, so both cases reach the same error.
                AWindowGroup oWindowGroup = moClassFactory.GetObject("windowgroup", m_iCurrentBrandID, out e) as AWindowGroup;
                if (oWindowGroup == null)
                {
                    string sMsg = string.Format("Error creating WindowGroup object with your current PK ({0}).{1}HINT: You could try using PK management to delete and re-download this PK to fix it.", PKVersion, Environment.NewLine);
                    // The factory's own exception, when it reported one, is kept as the inner
                    // exception so the cause is not lost behind the PK hint.
                    if (e == null)
                        throw new Exception(sMsg);
                    else
                        throw new Exception(sMsg, e);
                }
                if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV12_3_651_0)
                {
                    switch (ePKDataMethod)
                    {
                        case PKDataMethods.Dimensions:
                            this.LoadWindowGroupDimensions(oWindowGroup);
                            break;

                        case PKDataMethods.QuestionAnswer:
                            DataAccessStatic.LoadWindowGroupPKGeneratedQA(oWindowGroup);
                            break;

                        default:
                            // Any PKDataMethods value without a case here makes every window-group
                            // request fail, so a new data method needs a branch in this switch.
                            throw new Exception("ERROR - no DB method? " + ePKDataMethod);
                    }
                }
                return oWindowGroup;
            }
		}//end method

        /// <summary>
        /// This helper function just fetches the 'businesssegments' table code for the bizSegmentID based on globals in this class (pplusConn, m_ProviderType).
        /// Lifted from GetWindowGroupPriceAdjustments.
        /// </summary>
        private string GetBusinessSegmentCode(int bizSegmentID)
        {
            // Paired with EndDebugTrace before the return; the swallowed OleDbException path still
            // reaches the end trace.
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetBusinessSegmentCode");

            // Stays empty when the schema predates business segments, when no row has this id, or
            // when the provider raises an OleDbException.
            string bizSegmentCode = "";
            if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV82_5_1_2_2130_0)
            {
                try
                {
                    string cmdString = "select Code from businesssegments where id = " + bizSegmentID.ToString();
                    using (DbCommand command = DBFactory.GetCommand(m_ProviderType, cmdString, pplusConn))
                    {
                        command.CommandType = CommandType.Text;
                        using (DbDataReader dataReader = command.ExecuteReader())
                        {
                            // Only the first matching row is read; a duplicate id would be
                            // ignored.
                            if (dataReader.Read())
                            {
                                // A DBNull Code becomes an empty string through ToString, so
                                // callers cannot tell a null code from a missing row.
                                bizSegmentCode = dataReader["Code"].ToString();
                            }
                        }
                    }

                }
                catch (OleDbException) // Prior to version 2.3.1.* (?) there's no businesssegbroups table...
                { }
            }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

            return bizSegmentCode;
        }

		/// <summary>
		/// Wraps GetWindowGroup and injects this instance's session state: config, debug flag,
		/// performance list, property bag, markup date, library, pricing version, quote and web
		/// context. GetWindowGroup either returns an AWindowGroup or throws, so the direct cast
		/// here cannot meet a null. The discount, promotion and warranty lists are assigned only
		/// when this instance has them, so otherwise the group keeps whatever values it already
		/// had.
		/// </summary>
		public object GetWindowGroupStandardObject()
		{
			AWindowGroup oWindowGroup = (AWindowGroup)this.GetWindowGroup();
			oWindowGroup.DataAccess = this;
			oWindowGroup.ParadigmPlusAppConfig = m_oAppConfig;
			oWindowGroup.DebugMode = debugmode;
			oWindowGroup.paradigmPerformanceList = ppl;
			oWindowGroup.PropertyBag = m_ahPropertyBag;
			oWindowGroup.MarkupDate = MarkupDate;
		    oWindowGroup.LibraryObject = this.GetLibraryClass();
		    oWindowGroup.PricingVersion = m_ePricingVersion;
			oWindowGroup.Quote = m_oQuote;
            oWindowGroup.WebContext = m_eWebContext;
			// Comment default and start-Y calculation version come only from app config; without
			// config these group properties are left untouched.
			if (m_oAppConfig != null)
			{
                oWindowGroup.CommentRoomField = m_oAppConfig.CommentDefaultValue;
                oWindowGroup.CalculateStartYsVersion = m_oAppConfig.CalculateStartYsVersion;
			}
		    if (m_oAvailableDiscounts != null)
		    {
		        oWindowGroup.AvailableDiscountInfos = m_oAvailableDiscounts;
		    }

            if (this.m_oAvailablePromotions != null)
            {
                oWindowGroup.AvailablePromotions = m_oAvailablePromotions;
            }

            if (m_oWarrantiesAvailable != null)
            {
                oWindowGroup.WarrantiesAvailable = m_oWarrantiesAvailable;
            }

			return oWindowGroup;
		}

		/// <summary>
		/// Returns a fresh container on every call. GetMullWindowGroup casts it to AMullWindowGroup
		/// before filling it.
		/// </summary>
		public object GetMullWindowGroupObject()
		{
			MullWindowGroups oMull = new MullWindowGroups();
			return oMull;
		}

		/// <summary>
		/// Obtains the common class and wires it to this instance's config, user, security XML,
		/// client info, config name values, property bag and library. RemoteMode is always forced
		/// to false for this local access. When config is present the comment field is reset to the
		/// config default and marked as not edited.
		/// </summary>
		public object GetCommonObject()
		{
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetCommonObject");

			AVSACommon CommonDLL = (AVSACommon)this.GetCommonClass();
			CommonDLL.ParadigmPlusAppConfig = m_oAppConfig;
			CommonDLL.RemoteMode = false;
			CommonDLL.DebugMode = debugmode;
			CommonDLL.DataAccess = this;
			CommonDLL.ConfigNameValues = this.cnvList;
			CommonDLL.UserSecurityXML = sSecurityXML;
			CommonDLL.UserObject = oUser;
			CommonDLL.clientInfo = oClientInfo;
			CommonDLL.paradigmPerformanceList = ppl;
			CommonDLL.PropertyBag = m_ahPropertyBag;
			CommonDLL.LibraryObject = GetLibraryClass();
			CommonDLL.MarkupDate = m_dtMarkupDate;
			if (m_oAppConfig != null)
			{
				CommonDLL.CommentRoomField = m_oAppConfig.CommentDefaultValue;
				CommonDLL.CommentRoomFieldEdited = false;
			}

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

			return CommonDLL;
		}//end method

		/// <summary>
		/// Assembles a mull window group for one wrap in a fixed order. It creates the container,
		/// attaches a common object and then obtains the wrapping object from the PK cache or the
		/// factory. It applies the session state and loads questions only when the object was not
		/// cached. The question groups are then shared with the common object, and product groups
		/// are loaded last using WSID and WID, which default to 0.
		/// </summary>
		public object GetMullWindowGroup(int WrapID, int WID = 0, int WSID = 0)
		{
            lock(m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetMullWindowGroup");

                bool UsedCached = false;
                AMullWindowGroup mwgMWG = null;
                mwgMWG = (AMullWindowGroup)this.GetMullWindowGroupObject();

                mwgMWG.WrapID = WrapID;
                mwgMWG.DataAccess = this;
                mwgMWG.ConfigNameValues = this.cnvList;
                mwgMWG.UserObject = oUser;
                mwgMWG.UserSecurityXML = sSecurityXML;

                mwgMWG.WrapID = WrapID;
                // A new Guid per call means two requests for the same WrapID yield containers with
                // distinct IDs.
                mwgMWG.ID = System.Guid.NewGuid();
                mwgMWG.CommonDLL = (AVSACommon)this.GetCommonObject();

                // pcd is null when the brand has no PK data cache; both the hit test and the miss
                // logging below allow for that.
                PKCachedData pcd = DataAccessStatic.GetPKDataCache(m_oPKDataCache, m_iCurrentBrandID);

                // The cache is bypassed while the PK cache itself is being built, so building
                // always goes through the factory path. Otherwise a clone of the cached wrapping
                // object is used, bound to this instance, rather than the cached entry itself.
                if (!this.CreatingPKCache && pcd != null && pcd.WrappingCacheClass.ContainsKey(WrapID))
                {
                    mwgMWG.WrappingDLL = pcd.WrappingCacheClass[WrapID].Clone(this);

                    UsedCached = true;
                    DataAccessStatic.LogPKCacheHitOrMiss(TormeVex.PKDLLTypes.Wrap, WrapID.ToString(), true, mwgMWG.WrappingDLL,
                        m_oAppConfig, this.CreatingPKCache, m_iCurrentBrandID, m_oPKDataCache.PKCacheUsedExclusions);
                }
                else
                {
                    // Factory path: the wrapping object starts without questions, which the switch
                    // below loads because UsedCached stays false.
                    mwgMWG.WrappingDLL = (AVSAWrapping)this.GetMullWindowGroupClass(WrapID);

                    // Misses are logged only when a cache exists; with no cache for the brand
                    // nothing is logged.
                    if (pcd != null)
                    {
                        DataAccessStatic.LogPKCacheHitOrMiss(TormeVex.PKDLLTypes.Wrap, WrapID.ToString(), false, mwgMWG.WrappingDLL,
                            m_oAppConfig, this.CreatingPKCache, m_iCurrentBrandID, m_oPKDataCache.PKCacheUsedExclusions);
                    }
                }

                // These assignments run on both paths, so a cloned cached object also carries this
                // call's config, user, property bag and WrapID.
                mwgMWG.WrappingDLL.ParadigmPlusAppConfig = m_oAppConfig;
                mwgMWG.WrappingDLL.RemoteMode = false;
                mwgMWG.WrappingDLL.DebugMode = debugmode;
                mwgMWG.WrappingDLL.DataAccess = mwgMWG.DataAccess;
                mwgMWG.WrappingDLL.ConfigNameValues = this.cnvList;
                mwgMWG.WrappingDLL.UserSecurityXML = this.sSecurityXML;
                mwgMWG.WrappingDLL.UserObject = oUser;
                mwgMWG.WrappingDLL.clientInfo = oClientInfo;
                mwgMWG.WrappingDLL.paradigmPerformanceList = ppl;
                mwgMWG.WrappingDLL.PropertyBag = m_ahPropertyBag;
                mwgMWG.WrappingDLL.WrapID = WrapID;
                // One library object is shared by the container, its common object and its
                // wrapping object.
                mwgMWG.LibraryObject = GetLibraryClass();
                mwgMWG.CommonDLL.LibraryObject = mwgMWG.LibraryObject;
                mwgMWG.WrappingDLL.LibraryObject = mwgMWG.LibraryObject;

                // A cached wrapping object already carries its question groups, so reloading is
                // skipped and the assignment after the switch uses the cached ones.
                if (!UsedCached)
                {
                    switch (ePKDataMethod)
                    {
                        case PKDataMethods.Dimensions:
                            //LOAD WRAPPING Q
                            //Question Cache
                            if (m_WrapQACache == null)
                            {
                                m_WrapQACache = new ZALDETIACacheGeneric<int, QuestionGroupList>();
                            }

                            QuestionGroupList oQuestions = m_WrapQACache.GetData(WrapID);

                            if (oQuestions == null)
                            {
                                oQuestions = this.GetWrappingQuestions(WrapID);

                                // An empty list returned for a wrap with no questions is cached
                                // too, so the query is not repeated for it.
                                m_WrapQACache.AddData(oQuestions, WrapID);
                            }

                            // The cached list stays in the cache, and the wrapping object receives
                            // the result of Clone() instead.
                            mwgMWG.WrappingDLL.QuestionGroups = (QuestionGroupList)oQuestions.Clone();
                            break;

                        case PKDataMethods.QuestionAnswer:
                            DataAccessStatic.LoadWrappingPKGeneratedQA(mwgMWG.WrappingDLL, m_oAppConfig);
                            break;

                        default:
                            throw new Exception("ERROR - no DB method? " + ePKDataMethod);
                    }//end switch
                }

                // The common object gets the same question-group reference as the wrapping object,
                // not a separate list.
                mwgMWG.CommonDLL.WrappingQuestionGroups = mwgMWG.WrappingDLL.QuestionGroups;

                // Product-group dates are used only when config exists and enables them.
                DataAccessStatic.LoadWrappingProductGroups(WSID, WID, mwgMWG.WrappingDLL, (m_oAppConfig !=null && m_oAppConfig.UseProductGroupDates), UsedProductGroupObjectFilterTypes, m_oProductGroupHelper, this.ProductGroups, m_gClientID,
                    m_sBizSegmentCode, this.CentralizedProductFilterRules);

                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

                return mwgMWG;
            }
		}

		/// <summary>
		/// Reads the wrap's question groups with one joined query through the wrap-to-question
		/// mapping. The rows are folded into QuestionGroup objects, and LoadWrapAnswers fills each
		/// question's answers. SetDefaultAnswer is then applied to the whole result. Columns
		/// selected here depend on schema version, and each column read below is guarded by the
		/// same version test.
		/// </summary>
		private QuestionGroupList GetWrappingQuestions(int WrapID)
		{
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWrappingQuestions");

			string strSQL = "";
			strSQL = "SELECT WrappingQuestions.*, "
				+ "WrappingQuestionGroups.groupname, "
				+ "WrappingQuestionGroups.backendname as groupbackendname, WrappingQuestionGroups.GroupOrder, DefaultAnswer ";
			// DefaultExpandedState is selected only from this version, and it is read under the
			// same check further down. The two checks must stay in step, or the row lookup fails
			// on a missing column.
			if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV5_4_645_8)
				strSQL += ", WrappingQuestionGroups.DefaultExpandedState ";
            if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV17_9_3) // and 18.0+
                strSQL += DataAccessStatic.AddInfoLinksSelect("WrappingQuestionGroups");
            if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV17_9_3) // and 18.0+
                strSQL += DataAccessStatic.AddInfoLinksSelect("WrappingQuestions");
			strSQL += "FROM (WrappingQuestionGroups INNER JOIN WrappingQuestions ON WrappingQuestionGroups.GroupID = WrappingQuestions.GroupID) INNER JOIN WrapToQuestions ON WrappingQuestions.QuestionID = WrapToQuestions.QuestionID ";
			strSQL += "where WrapToQuestions.WrapID = " + WrapID.ToString();
			// The folding loop starts a new group whenever GroupName differs from the previous
			// row, so rows of one group must arrive consecutively. For example, rows named A, A,
			// B, A would give three groups: A with two questions, B with one and A with one.
			strSQL += " order by GroupOrder,  WrappingQuestions.GroupID, QuestionOrder";
			QuestionGroupList Groups = null;
			Groups = new QuestionGroupList();
            DataSet dsQ;
			using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, strSQL, pplusConn))
			{

				cmd.CommandType = System.Data.CommandType.Text;
				using (DbDataAdapter adapter = DBFactory.GetDataAdapter(m_ProviderType, cmd))
				{
					dsQ = new DataSet();
					adapter.Fill(dsQ);
					// With no rows the list stays empty, and SetDefaultAnswer still runs on it.
					if (dsQ.Tables[0].Rows.Count > 0)
					{
						string sCurrentCategory = "";
						QuestionGroup group = null;
						Question question = null;
						foreach (DataRow row in dsQ.Tables[0].Rows)
						{
							// The (string) cast throws if GroupName is DBNull.
							if (sCurrentCategory != (string)row["GroupName"])
							{
								// The previous group is pushed only when a new name starts; the
								// last group is added after the loop.
								if (group != null)
									Groups.Add(group);
								group = new QuestionGroup();
								group.BackendName = (string)row["groupbackendname"];
								if (!row.IsNull("GroupOrder"))
									group.GroupOrder = Convert.ToInt32(row["GroupOrder"]);

								group.ID = new System.Guid(row["GroupID"].ToString());
								group.Name = DataAccessStatic.Translate(row["GroupName"].ToString(), TranslationTables.QuestionGroups, group.ID.ToString(), 
                                    "GroupName",m_bEnableTranslator, m_oTranslator);
								sCurrentCategory = (string)row["GroupName"];
								if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV5_4_645_8)
									group.CurrentState = (ExpandedState)(row["DefaultExpandedState"] == DBNull.Value ? 0 : Convert.ToInt32(row["DefaultExpandedState"]));

                                if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV17_9_3) // and 18.0+
                                    DataAccessStatic.AddInfoLinks("WrappingQuestionGroups", group, row, TranslationTables.QuestionGroups, 
                                        group.ID.ToString(),m_bEnableTranslator,m_oTranslator);
							}

							question = new Question();
							// Flags stored as integers become true for any non-zero value, for
							// example 1 or 2, and false for 0.
							question.CausesRedraw = Convert.ToBoolean(Convert.ToInt32(row["CausesRedraw"]));
							question.QuestionID = new System.Guid(row["QuestionID"].ToString());
							question.QuestionType = (QuestionTypes)Convert.ToInt32(row["QuestionType"]);
							question.UOMConversion = Convert.ToBoolean(Convert.ToInt32(row["uomConversion"]));
		
							question.DisplayName = DataAccessStatic.Translate(row["DisplayName"].ToString(), TranslationTables.Questions, question.QuestionID.ToString(), 
                                "DisplayName", m_bEnableTranslator, m_oTranslator);
                            // Visible is copied into DefaultVisible so the starting visibility
                            // stays known after Visible changes.
                            bool bVisible = Convert.ToBoolean(Convert.ToInt32(row["Visible"]));
                            question.Visible = bVisible;
                            question.DefaultVisible = bVisible;
							question.BackendName = (string)row["BackendName"];
							if (m_eCurrentSchemaVersion >=SchemaVersionNumber.ZaldetiaSchemaV5_8_451_5)
								if (!row.IsNull("IncludeInAttributeDisplay"))
									question.IncludeInAttributeDisplay = Convert.ToBoolean(row["IncludeInAttributeDisplay"]);
							//MSBUG 1929
							if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV5_8_453_12)
							{
								if (!row.IsNull("ConsistencyCheck"))
									question.CheckConsistency = Convert.ToBoolean(row["ConsistencyCheck"]);
								if (!row.IsNull("ConsistencyCheckLockedForExternal"))
									question.InconsistencyCheckLocked = Convert.ToBoolean(row["ConsistencyCheckLockedForExternal"]);
							}
							if (!row.IsNull("QuestionOrder"))
								question.QuestionOrder = Convert.ToInt32(row["QuestionOrder"]);

							// If the ExcludeFromHash column is absent or its value does not
							// convert, the empty catch leaves the question's default in place. The
							// UnansweredStopType block below follows the same pattern.
							try
							{
								if (!row.IsNull("ExcludeFromHash"))
									question.ExcludeFromHash = Convert.ToBoolean(Convert.ToInt32(row["ExcludeFromHash"]));

							}
							catch{}//MSBUG 7232

							try
							{
								//MSBUG 8894
								if (!row.IsNull("UnansweredStopType"))
									question.UnansweredStopType = (StopTypeEnum)Convert.ToInt32(row["UnansweredStopType"]);
							}
							catch{}


                            // EPLUS-10553
                            if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV17_9_3 && !row.IsNull("AllowDrawingPreview"))
                                question.AllowDrawingPreview = Convert.ToBoolean(row["AllowDrawingPreview"]);

							// Wrapping questions always start with no common logic value.
							question.CommonLogicValue = CommonLogicValues.None;

                            if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV17_9_3) // and 18.0+
                                DataAccessStatic.AddInfoLinks("WrappingQuestions", question, row, TranslationTables.Questions, question.QuestionID.ToString(),
                                    m_bEnableTranslator,m_oTranslator);

							// Runs one answer query per question row, so a wrap with N questions
							// issues N extra queries.
							this.LoadWrapAnswers(question, WrapID);

                            if (!row.IsNull("DefaultAnswer"))
                            {
                                question.DefaultAnswer = (string)row["DefaultAnswer"];
                            }

							group.Questions.Add(question);

						}//end foreach
						// Each row adds a question, so any group reaching this point has at least
						// one question.
						if (group != null && group.Questions.Count > 0)
							Groups.Add(group);
					}//end if

				}
			}
		    // Runs after all groups are built, so default answers are applied across the complete
		    // list.
		    DataAccessStatic.SetDefaultAnswer(Groups,m_oAppConfig);

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            return Groups;
		}


        /// <summary>
        /// Loads the answers mapped to one question for one wrap, in AnswerOrder, and appends them
        /// to question.Answers. Display names, help descriptions, string values and hover text pass
        /// through the translator when it is enabled.
        /// </summary>
        private void LoadWrapAnswers(Question question, int WrapID)
		{
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LoadWrapAnswers");

            string SQL = "SELECT WrappingAnswers.* ";
            if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV17_9_3) // and 18.0+
                SQL += DataAccessStatic.AddInfoLinksSelect("WrappingAnswers");
            // The hover-text column is selected, joined and read only under HasAnswerHoverText.
            // The left outer join keeps answers that have no hover row; their Text is null and is
            // skipped when read.
            if (DataAccessStatic.HasAnswerHoverText(m_eCurrentSchemaVersion))
                SQL += ", WAHD.Text ";
			SQL += "FROM ((WrappingAnswers INNER JOIN WrapQuestionsToAnswers ON WrappingAnswers.AnswerID = WrapQuestionsToAnswers.AnswerID) INNER JOIN WrappingQuestions ON WrapQuestionsToAnswers.QuestionID = WrappingQuestions.QuestionID) ";
                 
            // added 5/22/06, MSBUG 10415
            if (DataAccessStatic.HasAnswerHoverText(m_eCurrentSchemaVersion))
                SQL += "LEFT OUTER JOIN WrappingAnswersHoverData WAHD ON WrappingAnswers.AnswerID = WAHD.AnswerID ";
			SQL += "WHERE (((WrapQuestionsToAnswers.WrapID)="
                + WrapID.ToString() + ") AND ((WrapQuestionsToAnswers.QuestionID) = "
                + ZALDETIA.LocalDataAccess.DBFactory.GetGuidSyntax(m_ProviderType, question.QuestionID) + ")) ";
			SQL += "ORDER BY WrappingAnswers.AnswerOrder ";
            DataSet ds;
			double FloatValue;

			using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, SQL, pplusConn))
			{
				cmd.CommandType = System.Data.CommandType.Text;
				using (DbDataAdapter adapter = DBFactory.GetDataAdapter(m_ProviderType, cmd))
				{
					ds = new DataSet();
					adapter.Fill(ds);
					if (ds.Tables[0].Rows.Count > 0)
					{
						foreach (DataRow row in ds.Tables[0].Rows)
						{
							Answer answer = new Answer();
							answer.ID = new System.Guid(row["AnswerID"].ToString());
							// HasHelp is only ever set to true here. One answer with a non-blank
							// help image marks the whole question, and a whitespace-only image
							// does not count.
							if (!row.IsNull("HelpImage"))
							{
								answer.HelpImage = ((string)row["HelpImage"]).Trim();
								if (answer.HelpImage.Length > 0)
									question.HasHelp = true;
							}
							if (!row.IsNull("HelpDescription"))
							{
								answer.HelpDescription = DataAccessStatic.Translate(row["HelpDescription"].ToString(),
									TranslationTables.Answers, answer.ID.ToString(), "HelpDescription",
									  m_bEnableTranslator, m_oTranslator).Trim();
							}
		
							answer.DisplayName = DataAccessStatic.Translate(row["DisplayName"].ToString(), 
                                TranslationTables.Answers, answer.ID.ToString(), "DisplayName",
                                m_bEnableTranslator, m_oTranslator);

                            if (m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV17_9_3) // and 18.0+
                                DataAccessStatic.AddInfoLinks("WrappingAnswers", answer, row, TranslationTables.Answers,
                                    answer.ID.ToString(), m_bEnableTranslator, m_oTranslator);

							// When BackendName is null, the untranslated DisplayName from the row
							// is used, not the translated one.
							if (!row.IsNull("BackendName"))
								answer.BackendName = (string)row["BackendName"];
							else
								answer.BackendName = (string)row["DisplayName"];

							// If CustomReportValue cannot be read, the empty catch leaves the
							// answer's default.
							try
							{
								if (!row.IsNull("CustomReportValue"))
									answer.CustomReportValue = (string)row["CustomReportValue"];
							}
							catch{}

							// Read as double and narrowed to float, so precision beyond single
							// range is lost.
							if (!row.IsNull("FloatValue"))
							{
								FloatValue = Convert.ToDouble(row["FloatValue"]);
                                answer.FloatValue = (float)FloatValue;
							}

							//ms bug 1809 Added Null Check.
							string sNewTranslatedText = row["StringValue"] != DBNull.Value ? row["StringValue"].ToString() : null;
							//ms bug1809 Added Null Check
							sNewTranslatedText = DataAccessStatic.Translate(sNewTranslatedText, TranslationTables.Answers,
								answer.ID.ToString(), "StringValue",
								m_bEnableTranslator, m_oTranslator);
							// StringValue is assigned only when Translate returns non-null;
							// otherwise the answer keeps its default.
							if (sNewTranslatedText != null)
								answer.StringValue = sNewTranslatedText;
                            bool bVisible = Convert.ToBoolean(Convert.ToInt32(row["Visible"]));
                            answer.Visible = bVisible;
                            answer.DefaultVisible = bVisible;

                            if (DataAccessStatic.HasAnswerHoverText(m_eCurrentSchemaVersion) && !row.IsNull("Text"))
                                answer.HoverText = DataAccessStatic.Translate(row["Text"].ToString(), TranslationTables.AnswerHoverData,
                                    answer.ID.ToString(), "Text",m_bEnableTranslator,m_oTranslator);

							question.Answers.Add(answer);
						}
					}
				}
			}

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
		}

		/// <summary>
		/// Asks the class factory for the wrapping class keyed by the wrap id as text and by the
		/// current brand; GetMullWindowGroup casts the result to AVSAWrapping.
		/// </summary>
		public object GetMullWindowGroupClass(int WrapID)
		{
			return this.moClassFactory.GetObject("mullwindowgroup", WrapID.ToString(), m_iCurrentBrandID);
		}

		/// <summary>
		/// Treats the caller as internal only when a user is set, this is not a PK vendor database
		/// and the user is a manufacturer. A null user therefore gets non-internal limitations.
		/// </summary>
		public LimitationValueList GetLimitationValues(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf)
		{
			bool bInternal;
			if (oUser != null && this.IsPKVendorDatabase == false && oUser.Manufacturer == true)
				bInternal = true;
			else
				bInternal = false;
			return GetLimitationValues(SeriesID, PType, Shape, BasePType, PConf, bInternal);
		}
		/// <summary>
		/// Returns limitation values for one product combination, cached per combination. Below the
		/// minimum schema version an empty list is returned without locking or caching.
		/// </summary>
		public LimitationValueList GetLimitationValues(int SeriesID, ProductTypes PType, WindowTypes Shape, ProductTypes BasePType, ProductConfigurations PConf, bool InternalUser)
		{

			if (this.m_eCurrentSchemaVersion < SchemaVersionNumber.ZaldetiaSchemaV5_0_443_11)
				return new LimitationValueList();
            lock (m_oLocker)
            {
                // Cache key example: SeriesID 12, PType 3, Shape 1, BasePType 0, PConf 2, internal
                // true gives "12|3|1|0|2|True"; the internal flag keeps internal and external
                // results apart.
                string ct = SeriesID.ToString() + "|" + Convert.ToInt32(PType).ToString() + "|" + Convert.ToInt32(Shape).ToString() + "|" + Convert.ToInt32(BasePType).ToString() + "|" + Convert.ToInt32(PConf).ToString() + "|" + InternalUser.ToString();
                LimitationValueList oLVL = this.m_LimValCache.GetData(ct);
                if (oLVL == null)
                {
                    oLVL = new LimitationValueList();

                    string xSeriesID = SeriesID.ToString();
                    string xPType = ((int)PType).ToString();
                    string xShape = ((int)Shape).ToString();
                    string xPConf = ((int)PConf).ToString();
                    string xBasePType = ((int)BasePType).ToString();

                    // Value 0 in a column acts as "all". Each filter below matches either the
                    // exact id or 0, so generic rows are returned alongside specific ones. Base
                    // product type reuses the product-type "all" value.
                    string xAllSeriesID = 0.ToString();
                    string xAllPTypeID = 0.ToString();
                    string xAllShapeID = 0.ToString();
                    string xAllPConfID = 0.ToString();

                    string cmdString = "SELECT lv.*, lim.BackendName, lim.LimitationType "
                        + "FROM LimitationValues as lv INNER JOIN Limitations as lim on lv.LimitationID = lim.ID "
                        + "WHERE ";
                    cmdString += " (SeriesID = " + xSeriesID + " OR SeriesID = " + xAllSeriesID + ")";
                    cmdString += " AND (ProductTypeID = " + xPType + " OR ProductTypeID = " + xAllPTypeID + ")";
                    cmdString += " AND (ShapeID = " + xShape + " OR ShapeID = " + xAllShapeID + ")";
                    cmdString += " AND (ProductConfigurationID = " + xPConf + " OR ProductConfigurationID = " + xAllPConfID + ")";
                    cmdString += " AND (BaseProductTypeID = " + xBasePType + " OR BaseProductTypeID = " + xAllPTypeID + ")";
                    // The Limitations table separates rows by user type: 1 for internal users, 0
                    // for everyone else.
                    cmdString += " AND lim.UserType = " + (InternalUser ? "1" : "0");
                    using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, cmdString, pplusConn))
                    {
                        using (DbDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                LimitationValue oLV = new LimitationValue(Convert.ToInt32(reader["ID"]), Convert.ToInt32(reader["LimitationID"]), (string)reader["BackendName"]);
                                oLV.SeriesID = Convert.ToInt32(reader["SeriesID"]);
                                oLV.Shape = (WindowTypes)Convert.ToInt32(reader["ShapeID"]);
                                oLV.ProductType = (ProductTypes)Convert.ToInt32(reader["ProductTypeID"]);
                                oLV.BaseProductType = (ProductTypes)Convert.ToInt32(reader["BaseProductTypeID"]);
                                oLV.ProductConfiguration = (ProductConfigurations)Convert.ToInt32(reader["ProductConfigurationID"]);
                                oLV.Value = (string)reader["LimitationValue"];
                                oLV.LimitationType = (LimitationTypes)Convert.ToInt32(reader["LimitationType"]);
                                oLVL.Add(oLV);
                            }
                        }
                        // Stored even when no rows matched, so a combination with no limitations
                        // is not queried again.
                        this.m_LimValCache.AddData(oLVL, ct);
                    }
                }
                return oLVL;
            }
		}

		/// <summary>
		/// Returns height and width answer pairs for a window description, cached by description.
		/// Below the minimum schema version an empty list is returned without caching.
		/// </summary>
		public CallWidthToCallHeightList GetWindowCallSizeAnswers(string ShortDescription)
		{
			if (this.m_eCurrentSchemaVersion < SchemaVersionNumber.ZaldetiaSchemaV6_1_3_9)
				return new CallWidthToCallHeightList();
            lock (m_oLocker)
            {
                CallWidthToCallHeightList oRet = this.m_CallSizeCache.GetData(ShortDescription);
                if (oRet == null)
                {
                    oRet = new CallWidthToCallHeightList();
                    // MeetsEgress exists only from this schema version; the column is added to the
                    // select and read by index only when present.
                    bool bMeetsEgress = this.m_eCurrentSchemaVersion >= SchemaVersionNumber.ZaldetiaSchemaV5_11_10_26;
                    // Doubling single quotes keeps the description a valid SQL literal; for
                    // example O'Neil becomes 'O''Neil'. A null description concatenates as an
                    // empty literal.
                    string sQuotedDescription = ShortDescription == null ? null : ShortDescription.Replace("'", "''");
                    string cmdString = "SELECT CallHeightAnswerID, CallWidthAnswerID" + (bMeetsEgress ? ", MeetsEgress" : string.Empty)
                        + " FROM WindowCallSizeAnswers";
                    cmdString += " WHERE ShortDescription = '" + sQuotedDescription + "'";
                    using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, cmdString, pplusConn))
                    {
                        using (DbDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                CallWidthToCallHeight oC2C = new CallWidthToCallHeight();
                                // Columns are read by position, so the select order fixes the
                                // mapping: first height, then width.
                                oC2C.HeightAnswerID = new System.Guid(reader[0].ToString());
                                oC2C.WidthAnswerID = new System.Guid(reader[1].ToString());
                                // A null MeetsEgress leaves the pair's default value.
                                if (bMeetsEgress && reader[2] != DBNull.Value)
                                    oC2C.MeetsEgress = Convert.ToBoolean(reader[2]);
                                oRet.Add(oC2C);
                            }
                        }
                    }
                    // An empty result is cached too, so unknown descriptions are not requeried.
                    m_CallSizeCache.AddData(oRet, ShortDescription);
                }
                return oRet;
            }
		}

        /// <summary>
        /// Same pattern as GetWindowCallSizeAnswers for window sets: a separate cache and table,
        /// its own minimum schema version and no MeetsEgress column.
        /// </summary>
        public CallWidthToCallHeightList GetWindowsetCallSizeAnswers(string ShortDescription)
        {
            if (m_eCurrentSchemaVersion < SchemaVersionNumber.ZaldetiaSchemaV99_6_0_0_DISCON_11110)
                return new CallWidthToCallHeightList();
            lock (m_oLocker)
            {
                CallWidthToCallHeightList oRet = m_WindowsetCallSizeCache.GetData(ShortDescription);
                if (oRet == null)
                {
                    oRet = new CallWidthToCallHeightList();
                    string sQuotedDescription = ShortDescription == null ? null : ShortDescription.Replace("'", "''");
                    string cmdString = "SELECT CallHeightAnswerID, CallWidthAnswerID FROM WindowsetCallSizeAnswers";
                    cmdString += " WHERE ShortDescription = '" + sQuotedDescription + "'";
                    using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, cmdString, pplusConn))
                    {
                        using (DbDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                CallWidthToCallHeight oC2C = new CallWidthToCallHeight();
                                oC2C.HeightAnswerID = new System.Guid(reader[0].ToString());
                                oC2C.WidthAnswerID = new System.Guid(reader[1].ToString());
                                oRet.Add(oC2C);
                            }
                        }
                    }
                    m_WindowsetCallSizeCache.AddData(oRet, ShortDescription);
                }
                return oRet;
            }
        }

		/// <summary>
		/// Returns answer-to-target-value pairs for one description and one target dimension kind,
		/// cached per pair. Below the minimum schema version an empty list is returned uncached.
		/// </summary>
		public DimensionAnswerTargetValueList GetWindowExtraDimensionCallSizeAnswers(string ShortDescription, MeasurementTypes TargetDimensionKind)
		{
			if(this.m_eCurrentSchemaVersion < SchemaVersionNumber.ZaldetiaSchemaV6_1_3_9)
				return new DimensionAnswerTargetValueList();
		    lock (m_oLocker)
		    {
		        // The key joins the description and the enum's name, as string concatenation
		        // formats it. The query below filters on the enum's numeric value instead.
		        string ct = ShortDescription + ":" + TargetDimensionKind;
		        DimensionAnswerTargetValueList oRet = this.m_ExtraCallSizeCache.GetData(ct);
		        if (oRet == null)
		        {
		            oRet = new DimensionAnswerTargetValueList();
		            string sQuotedDescription = ShortDescription == null ? null : ShortDescription.Replace("'", "''");
		            string cmdString = "SELECT AnswerID, TargetDimensionFloatValue FROM WindowDimensionAnswersToTargetDimensionValue";
		            cmdString += " WHERE ShortDescription = '" + sQuotedDescription + "'"
		                         + " AND TargetDimensionKind = " + ((int) TargetDimensionKind).ToString();
		            using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, cmdString, pplusConn))
		            {
		                using (DbDataReader reader = cmd.ExecuteReader())
		                {
		                    while (reader.Read())
		                    {

		                        DimensionAnswerTargetValue oD2T = new DimensionAnswerTargetValue();
		                        oD2T.AnswerID = new System.Guid(reader[0].ToString());
		                        // A null target value leaves TargetValue at its default; other
		                        // values are converted to single precision.
		                        if (reader[1] != DBNull.Value)
		                            oD2T.TargetValue = Convert.ToSingle(reader[1]);
		                        oRet.Add(oD2T);
		                    }
		                }
		            }
		            m_ExtraCallSizeCache.AddData(oRet, ct);
		        }
		        return oRet;
		    }
		}
	}
}
