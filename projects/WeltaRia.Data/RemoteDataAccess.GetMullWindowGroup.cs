/*
 * Builds and configures the runtime objects this data access layer hands out: mull window groups,
 * window groups, rooms, the common and library objects and PK libraries. It also reads workstation
 * records from the scheduler database. Each object comes from a class factory keyed by a type name
 * and the current brand ID, or from a built-in default class when m_NoPkDLLs is set, and is then
 * given this instance plus shared session state such as app config, user, client info, property
 * bag and performance list. GetMullWindowGroup and GetPKLibrary check the per-brand PK cache from
 * GetPKDataCache before using the factory, and question data is loaded from SQL or from generated
 * PK data depending on ePKDataMethod. Many public methods serialize on m_sLocker, and the queries
 * and columns read depend on m_eCurrentSchemaVersion.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Security.Principal;

using System.IO.Compression;

using TormeVex;
using TormeVex.Scheduling;
using WeltaRia;
using ASchemaVersions = WeltaRia.DBSchemaVersions;

namespace WeltaRia.Data
{
	/// <summary>
	/// Standard entity that encapsulates DataAccess functionality
	/// </summary>
	public partial class RemoteDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
	{
        /// <summary>
        /// Returns a new AMullWindowGroup for WrapID with its common, wrapping and library objects
        /// wired together. WID is used only to load wrapping questions on the old data path, and
        /// WSID only for product groups.
        /// </summary>
        public object GetMullWindowGroup(int WrapID, int WID, int WSID)
		{
			// GetCommonObject below reaches GetCommonClass, which locks m_sLocker again; Monitor
			// locks are reentrant, so the same thread does not block itself.
			lock(m_sLocker)
			{
                // Set only on a cache hit; when true, the question-loading block below is skipped,
                // so the cloned wrapping keeps whatever question groups it came with.
                bool FoundFromMemoryCache = false;
                AMullWindowGroup oMull = (AMullWindowGroup)GetMullWindowGroupObject();
				oMull.DataAccess = this;
				// Every call gets a fresh Guid, so two window groups built for the same WrapID
				// still have distinct IDs.
				oMull.ID = Guid.NewGuid();
				oMull.ConfigNameValues = cnvList;
				oMull.UserObject = oUser;
				oMull.paradigmPerformanceList = ppl;
				oMull.WrapID = WrapID;
                oMull.CommonDLL = (AVSACommon)GetCommonObject();
                PKCachedData oCache = GetPKDataCache();
                // The cache is consulted only when it is not being built (CreatingPKCache false),
                // a cache exists for the current brand and it holds WrapID; any other case goes to
                // the factory.
                if (!CreatingPKCache && oCache != null && oCache.WrappingCacheClass.ContainsKey(WrapID))
                {
                    // The caller gets the result of Clone(this), not the cache entry, and all
                    // setup below is applied to that result.
                    oMull.WrappingDLL = oCache.WrappingCacheClass[WrapID].Clone(this);
                    FoundFromMemoryCache = true;
                    DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.MullWindowGroup, WrapID.ToString(), true, oMull.WrappingDLL, m_oAppConfig, CreatingPKCache, m_iCurrentBrandID, m_oPKDataCache.PKCacheUsedExclusions);
                }
                else
                {
                    // Miss path: the factory object, or a default VSAWrapping when m_NoPkDLLs is
                    // set. Unlike GetPKLibrary, the result is not added to the cache here.
                    oMull.WrappingDLL = (AVSAWrapping)GetMullWindowGroupClass(WrapID);
                    // A miss is logged only when a brand cache exists; with no cache at all
                    // nothing is logged.
                    if (oCache != null)
                    {
                        //logging that we had a cache miss
                        DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.MullWindowGroup, WrapID.ToString(), false, oMull.WrappingDLL, m_oAppConfig, CreatingPKCache, m_iCurrentBrandID, m_oPKDataCache.PKCacheUsedExclusions);
                    }
                }
                // These assignments run on both the cached and uncached paths, so a cloned
                // wrapping always carries the current session's config, user, security XML and
                // client info.
                oMull.WrappingDLL.WrapID = WrapID;
                oMull.WrappingDLL.ParadigmPlusAppConfig = m_oAppConfig;
                oMull.WrappingDLL.RemoteMode = true;
                oMull.WrappingDLL.DebugMode = debugmode;
                oMull.WrappingDLL.DataAccess = oMull.DataAccess;
                oMull.WrappingDLL.ConfigNameValues = cnvList;
                oMull.WrappingDLL.UserSecurityXML = sSecurityXML;
                oMull.WrappingDLL.UserObject = oUser;
				oMull.WrappingDLL.clientInfo = oClientInfo;
                oMull.WrappingDLL.paradigmPerformanceList = ppl;
                oMull.WrappingDLL.PropertyBag = m_ahPropertyBag;
                // The same library object is assigned to the mull, its common object and its
                // wrapping, so all three share one instance.
                oMull.LibraryObject = GetLibraryClass();
                oMull.CommonDLL.LibraryObject = oMull.LibraryObject;
                oMull.WrappingDLL.LibraryObject = oMull.LibraryObject;

                if (!FoundFromMemoryCache)
                {
                    // Old path: wrapping questions are cached per WrapID in m_WrapQACache, created
                    // on first use. A miss loads them with GetWrappingQuestions and stores them,
                    // and the wrapping gets a clone of the cached list rather than the cached list
                    // itself.
                    if (ePKDataMethod == PKDataMethods.OldWay)
                    {
                        if (m_WrapQACache == null)
                            m_WrapQACache = new ZALDETIACacheGeneric<int, QuestionGroupList>();

                        QuestionGroupList qgWrap = m_WrapQACache.GetData(WrapID);

                        if (qgWrap == null)
                        {
                            qgWrap = GetWrappingQuestions(WrapID, WID);
                            m_WrapQACache.AddData(qgWrap, WrapID);
                        }

                        oMull.WrappingDLL.QuestionGroups = (QuestionGroupList)qgWrap.Clone();
                    }
                    else if (ePKDataMethod == PKDataMethods.NewGeneratedMethod)
                    {
                        DataAccessStatic.LoadWrappingPKGeneratedQA(oMull.WrappingDLL, m_oAppConfig);
                    }
                    else
                    {
                        // Any ePKDataMethod other than the two handled values throws, but only
                        // when the wrapping did not come from the memory cache.
                        throw new Exception("ERROR - no DB method? " + ePKDataMethod.ToString());
                    }
                }

                // The common object shares the wrapping's question groups reference, so it must
                // run after the questions are loaded or cloned above.
                oMull.CommonDLL.WrappingQuestionGroups = oMull.WrappingDLL.QuestionGroups;

                // Product groups are loaded on every call, cached or not. Product group dates are
                // used only when app config exists and UseProductGroupDates is true.
                DataAccessStatic.LoadWrappingProductGroups(WSID, WID, oMull.WrappingDLL, (m_oAppConfig != null && m_oAppConfig.UseProductGroupDates),
                    UsedProductGroupObjectFilterTypes, m_oProductGroupHelper, ProductGroups, m_gClientID, m_sBizSegmentCode, CentralizedProductFilterRules);
                
				return oMull;
			}
		}

		/// <summary>
		/// Creates a new wrapping object each call: a default VSAWrapping when m_NoPkDLLs is set,
		/// otherwise the factory object for "mullwindowgroup", WrapID as a string and the current
		/// brand. No caching happens here.
		/// </summary>
		public object GetMullWindowGroupClass(int WrapID)
		{
			if(m_NoPkDLLs)
				return new VSAWrapping();
			return moClassFactory.GetObject("mullwindowgroup", WrapID.ToString() ,m_iCurrentBrandID);
		}

		/// <summary>
		/// Public access to the lazily created library object shared by every object built in this
		/// class.
		/// </summary>
		public object GetLibrary()
		{
			return GetLibraryClass();
		}

		/// <summary>
		/// Returns the PK library for the pair (ID, ClassName). A hit returns the cached PKLibrary
		/// object itself, with no clone. A miss creates one and adds it to the brand cache, so a
		/// later call with the same pair is a hit.
		/// </summary>
		public object GetPKLibrary(int ID, string ClassName)
		{
			AVSAPKLibrary pkLibraryObject = null;

            PKCachedData oCache = GetPKDataCache();

            if (!CreatingPKCache && oCache != null && oCache.PKLibraryCacheClass.ContainsKeyPair(ID, ClassName))
            {
                pkLibraryObject = oCache.PKLibraryCacheClass[ID][ClassName].PKLibrary;
                DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.PKLibrary, ID.ToString() + "/" + ClassName, true, pkLibraryObject, m_oAppConfig, CreatingPKCache, m_iCurrentBrandID, m_oPKDataCache.PKCacheUsedExclusions);
            }
            else
            {
                 // This branch also runs while CreatingPKCache is true, so during cache creation
                 // every lookup goes to the factory and any new pair is stored.
                 pkLibraryObject = GetPKLibraryClass(ID, ClassName);
                    
                // Always add to library cache since we only get here if its missing...
                if (oCache != null && oCache.PKLibraryCacheClass.ContainsKeyPair(ID, ClassName) == false)
                {
                    DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.PKLibrary, ID.ToString() + "/" + ClassName, false, pkLibraryObject, m_oAppConfig, CreatingPKCache, m_iCurrentBrandID, m_oPKDataCache.PKCacheUsedExclusions);

                    // The inner list for an ID is created when its first ClassName arrives; later
                    // class names for that ID are added to the same list.
                    if (oCache.PKLibraryCacheClass.ContainsKey(ID) == false)
                        oCache.PKLibraryCacheClass.Add(ID, new PKLibraryCacheInfoList(null));

                    // The new entry records the library object, its ID, ClassName and the current
                    // brand.
                    oCache.PKLibraryCacheClass[ID].Add(ClassName, new PKLibraryCacheInfo(pkLibraryObject, null, -1, ID, ClassName, m_iCurrentBrandID));
                    DataAccessStatic.LogPKCacheClassAdd(PKDLLTypes.PKLibrary, ID.ToString() + "/" + ClassName, pkLibraryObject, m_oAppConfig, m_iCurrentBrandID, -1);
                }
            }

            return pkLibraryObject;
        }

        /// <summary>
        /// Creates a new PK library each call: a default VSAPKLibrary when m_NoPkDLLs is set,
        /// otherwise the factory object for "pklibrary", the ID string, ClassName and brand.
        /// </summary>
        private AVSAPKLibrary GetPKLibraryClass(int ID, string ClassName)
        {
            if (m_NoPkDLLs)
                return new VSAPKLibrary();

            return (AVSAPKLibrary)moClassFactory.GetObject("pklibrary", ID.ToString(), ClassName, m_iCurrentBrandID);
        }

		/// <summary>
		/// Creates the library once per instance and returns it afterwards. If the factory returns
		/// null, the field stays null and the next call tries the factory again. Properties are set
		/// only at creation, so later changes to fields such as m_oQuote or oUser are not pushed
		/// into an existing library object.
		/// </summary>
		private AVSALibrary GetLibraryClass()
		{
			if(libraryobject==null)
			{
                if (m_NoPkDLLs)
                    libraryobject = new VSALibrary();
                else
                    libraryobject = (AVSALibrary)moClassFactory.GetObject("library", m_iCurrentBrandID);

				if(libraryobject!=null)
				{
					libraryobject.ParadigmPlusAppConfig = m_oAppConfig;
					libraryobject.DebugMode = debugmode;
					libraryobject.RemoteMode=true;
					libraryobject.clientInfo = oClientInfo;
					libraryobject.DataAccess=this;
					libraryobject.UserObject = oUser;
					libraryobject.paradigmPerformanceList = ppl;
                    libraryobject.PropertyBag = m_ahPropertyBag;
					libraryobject.Quote=m_oQuote;
					libraryobject.InSunRoomConfigurator = this.InSunRoomConfigurator;
				}
			}
			return libraryobject;
		}

		/// <summary>
		/// Builds a new common object on each call and wires it to this instance's session state
		/// and the shared library. The comment field is reset to the configured default, and marked
		/// unedited, only when app config exists.
		/// </summary>
		public object GetCommonObject()
		{
			// The factory result must be an AVSACommon; the cast is not checked.
			AVSACommon commonobject = (AVSACommon)GetCommonClass();
			commonobject.ParadigmPlusAppConfig = m_oAppConfig;
			commonobject.RemoteMode=true;
			commonobject.DebugMode=debugmode;
			commonobject.DataAccess=this;
			commonobject.ConfigNameValues=cnvList;
			commonobject.UserSecurityXML = sSecurityXML;
			commonobject.UserObject = oUser;
			commonobject.clientInfo = oClientInfo;
			commonobject.paradigmPerformanceList = ppl;
            commonobject.PropertyBag = m_ahPropertyBag;
            commonobject.LibraryObject = GetLibraryClass();
            commonobject.MarkupDate = m_dtMarkupDate;
            if (m_oAppConfig != null)
            {
                commonobject.CommentRoomField = m_oAppConfig.CommentDefaultValue;
                commonobject.CommentRoomFieldEdited = false;
            }
			return commonobject;
		}

		/// <summary>
		/// Creates the bare common object under m_sLocker: a default VSACommon when m_NoPkDLLs is
		/// set, otherwise the factory object for "common" and the current brand.
		/// </summary>
		public object GetCommonClass()
		{
			lock(m_sLocker)
			{
                if (m_NoPkDLLs)
                    return new VSACommon();

				return moClassFactory.GetObject("common", m_iCurrentBrandID);
			}
		}

		/// <summary>
		/// Creates a window group and, on schemas that have the window group dimensions table,
		/// loads its dimensions by the method ePKDataMethod selects.
		/// </summary>
		public object GetWindowGroup()
		{
			lock(m_sLocker)
			{
                AWindowGroup oWindowGroup;
                Exception wgException = null;
                if (m_NoPkDLLs)
                {
                    oWindowGroup = new WindowGroup();
                }
                else
                {
				    // This factory overload reports a load failure through wgException instead of
				    // throwing here, so the error can be attached below when the object comes back
				    // null.
				    oWindowGroup = (AWindowGroup)moClassFactory.GetObject("windowgroup", m_iCurrentBrandID, out wgException);
                }

				//To prevent an exception during the Paradigm+ installation process, we check the schema version and only
                //set the dimensions if the window group dimensions table exists.
				if(m_eCurrentSchemaVersion >= ASchemaVersions.WindowGroupDimensions)
                {
                    // A load that returned no object is reported as an error, with the factory's
                    // exception attached when there is one.
                    if (oWindowGroup == null)
                        throw new Exception("Window group object could not be loaded.", wgException);

                    // Old path: dimensions are read from the database with argument 1.
                    if (ePKDataMethod == PKDataMethods.OldWay)
                    {
                        oWindowGroup.Dimensions = GetWindowGroupDimensions(1);
                    }
                    else if (ePKDataMethod == PKDataMethods.NewGeneratedMethod)
                    {
                        DataAccessStatic.LoadWindowGroupPKGeneratedQA(oWindowGroup);
                    }
                    else
                    {
                        throw new Exception("ERROR - no DB method? " + ePKDataMethod.ToString());
                    }
                }
				
                // On schemas older than WindowGroupDimensions the null check above is not reached,
                // so this can return null when the factory produced no object.
                return oWindowGroup;
			}
		}
        
        /// <summary>
        /// Returns the code of a business segment, or an empty string. Schemas at
        /// WindowGroupDimensions_2 or later use a stored procedure and those at MullDecoratorName
        /// or later a direct select; older schemas run no query. pplusConn is supplied by the
        /// caller and must already be open for ExecuteScalar to run.
        /// </summary>
        private string GetBusinessSegmentCode(int bizSegmentID, SqlConnection pplusConn)
        {
            SqlCommand command = null;
            string retValue = String.Empty;

            if (m_eCurrentSchemaVersion >= ASchemaVersions.WindowGroupDimensions_2)
            {
                command = new SqlCommand("GetBusinessSegmentCode", pplusConn);
                command.CommandType = CommandType.StoredProcedure;

                SqlParameter paramBizCode = new SqlParameter("@BizID", SqlDbType.Int);
                paramBizCode.Value = bizSegmentID;
                command.Parameters.Add(paramBizCode);
            }
            else if (m_eCurrentSchemaVersion >= ASchemaVersions.MullDecoratorName)
            {
                //Get the code directly.  We use this in the case where we support 2820, and they have run the newest scripts.
                command = new SqlCommand("select Code from businesssegments with (NOLOCK) where id = " + bizSegmentID.ToString(), pplusConn);
                command.CommandType = CommandType.Text;
            }

            // command is still null on schemas older than MullDecoratorName, so no query runs and
            // the empty string is returned.
            if (command != null)
            {
                object result = command.ExecuteScalar();
                // No row and a NULL code both give the empty string.
                if (result != null && result != DBNull.Value)
                {
                    retValue = Convert.ToString(result);
                }
            }

            return retValue;
        }

        /// <summary>
        /// Builds on GetWindowGroup, whose lock covers only creation and dimension loading; the
        /// session state set here is assigned outside the lock.
        /// </summary>
        public object GetWindowGroupStandardObject()
        {
            AWindowGroup oWindowGroup = (AWindowGroup)this.GetWindowGroup();
            oWindowGroup.DataAccess = this;
            oWindowGroup.ParadigmPlusAppConfig = m_oAppConfig;
            oWindowGroup.DebugMode = debugmode;
            oWindowGroup.paradigmPerformanceList = ppl;
            oWindowGroup.PropertyBag = m_ahPropertyBag;
            oWindowGroup.MarkupDate = this.MarkupDate;
            oWindowGroup.LibraryObject = this.GetLibraryClass();
            oWindowGroup.PricingVersion = m_ePricingVersion;
            oWindowGroup.Quote = m_oQuote;
            oWindowGroup.WebContext = m_eWebContext;

            if (m_oAppConfig != null)
            {
                oWindowGroup.CommentRoomField = m_oAppConfig.CommentDefaultValue;
                // CalculateStartYsVersion is copied from config here; the room builder below does
                // not set it.
                oWindowGroup.CalculateStartYsVersion = m_oAppConfig.CalculateStartYsVersion;
            }
            // The discount, promotion and warranty collections are assigned only when non-null, so
            // a null field leaves the window group's own value in place.
            if (m_oAvailableDiscounts != null)
            {
                oWindowGroup.AvailableDiscountInfos = m_oAvailableDiscounts;
            }
            if (m_oAvailablePromotions != null)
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
        /// Returns the PK cache for the current brand, or null when there is no cache or no entry
        /// for that brand. Callers treat null as caching being unavailable.
        /// </summary>
        private PKCachedData GetPKDataCache()
        {
            PKCachedData oCache = null;
            
            if (m_oPKDataCache != null && m_oPKDataCache.BrandCache.ContainsKey(m_iCurrentBrandID))
            {
                oCache = m_oPKDataCache.BrandCache[m_iCurrentBrandID];
            }

            return oCache;
        }

        /// <summary>
        /// Creates a Room directly with new, so m_NoPkDLLs and the factory play no part, and copies
        /// this instance's session state into it.
        /// </summary>
        private Room GetRoomStandardObject()
        {
            Room oRoom = new Room();
            oRoom.DataAccess = this;
            oRoom.ParadigmPlusAppConfig = m_oAppConfig;
            oRoom.DebugMode = debugmode;
            oRoom.paradigmPerformanceList = ppl;
            oRoom.PropertyBag = m_ahPropertyBag;
            oRoom.MarkupDate = this.MarkupDate;
            oRoom.LibraryObject = this.GetLibraryClass();
            oRoom.PricingVersion = m_ePricingVersion;
            oRoom.Quote = m_oQuote;
            if (m_oAppConfig != null)
            {
                oRoom.CommentRoomField = m_oAppConfig.CommentDefaultValue;
            }
            if (m_oAvailableDiscounts != null)
            {
                oRoom.AvailableDiscountInfos = m_oAvailableDiscounts;
            }
            if (m_oAvailablePromotions != null)
            {
                oRoom.AvailablePromotions = m_oAvailablePromotions;
            }
            if (m_oWarrantiesAvailable != null)
            {
                oRoom.WarrantiesAvailable = m_oWarrantiesAvailable;
            }

            return oRoom;
        }

        /// <summary>
        /// Room questions are loaded only on schemas at RoomProperties or later; earlier schemas
        /// return a room with no questions added.
        /// </summary>
        public object GetRoom()
		{
			lock(m_sLocker)
			{
                ARoom oRoom = GetRoomStandardObject();

				if(m_eCurrentSchemaVersion >= ASchemaVersions.RoomProperties)
				{
					LoadRoomQuestions(oRoom);
				}

				return oRoom;
			}
		}

		/// <summary>
		/// Runs in two phases: all questions are read on one connection and the reader is closed,
		/// then each question's answers are loaded on a separate connection. Default answers are
		/// applied last, after every question has its answers.
		/// </summary>
		private void LoadRoomQuestions(ARoom oRoom)
		{
			using(SqlConnection sqlConn = this.GetSQLConnection())
			{
				SqlCommand commQuestion;

                // Stored procedure on schemas at ExtendedPerformanceRemote or later; otherwise an
                // inline query whose column list grows with the schema version.
                if (m_eCurrentSchemaVersion >= ASchemaVersions.ExtendedPerformanceRemote)
                {
                    commQuestion = new SqlCommand("LoadRoomQuestions", sqlConn);
                    commQuestion.CommandType = CommandType.StoredProcedure;
                }
                else
                {
                    string sql = @"SELECT Q.QuestionID, Q.Visible, Q.DisplayName, Q.QuestionType, Q.ConvertUOM, Q.QuestionOrder, Q.BackendName, Q.IncludeInAttributeDisplay, Q.DefaultAnswer ";

                    // The consistency columns are selected only from InconsistentSetupCheck on,
                    // matching the guarded reads further down.
                    if (m_eCurrentSchemaVersion >= ASchemaVersions.InconsistentSetupCheck)
                    {
                        sql += ", Q.ConsistencyCheck, Q.ConsistencyCheckLockedForExternal ";

                    }
                    // The text path returns questions in QuestionOrder, so RoomQuestions is filled
                    // in that order.
                    sql += @"FROM RoomQuestions Q ORDER BY Q.QuestionOrder";

                    commQuestion = new SqlCommand(sql, sqlConn);
                    commQuestion.CommandType = CommandType.Text;
                }

                SqlDataReader readerQuestion = commQuestion.ExecuteReader();
                while (readerQuestion.Read())
                {
                    QuestionInt oQuestion = new QuestionInt();
                    oQuestion.QuestionID = Convert.ToInt32(readerQuestion["QuestionID"]);
					
					// Visible is stored both as the current and the default value, so later
					// changes to Visible leave the loaded value in DefaultVisible.
					bool visible = Convert.ToBoolean(readerQuestion["Visible"]);
					oQuestion.Visible = visible;
					oQuestion.DefaultVisible = visible;

					// The display name is translated against the RoomQuestion table using the
					// question ID and the field name "DisplayName".
					oQuestion.DisplayName= DataAccessStatic.Translate(Convert.ToString(readerQuestion["DisplayName"]), TranslationTables.RoomQuestion, oQuestion.QuestionID.ToString(), "DisplayName", m_bEnableTranslator, m_oTranslator);

					oQuestion.QuestionType = (QuestionTypes)Convert.ToInt32(readerQuestion["QuestionType"]);
                    oQuestion.UOMConversion = Convert.ToBoolean(readerQuestion["ConvertUOM"]);
                    oQuestion.QuestionOrder = Convert.ToInt32(readerQuestion["QuestionOrder"]);

                    // A NULL BackendName falls back to the untranslated DisplayName from the row.
                    // For example, a row with DisplayName "Width" and no BackendName gives
                    // BackendName "Width" even when the translated display name differs.
                    Object oBackendName = readerQuestion["BackendName"];
                    if (oBackendName == DBNull.Value)
                        oQuestion.BackendName = (string)readerQuestion["DisplayName"];
                    else
                        oQuestion.BackendName = (string)oBackendName;

                    Object oInclude = readerQuestion["IncludeInAttributeDisplay"];
                    if (oInclude != DBNull.Value)
                    {
                        oQuestion.IncludeInAttributeDisplay = Convert.ToBoolean(oInclude);
                    }

                    Object oDefault = readerQuestion["DefaultAnswer"];
                    if (oDefault != DBNull.Value)
                    {
                        oQuestion.DefaultAnswer = (string)oDefault;
                    }
                    // These columns are read only at InconsistentSetupCheck or later; on the
                    // stored procedure path, the procedure's result must contain them at that
                    // schema level.
                    if (m_eCurrentSchemaVersion >= ASchemaVersions.InconsistentSetupCheck)
                    {
                        Object oConsistency = readerQuestion["ConsistencyCheck"];
                        if (oConsistency != DBNull.Value)
                        {
                            oQuestion.CheckConsistency = Convert.ToBoolean(oConsistency);
                        }
                        Object oConsistencyLocked = readerQuestion["ConsistencyCheckLockedForExternal"];
                        if (oConsistencyLocked != DBNull.Value)
                        {
                            oQuestion.InconsistencyCheckLocked = Convert.ToBoolean(oConsistencyLocked);
                        }
                    }
                    oRoom.RoomQuestions.Add(oQuestion);
                }

                // The reader is closed explicitly and the connection is disposed when the using
                // block ends, before any answer query runs.
                readerQuestion.Close();
			}

			// Each question opens its own connection for its answers, so N questions mean N
			// further queries.
			foreach(QuestionInt oQuestion in oRoom.RoomQuestions)
			{
                LoadRoomQuestionAnswers(oQuestion);
			}

            // Runs after all answers are loaded, so defaults are chosen from complete answer
            // lists.
            DataAccessStatic.SetDefaultAnswer(oRoom.RoomQuestions, oRoom.ParadigmPlusAppConfig);
		}

        /// <summary>
        /// Adds the answers of one room question to oQuestion.Answers, with translated text and
        /// help flags.
        /// </summary>
        private void LoadRoomQuestionAnswers(QuestionInt oQuestion)
        {
            // Any failure while loading answers is reported to the caller with the question ID, so
            // a question is never returned with only some or none of its answers.
            try
            {
                using (SqlConnection sqlConn = this.GetSQLConnection())
                {
                    SqlCommand commAnswer;
                    // On schemas at ExtendedPerformanceRemote or later a stored procedure with
                    // @QuestionID is used; otherwise an inline join, ordered by AnswerOrder,
                    // selects every answer column.
                    if (m_eCurrentSchemaVersion >= ASchemaVersions.ExtendedPerformanceRemote)
                    {
                        commAnswer = new SqlCommand("LoadRoomQuestionAnswers", sqlConn);
                        commAnswer.CommandType = CommandType.StoredProcedure;

                        SqlParameter paramQID = new SqlParameter("@QuestionID", SqlDbType.Int);
                        paramQID.Value = oQuestion.QuestionID;
                        commAnswer.Parameters.Add(paramQID);
                    }
                    else
                    {
                        commAnswer = new SqlCommand(
                            "SELECT A.*" +
                            " FROM (RoomQuestions Q INNER JOIN RoomQuestionsToRoomAnswers QTA ON Q.QuestionID = QTA.QuestionID) INNER JOIN RoomAnswers A ON QTA.AnswerID = A.AnswerID" +
                            " WHERE QTA.QuestionID=" + oQuestion.QuestionID.ToString() + " ORDER BY AnswerOrder", sqlConn);
                        commAnswer.CommandType = CommandType.Text;
                    }

                    SqlDataReader readerAnswer = commAnswer.ExecuteReader();
                    while (readerAnswer.Read())
                    {
                        AnswerInt answer = new AnswerInt();
                        answer.AnswerID = Convert.ToInt32(readerAnswer["AnswerID"]);
                        answer.AnswerID = Convert.ToInt32(readerAnswer["AnswerID"]);
                        bool visible = Convert.ToBoolean(readerAnswer["Visible"]);
                        answer.Visible = visible;
						answer.DefaultVisible = visible;
						// Display name and help description are translated against the RoomAnswer
						// table with the field name as part of the key.
						answer.DisplayName= DataAccessStatic.Translate(Convert.ToString(readerAnswer["DisplayName"]), TranslationTables.RoomAnswer, answer.ID.ToString(), "DisplayName", m_bEnableTranslator, m_oTranslator);

                        // AnswerOrder is unboxed straight to int, so the column must be a SQL int
                        // when it is not NULL.
                        if (readerAnswer["AnswerOrder"] != System.DBNull.Value)
                            answer.Order = (int)readerAnswer["AnswerOrder"];

                        if (readerAnswer["HelpImage"] != System.DBNull.Value)
                        {
                            // The help image is trimmed before the length test, so a value of only
                            // spaces becomes "" and does not set HasHelp on the question.
                            answer.HelpImage = ((string)readerAnswer["HelpImage"]).Trim();
                            if (answer.HelpImage.Length > 0)
                                oQuestion.HasHelp = true;
                        }

                        if (readerAnswer["HelpDescription"] != System.DBNull.Value)
                            answer.HelpDescription = DataAccessStatic.Translate(Convert.ToString(readerAnswer["HelpDescription"]), TranslationTables.RoomAnswer, answer.ID.ToString(), "HelpDescription", m_bEnableTranslator, m_oTranslator).Trim();

                        // As for questions, a NULL BackendName falls back to the untranslated
                        // DisplayName column.
                        if (readerAnswer["BackendName"] != System.DBNull.Value)
                            answer.BackendName = (string)readerAnswer["BackendName"];
                        else
                            answer.BackendName = (string)readerAnswer["DisplayName"];

                        // FloatValue is unboxed as double, so the column must be a SQL float; it
                        // is then narrowed to float.
                        if (readerAnswer["FloatValue"] != System.DBNull.Value)
                            answer.FloatValue = Convert.ToSingle((double)readerAnswer["FloatValue"]);
                        if (readerAnswer["StringValue"] != System.DBNull.Value)
                            answer.StringValue = DataAccessStatic.Translate((string)readerAnswer["StringValue"], TranslationTables.RoomAnswer, answer.AnswerID.ToString(), "StringValue", m_bEnableTranslator, m_oTranslator);
                        oQuestion.Answers.Add(answer);
                    }
                    readerAnswer.Close();
                }
            }
            catch (Exception ex)
            {
                // The inner exception is kept and the message adds the question ID, so a failure
                // names the question whose answers could not be loaded.
                throw new Exception("Room question answers could not be loaded for question " + oQuestion.QuestionID.ToString() + ".", ex);
            }
        }

        /// <summary>
        /// Marked obsolete; always returns a new empty ArrayList whatever type is passed.
        /// </summary>
        [Obsolete]
        public object GetAllWorkStations(int type)
		{
            return new ArrayList(); //return empty collection in this case, so that we don't barf in this scenario
		}

		/// <summary>
		/// Looks up a workstation by name on the scheduler connection. Returns a Workstation built
		/// from the first row, null when the procedure returns no rows, and null when no connection
		/// is obtained.
		/// </summary>
		public object GetWorkstationForMultiLevelBom(string WorkstationName)
		{
			lock(m_sLocker)
			{
                using (SqlConnection pplusConn = this.GetSQLConnection(SQLConnectionTypes.Scheduler))
                {
                    if (pplusConn != null)
                    {
                        SqlCommand sqlComm;
                        sqlComm = new SqlCommand("GetWorkstationForMultiLevelBom", pplusConn);
                        sqlComm.CommandType = CommandType.StoredProcedure;
                        // The timeout comes from app config, so m_oAppConfig must be non-null on
                        // this path.
                        sqlComm.CommandTimeout = this.m_oAppConfig.CommandTimeOut;
                        CreateParams(sqlComm, "@WorkstationName", SqlDbType.VarChar, WorkstationName);
                        SqlDataAdapter adapter = new SqlDataAdapter(sqlComm);
                        DataSet data = new DataSet();
                        adapter.Fill(data, "Workstations");

                        Workstation w = null;
                        // Only the first row is used when the procedure returns several.
                        if (data.Tables[0].Rows.Count > 0)
                        {
                            DataRow row = data.Tables[0].Rows[0];
                            w = new Workstation();
                            w.ID = Convert.ToInt32(row["ID"]);
                            // Name is taken from the argument, not from the row.
                            w.Name = (string)WorkstationName;
                            if (!row.IsNull("Capacity"))
                            {
                                // A Capacity value that cannot be converted to float leaves
                                // MaxCapacity at its default instead of failing the lookup.
                                try
                                {
                                    w.MaxCapacity = Convert.ToSingle(row["Capacity"]);
                                }
                                catch (Exception) { }
                            }
                            // Description is cast directly, so the procedure must return a
                            // non-NULL Description for a found workstation.
                            w.Description = (string)row["Description"];
                            // Dept stays unset when DepartmentName is NULL.
                            if (row["DepartmentName"] != DBNull.Value)
                            {
                                w.Dept = (string)row["DepartmentName"];
                            }
                        }
                        return w;
                    }
                }
            }
			return null;
		}

		/// <summary>
		/// Same lookup narrowed by department name. The parameters use AddWithValue, so their SQL
		/// types are inferred from the string arguments.
		/// </summary>
		public object GetWorkstationForMultiLevelBom(string DeptName, string WorkstationName)
		{
			lock(m_sLocker)
			{
                using (SqlConnection pplusConn = this.GetSQLConnection(SQLConnectionTypes.Scheduler))
                {
                    if (pplusConn != null)
                    {
                        SqlCommand sqlComm = new SqlCommand("GetWorkstationForMultiLevelBomByWorkstationNameAndDepartmentName", pplusConn) { CommandType = CommandType.StoredProcedure, CommandTimeout = this.m_oAppConfig.CommandTimeOut };
                        sqlComm.Parameters.AddWithValue("@WorkstationName", WorkstationName);
                        sqlComm.Parameters.AddWithValue("@DepartmentName", DeptName);

                        SqlDataAdapter adapter = new SqlDataAdapter(sqlComm);
                        DataSet data = new DataSet();
                        adapter.Fill(data, "Workstations");

                        Workstation w = null;
                        if (data.Tables[0].Rows.Count > 0)
                        {
                            DataRow row = data.Tables[0].Rows[0];
                            w = new Workstation();
                            w.ID = Convert.ToInt32(row["ID"]);
                            w.Name = (string)WorkstationName;
                            if (!row.IsNull("Capacity"))
                            {
                                try
                                {
                                    w.MaxCapacity = Convert.ToSingle(row["Capacity"]);
                                }
                                catch { }
                            }
                            w.Description = (string)row["Description"];
                            // Dept is set from the argument rather than from the row.
                            w.Dept = (string)DeptName;
                        }
                        return w;
                    }
                }
            }
			return null;
		}

        /// <summary>
        /// Marked obsolete; returns the branch GUID of a workstation through a text query joining
        /// branch, department and workstation.
        /// </summary>
        [Obsolete]
		public Guid GetWorkStationBranch(int WorkStationID)
		{
			lock(m_sLocker)
			{
				// The using block starts only after the null check, so a null connection returns
				// Guid.Empty without entering it.
				SqlConnection pplusConn = this.GetSQLConnection(SQLConnectionTypes.Scheduler);
				if(pplusConn!=null)
				{
					using(pplusConn)
					{
						SqlCommand sqlComm = new SqlCommand("select branch.BranchID from branch with (NOLOCK)  inner join Department with (NOLOCK)  on department.BranchID = Branch.BranchID inner join Workstation with (NOLOCK)  on Workstation.DeptID = Department.DeptID where workstation.ID = " + WorkStationID, pplusConn);
						sqlComm.CommandType=CommandType.Text;
                        object scalar = sqlComm.ExecuteScalar();
						// Guid.Empty is returned when the workstation has no matching branch row
						// or the value is NULL.
						Guid g = Guid.Empty;
						if (scalar != null && scalar != DBNull.Value)
						{
							// The scalar is unboxed directly, so BranchID must be a SQL
							// uniqueidentifier.
							g = (Guid)scalar;
						}
                        return g;
					}
				}
			}
			return Guid.Empty;
		}

		/// <summary>
		/// Returns a boxed int branch ID. The result is 0 when the procedure returns no value or
		/// NULL, and null when no scheduler connection is obtained, so callers must handle three
		/// outcomes.
		/// </summary>
		public object GetWorkStationBranchV2(int WorkStationID)
		{
			lock(m_sLocker)
			{
                using (SqlConnection pplusConn = this.GetSQLConnection(SQLConnectionTypes.Scheduler))
                {
                    if (pplusConn != null)
                    {
                        SqlCommand sqlComm = new SqlCommand("GetWorkStationBranchByWorkStationID", pplusConn);
                        sqlComm.CommandType = CommandType.StoredProcedure;
                        CreateParams(sqlComm, "@WorkstationID", SqlDbType.Int, WorkStationID);
                        sqlComm.CommandTimeout = this.m_oAppConfig.CommandTimeOut;
                        object scalar = sqlComm.ExecuteScalar();
                        if (scalar != null && scalar != DBNull.Value)
                        {
                            // The scalar is unboxed directly, so the procedure must return a SQL
                            // int.
                            return (int)scalar;
                        }
                        return 0;
                    }
                }
            }
			return null;
		}

		/// <summary>
		/// Same lookup narrowed by branch, department and workstation name. Dept is taken from
		/// DeptName, and DepartmentName is not read from the row.
		/// </summary>
		public object GetWorkstationForMultiLevelBom(string BranchName, string DeptName, string WorkstationName)
		{
			lock(m_sLocker)
			{
                using (SqlConnection pplusConn = this.GetSQLConnection(SQLConnectionTypes.Scheduler))
                {
                    if (pplusConn != null)
                    {
                        SqlCommand sqlComm;

                        sqlComm = new SqlCommand("GetWorkstationForMultiLevelBomByWorkstationNameDepartmentNameAndBranchName", pplusConn);
                        sqlComm.CommandType = CommandType.StoredProcedure;
                        sqlComm.CommandTimeout = this.m_oAppConfig.CommandTimeOut;
                        CreateParams(sqlComm, "@WorkstationName", SqlDbType.VarChar, WorkstationName);
                        CreateParams(sqlComm, "@DepartmentName", SqlDbType.VarChar, DeptName);
                        CreateParams(sqlComm, "@BranchName", SqlDbType.VarChar, BranchName);

                        SqlDataAdapter adapter = new SqlDataAdapter(sqlComm);
                        DataSet data = new DataSet();
                        adapter.Fill(data, "Workstations");

                        Workstation w = null;
                        if (data.Tables[0].Rows.Count > 0)
                        {
                            w = new Workstation();
                            DataRow row = data.Tables[0].Rows[0];
                            w.ID = Convert.ToInt32(row["ID"]);
                            w.Name = (string)WorkstationName;
                            if (!row.IsNull("Capacity"))
                            {
                                try
                                {
                                    w.MaxCapacity = Convert.ToSingle(row["Capacity"]);
                                }
                                catch { }
                            }
                            w.Description = (string)row["Description"];
                            w.Dept = (string)DeptName;
                        }

                        // Returns null when no row matched, as the other workstation overloads do.
                        return w;
                    }
                }
            }
			return null;
		}
	}
}
