/*
 * Applies saved preference answers to a window group's dimensions, its window sets, their windows,
 * grille choices and wrapping questions, and counts each applied match through ref counters.
 * Preference matching compares question names with preference names and, for most passes, also
 * checks the preference group name. The same file keeps a preference list up to date and loads
 * generated question and answer data from an "Injected.bin" manifest resource in the object's own
 * assembly, falling back to database initialisation when the resource is absent. It also reads
 * configurator settings and the publish version from the database. NFRC rating lookups go through
 * a cache and query the database only on a cache miss, then store the classified result for later
 * calls.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using WeltaRia;
using TormeVex;
using TormeVex.Preferences;
using FENMERO.ParadigmSqlRetry;
using System.Reflection;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        #region - Methods -
        #region * Private Methods *

        /// <summary>
        /// Group-level pass. Preference answers under the "WindowSet Dimension" header go first to
        /// the group's own dimensions and then to each window set's dimensions. Each window in
        /// every set then goes through the pass again, with the same list and the same shared
        /// counter. The range and stacking arguments are only handed on to those window calls.
        /// </summary>
        private static void ApplyPreferencesHelper(clsPreferencesList preferences, AWindowGroup windowGroup, ref int WindowPrefsUsed, int iGreaterThanValue, int iLessThanValue, bool setPreferenceForStacking)
        {
            clsPreferencesList results;

            #region - WindowGroup Level -
                        
            // The header lookup result is reused by the window-set pass below. When it is null or
            // empty, neither pass runs, so the windows below are never visited either.
            results = preferences.GetByHeaderName("WindowSet Dimension");
            if( results != null && results.Count > 0 )
            {
                foreach( Dimension dim in windowGroup.Dimensions )
                {
                    foreach( clsPreferences pref in results )
                    {
                        // Hidden dimensions are skipped. Names are compared trimmed and
                        // upper-cased, so a dimension " Width" matches a preference "WIDTH ".
                        // Every matching preference is applied in list order, so when a name
                        // appears twice, the later answer replaces the earlier one and the counter
                        // rises twice.
                        if (dim.Visible && (dim.DisplayName.Trim().ToUpper() == pref.Name.Trim().ToUpper()))
                        {
                            // The preferred answer is stored on the dimension before the lookup,
                            // because GetPreferredAnswer resolves from these values.
                            dim.PreferredAnswer = pref.AnswerName;
                            dim.PreferredAnswerValue = pref.AnswerValue;
                            Answer oPreferredAnswer;
                            string pPreferredAnswerName;
                            float pPreferredAnswerValue;
                            if (dim.GetPreferredAnswer(out oPreferredAnswer, out pPreferredAnswerName, out pPreferredAnswerValue))
                            {
                                // Numeric and Number dimensions take the resolved float value,
                                // while list dimensions take the resolved Answer object. Other
                                // question types fall through without a tracked change and without
                                // counting.
                                switch (dim.QuestionType)
                                {
                                    case QuestionTypes.Numeric:
                                    case QuestionTypes.Number:
                                        windowGroup.TrackDimensionChange(dim, pPreferredAnswerValue, AnsweredBy.Database);
                                        WindowPrefsUsed++;
                                        break;
                                    case QuestionTypes.HList:
                                    case QuestionTypes.VList:
                                        windowGroup.TrackDimensionChange(dim, oPreferredAnswer, AnsweredBy.Database);
                                        WindowPrefsUsed++;
                                        break;
                                }
                                // The answered-by flag is set whenever the preferred answer
                                // resolved, even for a question type the switch did not handle.
                                dim.AnsweredBy = AnsweredBy.Database;
                            }
                        }
                    }
                }
            }

            #endregion

            #region - WindowSet Level -

            if (results != null && results.Count > 0)
            {
                foreach( AWindowset set in windowGroup.WindowSets )
                {
                    foreach( Dimension dim in set.Dimensions )
                    {
                        foreach( clsPreferences pref in results )
                        {
                            // Same matching rule as the group level: visible dimensions only,
                            // trimmed and case-insensitive names. Changes here are tracked on the
                            // window set rather than on the group.
                            if (dim.Visible && (dim.DisplayName.Trim().ToUpper() == pref.Name.Trim().ToUpper()))
                            {
                                dim.PreferredAnswer = pref.AnswerName;
                                dim.PreferredAnswerValue = pref.AnswerValue;
                                Answer oPreferredAnswer;
                                string pPreferredAnswerName;
                                float pPreferredAnswerValue;
                                if (dim.GetPreferredAnswer(out oPreferredAnswer, out pPreferredAnswerName, out pPreferredAnswerValue))
                                {
                                    switch (dim.QuestionType)
                                    {
                                        case QuestionTypes.Numeric:
                                        case QuestionTypes.Number:
                                            set.TrackDimensionChange(dim, pPreferredAnswerValue, AnsweredBy.Database);
                                            WindowPrefsUsed++;
                                            break;
                                        case QuestionTypes.HList:
                                        case QuestionTypes.VList:
                                            set.TrackDimensionChange(dim, oPreferredAnswer, AnsweredBy.Database);
                                            WindowPrefsUsed++;
                                            break;
                                    }
                                    dim.AnsweredBy = AnsweredBy.Database;
                                }
                            }
                        }
                    }

                    #region - Windows -

                    foreach( AWindow win in set.Windows )
                    {
                        // The window is drawn before its preferences are applied.
                        win.DrawMe();

                        // The counter is passed by ref, so window-level matches add to the
                        // caller's total.
                        ApplyPreferencesHelper(preferences, win, ref WindowPrefsUsed, iGreaterThanValue, iLessThanValue, setPreferenceForStacking);
                    }

                    #endregion
                }
            }

            #endregion
        }

        /// <summary>
        /// Entry point that takes either a window or a window group and dispatches on the runtime
        /// type to the matching typed overload. Any other object, including null, is ignored and
        /// leaves the counter unchanged.
        /// </summary>
        internal static void ApplyPreferencesHelper(clsPreferencesList preferences, object windowOrWindowGroup, ref int WindowPrefsUsed, int iGreaterThanValue, int iLessThanValue, bool setPreferenceForStacking)
        {
            if( windowOrWindowGroup is AWindow )
            {
                ApplyPreferencesHelper(preferences, (windowOrWindowGroup as AWindow), ref WindowPrefsUsed, iGreaterThanValue, iLessThanValue, setPreferenceForStacking);
            }
            else
            {
                if( windowOrWindowGroup is AWindowGroup )
                {
                    ApplyPreferencesHelper(preferences, (windowOrWindowGroup as AWindowGroup), ref WindowPrefsUsed, iGreaterThanValue, iLessThanValue, setPreferenceForStacking);
                }
            }
        }

        /// <summary>
        /// Works only when preferences exist and the window belongs to a window set, because
        /// group-name checks use the parent set's GroupName. The order matters: grille type, then
        /// grille-app questions, then grille pattern, then pattern questions, and finally a rebuild
        /// of the grille steps. Each stage reads the window's current Grilleapp or Grillepattern as
        /// the earlier stages left it.
        /// </summary>
        internal static void ApplyGrillePreferences(clsPreferencesList preferences, AWindow oW, ref int GrillePrefsUsed, bool IsRemote, ManufacturerMeasurementTypes UserType)
        {
            if( preferences != null && oW.ParentWindowset != null )
            {
                // In local mode, a window with no grille app first gets its steps and a default
                // app, so the "None" checks below have an app to inspect.
                if (!IsRemote && oW.Grilleapp == null)
                {
                    // Makes sure the steps are created and lays down the default GrilleApp.
                    oW.GrilleEngine.SetupSteps();
                    oW.GrilleEngine.ApplyGrilles();
                }

                foreach( clsPreferences pref in preferences )
                {
                    // In translation mode, the untranslated name alone decides the match and the
                    // group is not checked. Otherwise both the exact name and the group must
                    // match.
                    if(QuotingPreferences.CheckForTranslation ? pref.NameMatchesUntranslated("Grille Type") : (pref.Name == "Grille Type" && pref.GroupNameMatches(oW.ParentWindowset.GroupName)))
                    {
                        foreach( AGrilleApp grilleapp in oW.AllGrilleApps )
                        {
                            //  Check to see if the grilleapp's name is a valid preference, 
                            //  then apply it if it is and increment the counter.
                            if( grilleapp.DisplayName.Trim().ToUpper() == pref.AnswerName.Trim().ToUpper() || grilleapp.DisplayName.Trim().ToUpper() == pref.AnswerValue.Trim().ToUpper() )
                            {
                                oW.GrilleEngine.ApplyGrilleAppToWindow( oW, grilleapp );
                                GrillePrefsUsed++;
                            }
                        }
                    }
                }
				
                // Question answers apply only when a real grille app is chosen, not "None". Each
                // preference whose group matches sets at most the first question with the same
                // exact display name.
                if( oW.Grilleapp != null && oW.Grilleapp.DisplayName != "None" )
                {
                    foreach( clsPreferences pref in preferences )
                    {
                        if( pref.GroupNameMatches( oW.ParentWindowset.GroupName ) )
                        {
                            for( int i = 0; i < oW.Grilleapp.Questions.Count; i++ )
                            {
                                Question q = oW.Grilleapp.Questions[i];
                                if( pref.Name == q.DisplayName )
                                {
                                    q.PreferredAnswer = pref.AnswerName;
                                    q.PreferredAnswerValue = pref.AnswerValue;
                                    oW.SetGrilleQuestionToAnswer(q, pref.AnswerName, true, true, AnsweredBy.Database);
                                    break;
                                }
                            }
                        }
                    }
                }
                if( oW.Grilleapp != null && oW.Grilleapp.DisplayName != "None" )
                    foreach( clsPreferences pref in preferences )
                    {
                        // Grille pattern matching is case-sensitive and untrimmed, unlike grille
                        // type. The outer break stops at the first "Grille Pattern" preference
                        // that matches by name, whether or not any pattern matched its answer.
                        if( QuotingPreferences.CheckForTranslation ? pref.NameMatchesUntranslated("Grille Pattern") : (pref.Name == "Grille Pattern" && pref.GroupNameMatches(oW.ParentWindowset.GroupName)) )
                        {
                            foreach( AGrillePattern grillepattern in oW.AllGrillePatterns )
                            {
                                //  Check to see if the grillepattern's name is a valid preference, 
                                //  then apply it if it is and set the grillepattern's answered by value.
                                if( grillepattern.DisplayName == pref.AnswerName || grillepattern.DisplayName == pref.AnswerValue )
                                {
                                    oW.GrilleEngine.ApplyGrillePatternToWindow( oW, grillepattern );
                                    oW.GrillePatternAnsweredBy = AnsweredBy.Database;
                                    break;
                                }
                            }
                            break;
                        }
                    }
                // Pattern questions need both a grille app and a grille pattern other than "None".
                if( oW.Grilleapp != null && oW.Grillepattern != null && oW.Grilleapp.DisplayName != "None" && oW.Grillepattern.DisplayName != "None" )
                {
                    foreach( clsPreferences pref in preferences )
                    {
                        if( pref.GroupNameMatches( oW.ParentWindowset.GroupName ) )
                        {
                            for( int i = 0; i < oW.Grillepattern.Questions.Count; i++ )
                            {
                                Question q = oW.Grillepattern.Questions[i];
                                if( pref.Name == q.DisplayName )
                                {
                                    q.PreferredAnswer = pref.AnswerName;
                                    q.PreferredAnswerValue = pref.AnswerValue;
                                    // If setting the answer fails, the layout is not reapplied for
                                    // that question.
                                    if( !oW.SetGrilleQuestionToAnswer( q, pref.AnswerName, false, true, AnsweredBy.Database ) )
                                    {
                                        break;
                                    }
                                    oW.Grillepattern.ApplyLayout();
                                    break;
                                }
                            }
                        }
                    }
                }
                // The steps are rebuilt and the grilles reapplied once more, so every preference
                // change above shows in the final grilles.
                if( oW.GrilleEngine != null )
                {
                    oW.GrilleEngine.SetupSteps();
                    oW.GrilleEngine.ApplyGrilles();
                }
            }
        }

        /// <summary>
        /// Applies preferences to the wrapping questions of a mull window group and counts each
        /// applied match in WrapPrefsUsed. A null or empty list does nothing.
        /// </summary>
        internal static void ApplyWrapPreferences( clsPreferencesList preferences, AMullWindowGroup oMWG, ref int WrapPrefsUsed )
        {
            #region - Wrapping Level  -
            
            if ( (preferences != null) && ( preferences.Count > 0) )
            {
                // Iterate over every question in each Question Group
                foreach( QuestionGroup qg in oMWG.WrappingDLL.QuestionGroups )
                {
                    foreach( Question q in qg.Questions )
                    {
                        // Iterate over all the preferences that were passed in
                        foreach( clsPreferences pref in preferences )
                        {
                            // If the question name being evaluated matches a preference in the preferences list
                            // then continue to apply the preference
                            if (pref.GroupNameMatches(oMWG.CommonDLL.GroupName) && (q.DisplayName.Trim().ToUpper() == pref.Name.Trim().ToUpper()))
                            {
                                // Sets the question as the preferred answer so when we validate/answer the question
                                // it will be able to find the preferred answer with ease
                                q.PreferredAnswer = pref.AnswerName;
                                q.PreferredAnswerValue = pref.AnswerValue;
                                Answer oPreferredAnswer;
                                string pPreferredAnswerName;
                                float pPreferredAnswerValue;
                                // There's a preferred answer to set the value to
                                if( !q.GetPreferredAnswer( out oPreferredAnswer, out pPreferredAnswerName, out pPreferredAnswerValue ) )
                                {
                                    // When no preferred answer resolves, the search over the
                                    // remaining preferences for this question stops, so a later
                                    // preference with the same name is not tried.
                                    break;
                                }
                                switch( q.QuestionType )
                                {
                                    // A numeric question is answered with a value
                                    case QuestionTypes.Numeric:
                                        // Unlike the window-group pass, a Number question is
                                        // answered here with the resolved answer name, and only a
                                        // Numeric question with the float value.
                                        oMWG.WrappingDLL.TrackQuestionChange( q, pPreferredAnswerValue, AnsweredBy.Database );
                                        WrapPrefsUsed++;
                                        break;
                                    case QuestionTypes.Number:
                                        oMWG.WrappingDLL.TrackQuestionChange( q, pPreferredAnswerName, AnsweredBy.Database );
                                        WrapPrefsUsed++;
                                        break;
                                    // A horizontal or vertical question is answered
                                    // with the preferred answer
                                    case QuestionTypes.HList:
                                    case QuestionTypes.VList:
                                        oMWG.WrappingDLL.TrackQuestionChange( q, oPreferredAnswer, AnsweredBy.Database );
                                        WrapPrefsUsed++;
                                        break;
                                }
                                // Only the first matching preference is used for each question.
                                break;
                            }
                        }
                    }
                }
            }

            #endregion
        }

        /// <summary>
        /// Inserts or updates one preference. Group and question names are compared with
        /// case-sensitive Equals, and only the first match is updated.
        /// </summary>
        internal static void UpdatePreference(clsPreferencesList preferences, int BrandID, string GroupBackendName, string GroupName, string HeaderName, string QuestionName, string AnswerName, string AnswerValue)
        {
            bool added = false;
            foreach (clsPreferences preference in preferences)
            {
                if (preference.GroupName.Equals(GroupName) && preference.Name.Equals(QuestionName))
                {
                    // An update changes only the answer name, the override name and the answer
                    // value. BrandID, header and backend group name keep their stored values.
                    preference.AnswerName = AnswerName;
                    preference.OverrideQuestionAnswerName = AnswerName;
                    preference.AnswerValue = AnswerValue;
                    added = true;
                    break;
                }
            }

            if (!added)
            {    //not previously entered so add to preferences list
                // When no entry matches, a new one is appended with every given field, so later
                // calls with the same group and name update it instead of adding a duplicate.
                clsPreferences pref = new clsPreferences();
                pref.AnswerName = AnswerName;
                pref.OverrideQuestionAnswerName = AnswerName;
                pref.AnswerValue = AnswerValue;
                pref.BackendGroupName = GroupBackendName;
                pref.HeaderName = HeaderName;
                pref.BrandID = BrandID;
                pref.GroupName = GroupName;
                pref.Name = QuestionName;

                preferences.Add(pref);
            }
        }

        /// <summary>
        /// The resource is searched in the assembly that defines the window set's runtime type, so
        /// subclasses in other assemblies supply their own data.
        /// </summary>
        internal static void LoadWindowsetPKGeneratedQA( AWindowset windowset, ParadigmPlusAppConfig appConfig)
        {
            Stream s = ExtractResource("Injected.bin", Assembly.GetAssembly(windowset.GetType()));

            if (s != null)
            {
                // this instance is only used to load QA
                WindowSetDataWrapper wdw = new WindowSetDataWrapper();

                try
                {
                    // The finally block releases the stream even when deserialization throws.
                    wdw.LoadBinarySerialization(s, null);
                }
                finally
                {
                    s.Dispose();
                }


                windowset.Dimensions = wdw.Dimensions;
                windowset.LayoutQuestions = wdw.Questions;
                windowset.SystemSettings = wdw.SystemSettings;
                // A resource without system settings still leaves a non-null list.
                if (windowset.SystemSettings == null)
                {
                    windowset.SystemSettings = new SystemSettingList();
                }
                // Default answers are set from the window set's own app config.
                SetDefaultAnswer(windowset.LayoutQuestions, windowset.ParadigmPlusAppConfig);
            }
            else
            {
                // With no resource, the window set starts with empty settings and builds its
                // objects from the database instead.
                windowset.SystemSettings = new SystemSettingList();
                windowset.InitDatabaseObjects();
            }
        }

        /// <summary>
        /// Same resource lookup as for window sets. Question groups fall back to an empty list, and
        /// default answers use the wrapping's typed config.
        /// </summary>
        internal static void LoadWrappingPKGeneratedQA( AVSAWrapping wrapping, ParadigmPlusAppConfig appConfig )
        {
            System.IO.Stream s = ExtractResource("Injected.bin", System.Reflection.Assembly.GetAssembly(wrapping.GetType()));

            if (s != null)
            {
                // this instance is only used to load QA
                WrappingDataWrapper wdw = new WrappingDataWrapper();

                // The stream is disposed only after a successful load.
                wdw.LoadBinarySerialization( s, null );
                s.Dispose();


                wrapping.QuestionGroups = wdw.Questions;
                if( wrapping.QuestionGroups == null )
                {
                    wrapping.QuestionGroups = new QuestionGroupList();
                }
                SetDefaultAnswer( wrapping.QuestionGroups, wrapping.ParadigmPlusAppConfigTyped );
            }
            else
            {
                wrapping.QuestionGroups = new QuestionGroupList();
                wrapping.InitDatabaseObjects();
            }
        }


        // loads the pk generated windowgroup q/a from the embedded resource
        internal static void LoadWindowGroupPKGeneratedQA( AWindowGroup windowGroup )
        {
            Stream s = ExtractResource("Injected.bin", Assembly.GetAssembly(windowGroup.GetType()));

            if (s != null)
            {
                // this instance is only used to load QA
                WindowGroupDataWrapper wdw = new WindowGroupDataWrapper();

                wdw.LoadBinarySerialization(s, null);
                s.Dispose();

                windowGroup.Dimensions = wdw.Dimensions;
            }
            else
            {
                windowGroup.InitDatabaseObjects();
            }
        }


        // loads the pk generated window q/a from the embedded resource
        internal static void LoadWindowPKGeneratedQA( AWindow window, ParadigmPlusAppConfig appConfig )
        {
            System.IO.Stream s = ExtractResource("Injected.bin", Assembly.GetAssembly(window.GetType()));

            if (s != null)
            {
                // this instance is only used to load QA
                WindowDataWrapper wdw = new WindowDataWrapper();

                try
                {
                    wdw.LoadBinarySerialization( s, null );
                }
                finally
                {
                    s.Dispose();
                }

                window.Dimensions = wdw.Dimensions;
                window.QuestionGroups = wdw.Questions;
                window.ObjectType = wdw.ObjectType;
                window.WrapID = wdw.WrapID;
                window.SystemSettings = wdw.SystemSettings;
                window.DetachedAnswers = wdw.DetachedAnswers;
                window.WrappingQAGroup = wdw.WrappingQAGroup;
                if( window.SystemSettings == null )
                {
                    window.SystemSettings = new SystemSettingList();
                }
                SetDefaultAnswer(window.QuestionGroups, window.ParadigmPlusAppConfig );
            }
            else
            {
                window.SystemSettings = new SystemSettingList();
                window.InitDatabaseObjects();
            }
        }

        /// <summary>
        /// Returns null when the assembly has no resource with exactly that name, and the callers
        /// treat null as no injected data.
        /// </summary>
        internal static System.IO.Stream ExtractResource(string filename, System.Reflection.Assembly assembly)
        {
            return assembly.GetManifestResourceStream(filename);
        }

        // Sets the default answer for each question loaded from the injected QA resource.
        internal static void SetDefaultAnswer( QuestionList questions, ParadigmPlusAppConfig appConfig )
        {
            bool applyUnansweredInsteadOfDefaultAnswer = false;
            if( appConfig != null )
            {
                applyUnansweredInsteadOfDefaultAnswer = appConfig.ApplyUnansweredInsteadOfDefaultAnswer;
            }
            foreach( Question q in questions )
            {
                q.SetDefaultAnswer( applyUnansweredInsteadOfDefaultAnswer );
            }
        }
        /// <summary>
        /// Applies the same rule to every question in every group.
        /// </summary>
        internal static void SetDefaultAnswer( QuestionGroupList groups, ParadigmPlusAppConfig appConfig )
        {
            foreach( QuestionGroup qg in groups )
            {
                SetDefaultAnswer( qg.Questions, appConfig );
            }
        }

        /// <summary>
        /// Returns null when the schema is older than the fit-width release, when no row matches
        /// the key, or when the stored value is DBNull. Only the first matching row is read.
        /// </summary>
        internal static string LoadConfiguratorSettingsValue(string Key, IDbConnection Connection, DBSchemaVersions SchemaVersion, bool RemoteMode, bool EnableTranslator, Translator Translator)
        {
            string result = null;
            if (SchemaVersion >= DBSchemaVersions.r42_2_FitWidthFillHeightWindowsetsSupport)
            {
            
                using (IDbCommand command = Connection.CreateCommand())
                {
                    string commandText = "SELECT ID,Value FROM ConfiguratorSettings ";
                    if (RemoteMode)
                    {
                        // The NOLOCK table hint is added only in remote mode.
                        commandText += "WITH (NOLOCK) ";
                    }
                    commandText += "WHERE Name = @Name";
                    command.CommandText = commandText;
                    IDbDataParameter nameParameter = command.CreateParameter();
                    nameParameter.ParameterName = "@Name";
                    // The key is sent as a parameter, and a null key becomes an empty name.
                    nameParameter.Value = Key ?? string.Empty;
                    command.Parameters.Add(nameParameter);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            object value = reader["Value"];
                            if (value != null && value != DBNull.Value)
                            {
                                result = value.ToString();
                                // Translation needs the translator enabled, schema r49 or later,
                                // and a key the translator marks as translatable. The row ID is
                                // used to locate the translated value.
                                if (EnableTranslator && SchemaVersion >= DBSchemaVersions.r49_LiteTranslationUpdates_v49 && Translator.IsTranslatableConfiguratorSetting(Key))
                                {
                                    result = Translate(result, TranslationTables.ConfiguratorSettings, reader["ID"].ToString(), "Value", EnableTranslator, Translator);
                                }
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns -1 for older schemas or an empty table. Every row is read and the last one wins,
        /// so rows 3 then 5 give 5.
        /// </summary>
        internal static int GetPublishVersion(DBSchemaVersions schemaVersion, IDbConnection connection)
        {
            int result = -1;
            if (schemaVersion >= DBSchemaVersions.r71_pluspublish_v04)
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = "SELECT PublishVersion FROM PublishInformation";
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result = reader.GetInt32(0);
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Wraps each string field into a field info and runs the cached lookup with an
        /// ambiguous-entry limit of 0. It then reports the first returned row. When nothing comes
        /// back, which includes the early unanswered case, all four ratings are -1, the extra
        /// fields and CPD are empty, and the method returns false.
        /// </summary>
        internal static bool GetNFRCRatingsValuesUsingCacheFirstImplementation(OnDemandConnection OnDemandConnection, Dictionary<NFRCFields, string> dFields, ZALDETIACacheGeneric<NFRCQuestionSet, Tuple<NFRCCacheResults, List<NFRCAnswerValues>>> NFRCCache, ref NFRCRatingsDynamicTableColumnMappings NFRCRatingsDynamicTableColumns, bool RemoteMode, out float UFactor, out float CR, out float SHGC, out float VT, out string extraFields, out string CPD, int pkVersion)
        {
            Dictionary<NFRCFields, NFRCFieldInfo> dHalfWebNFRCFieldInfo = new Dictionary<NFRCFields, NFRCFieldInfo>();
            bool ambiguous;
            List<NFRCAnswerValues> NFRCResults;
            extraFields = string.Empty;
            CPD = string.Empty;

            // Convert from Dictionary<NFRCFields, string> to Dictionary<NFRCFields, NFRCFieldInfo>
            foreach (KeyValuePair<NFRCFields, string> kvp in dFields)
            {
                NFRCFieldInfo fieldInfo = new NFRCFieldInfo();
                fieldInfo.Value = kvp.Value;
                dHalfWebNFRCFieldInfo[kvp.Key] = fieldInfo;
            }

            NFRCResults = GetNFRCRatingsValuesUsingCacheCurrentImplementation(OnDemandConnection, dHalfWebNFRCFieldInfo, NFRCCache, ref NFRCRatingsDynamicTableColumns, RemoteMode, 0, out ambiguous, pkVersion);
            bool RatingsRowFound = (NFRCResults != null && NFRCResults.Count > 0);
            if (RatingsRowFound)
            {
                UFactor = NFRCResults[0].UFactor;
                CR = NFRCResults[0].CR;
                SHGC = NFRCResults[0].SHGC;
                VT = NFRCResults[0].VT;
                extraFields = NFRCResults[0].extraFields;
                CPD = NFRCResults[0].CPD;
                return RatingsRowFound;
            }
            else
            {
                UFactor = -1;
                CR = -1;
                SHGC = -1;
                VT = -1;

                return RatingsRowFound;
            }
        }

        /// <summary>
        /// Returns the matching NFRC rows and sets Ambiguous from the cache entry or the database
        /// query. Results are cached under a question set built from the fields.
        /// </summary>
        internal static List<NFRCAnswerValues> GetNFRCRatingsValuesUsingCacheCurrentImplementation(OnDemandConnection OnDemandConnection, Dictionary<NFRCFields, NFRCFieldInfo> dFields, ZALDETIACacheGeneric<NFRCQuestionSet, Tuple<NFRCCacheResults, List<NFRCAnswerValues>>> NFRCCache, ref NFRCRatingsDynamicTableColumnMappings NFRCRatingsDynamicTableColumns, bool RemoteMode, int ReturnAmbiguousEntriesLimit, out bool Ambiguous, int pkVersion)
        {
            List<NFRCAnswerValues> results = null;

            foreach (KeyValuePair<NFRCFields, NFRCFieldInfo> kvp in dFields)
            {
                if (!kvp.Equals(default(KeyValuePair<NFRCFields, NFRCFieldInfo>))
                    && kvp.Value != null
                    && kvp.Value.Value != null)
                {
                    // Any field still holding the unanswered marker ends the lookup with null and
                    // Ambiguous true, and nothing is read from or written to the cache.
                    if (kvp.Value.Value.Equals("###Unanswered###"))
                    {
                        Ambiguous = true;
                        return results;
                    }
                }
            }
            NFRCQuestionSet lookupQuestions = new NFRCQuestionSet(dFields);
            Tuple<NFRCCacheResults, List<NFRCAnswerValues>> cachedResults = NFRCCache.GetData(lookupQuestions);
            if (cachedResults != null)
            {
                // On a cache hit, Ambiguous is true only for the single-ambiguous class. A cached
                // no-results entry returns its stored null or empty list with Ambiguous false.
                switch(cachedResults.Item1)
                {
                    case NFRCCacheResults.ComesBackSingleAmbiguousValue:
                        Ambiguous = true;
                        break;
                    case NFRCCacheResults.ComesBackSingleNonAmbiguousValue:
                    case NFRCCacheResults.ReturnsMultipleValues:
                    default:
                        Ambiguous = false;
                        break;
                }
                return cachedResults.Item2;
            }
            else
            {
                results = GetNFRCRatingsValuesFromDatabase(OnDemandConnection.Connection, dFields, ref NFRCRatingsDynamicTableColumns, RemoteMode, ReturnAmbiguousEntriesLimit, out Ambiguous, pkVersion);
                // Results are classified in order. Null or empty gives no-results. Ambiguous with
                // at least one row gives single-ambiguous. Otherwise, one row or a limit of 0 or
                // less gives single-non-ambiguous, and anything left is multiple values. Worked
                // example: a limit of 0 with two non-ambiguous rows is stored as
                // single-non-ambiguous. A limit of 5 with three non-ambiguous rows is stored as
                // multiple values.
                if (results == null || results.Count == 0)
                {
                    NFRCCache.AddData(new Tuple<NFRCCacheResults,List<NFRCAnswerValues>>(NFRCCacheResults.ReturnNoResults, results), lookupQuestions);
                }
                else if ((results != null && Ambiguous) && ((results.Count >= 1) || (ReturnAmbiguousEntriesLimit > 0)))
                {
                    NFRCCache.AddData(new Tuple<NFRCCacheResults, List<NFRCAnswerValues>>(NFRCCacheResults.ComesBackSingleAmbiguousValue, results), lookupQuestions);
                }
                else if ((results != null && !Ambiguous) && ((results.Count == 1) || (ReturnAmbiguousEntriesLimit <= 0)))
                {
                    NFRCCache.AddData(new Tuple<NFRCCacheResults, List<NFRCAnswerValues>>(NFRCCacheResults.ComesBackSingleNonAmbiguousValue, results), lookupQuestions);
                }
                else
                {
                    NFRCCache.AddData(new Tuple<NFRCCacheResults, List<NFRCAnswerValues>>(NFRCCacheResults.ReturnsMultipleValues, results), lookupQuestions);
                }
            }
            return results;
        }
        #endregion
        #endregion
    }
}
