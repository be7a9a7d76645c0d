/*
 * Applies saved preferences to configuration objects, loads embedded question and answer data,
 * reads single values from the database, and looks up NFRC ratings through a cache. The
 * Object-typed ApplyPreferencesHelper picks a target by runtime type. The window-group overload
 * matches "WindowSet Dimension" preferences to the group's dimensions and then to each windowset's
 * dimensions, and hands each window on to the same helper name, so one ref counter adds up every
 * preference applied. The Load*PKGeneratedQA methods read "Injected.bin" from the object's own
 * assembly and fall back to InitDatabaseObjects when it is absent. For NFRC ratings, the
 * cache-first wrapper turns plain strings into field infos and calls the current implementation,
 * which tries the cache, then the database, and caches the outcome.
 */
#region Using directives

using TormeVex;
using TormeVex.Preferences;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.IO;
using System.Reflection;
using CommonLibrary = TormeVex;

#endregion

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Applies dimension preferences in two passes, first to the group's own dimensions and
        /// then to each windowset's dimensions, and then to every window in each windowset.
        /// iGreaterThanValue, iLessThanValue and setPreferenceForStacking are not read here; they
        /// are only passed on to the per-window calls.
        /// </summary>
        private static void ApplyPreferencesHelper(CommonLibrary.Preferences.clsPreferencesList preferences, AWindowGroup windowGroup, ref Int32 WindowPrefsUsed, Int32 iGreaterThanValue, Int32 iLessThanValue, Boolean setPreferenceForStacking)
        {
            // Only preferences under the header "WindowSet Dimension" are used. When this list is
            // null or empty, both guards below fail, so no dimension is changed and the per-window
            // calls at the end are skipped as well.
            CommonLibrary.Preferences.clsPreferencesList dimensions = preferences.GetByHeaderName("WindowSet Dimension");
            Answer dimensionAnswer;
            String dimensionAnswerValue = null;
            Single dimensionSingleValue = 0;
            if (dimensions != null && dimensions.Count > 0)
            {
                foreach (Dimension wsDim in windowGroup.Dimensions)
                {
                    foreach (CommonLibrary.Preferences.clsPreferences pref in dimensions)
                    {
                        // Hidden dimensions are skipped. Names are compared after Trim and
                        // ToUpper, so " Color " matches "COLOR". There is no break, so if several
                        // preferences match one dimension, each is applied in list order and each
                        // adds one to the counter.
                        if (wsDim.Visible && wsDim.DisplayName.Trim().ToUpper() == pref.Name.Trim().ToUpper())
                        {
                            wsDim.PreferredAnswer = pref.AnswerName;
                            wsDim.PreferredAnswerValue = pref.AnswerValue;
                            // If GetPreferredAnswer returns false, nothing is tracked, nothing is
                            // counted and AnsweredBy is left unchanged.
                            if (wsDim.GetPreferredAnswer(out dimensionAnswer, out dimensionAnswerValue, out dimensionSingleValue))
                            {
                                // List questions are tracked with the numeric single value, and
                                // text or yes/no questions with the Answer object. Any other
                                // question type falls through without tracking or counting, but
                                // AnsweredBy is still set below.
                                switch (wsDim.QuestionType)
                                {
                                    case QuestionTypes.SingleList:
                                    case QuestionTypes.MultiList:
                                        windowGroup.TrackDimensionChange(wsDim, dimensionSingleValue, AnsweredBy.Preferences);
                                        WindowPrefsUsed++;
                                        break;
                                    case QuestionTypes.TextBox:
                                    case QuestionTypes.YesNo:
                                        windowGroup.TrackDimensionChange(wsDim, dimensionAnswer, AnsweredBy.Preferences);
                                        WindowPrefsUsed++;
                                        break;
                                }
                                wsDim.AnsweredBy = AnsweredBy.Preferences;
                            }
                        }
                    }
                }
            }

            Answer qAnswer;
            String qAnswerValue = null;
            Single singleValue = 0;
            if (dimensions != null && dimensions.Count > 0)
            {
                // Same matching as above, but applied to each windowset's own dimensions and
                // tracked through that windowset rather than the group.
                foreach (AWindowset ws in windowGroup.WindowSets)
                {
                    foreach (Dimension wsDim in ws.Dimensions)
                    {
                        foreach (CommonLibrary.Preferences.clsPreferences pref in dimensions)
                        {
                            if (wsDim.Visible && wsDim.DisplayName.Trim().ToUpper() == pref.Name.Trim().ToUpper())
                            {
                                wsDim.PreferredAnswer = pref.AnswerName;
                                wsDim.PreferredAnswerValue = pref.AnswerValue;
                                if (wsDim.GetPreferredAnswer(out qAnswer, out qAnswerValue, out singleValue))
                                {
                                    switch (wsDim.QuestionType)
                                    {
                                        case QuestionTypes.SingleList:
                                        case QuestionTypes.MultiList:
                                            ws.TrackDimensionChange(wsDim, singleValue, AnsweredBy.Preferences);
                                            WindowPrefsUsed++;
                                            break;
                                        case QuestionTypes.TextBox:
                                        case QuestionTypes.YesNo:
                                            ws.TrackDimensionChange(wsDim, qAnswer, AnsweredBy.Preferences);
                                            WindowPrefsUsed++;
                                            break;
                                    }
                                    wsDim.AnsweredBy = AnsweredBy.Preferences;
                                }
                            }
                        }
                    }

                    foreach (AWindow window in ws.Windows)
                    {
                        // Each window is drawn before its own preferences are applied, and it
                        // shares the WindowPrefsUsed counter with the group.
                        window.DrawMe();
                        ApplyPreferencesHelper(preferences, window, ref WindowPrefsUsed, iGreaterThanValue, iLessThanValue, setPreferenceForStacking);
                    }
                }
            }
        }

        internal static void ApplyPreferencesHelper(CommonLibrary.Preferences.clsPreferencesList preferences,
                                                    Object windowOrWindowGroup,
                                                    ref Int32 WindowPrefsUsed,
                                                    Int32 iGreaterThanValue,
                                                    Int32 iLessThanValue,
                                                    Boolean setPreferenceForStacking)
        {
            // Dispatches on runtime type. A null argument, or an object that is neither AWindow
            // nor AWindowGroup, does nothing and leaves the counter unchanged.
            AWindow window = windowOrWindowGroup as AWindow;
            if (window != null)
            {
                // The call is made with the cast value, so it binds by that static type and not
                // back to this Object overload.
                ApplyPreferencesHelper(preferences,
                                       window,
                                       ref WindowPrefsUsed,
                                       iGreaterThanValue,
                                       iLessThanValue,
                                       setPreferenceForStacking);
            }
            else
            {
                AWindowGroup windowGroup = windowOrWindowGroup as AWindowGroup;
                if (windowGroup != null)
                {
                    ApplyPreferencesHelper(preferences,
                                           windowGroup,
                                           ref WindowPrefsUsed,
                                           iGreaterThanValue,
                                           iLessThanValue,
                                           setPreferenceForStacking);
                }
            }
        }

        /// <summary>
        /// Applies grille preferences in this order: grille type, grille app questions, grille
        /// pattern, grille pattern questions, and finally a rebuild of the grille engine. Each
        /// stage reads the Grilleapp or Grillepattern that the earlier stages left on the window.
        /// </summary>
        internal static void ApplyGrillePreferences(
            CommonLibrary.Preferences.clsPreferencesList preferences,
            AWindow oW,
            ref Int32 GrillePrefsUsed,
            Boolean IsRemote,
            ManufacturerMeasurementTypes UserType)
        {
            // Group matching below reads oW.ParentWindowset.GroupName, so a window with no parent
            // windowset gets no grille preferences at all.
            if (preferences != null && oW.ParentWindowset != null)
            {
                // When not remote and no grille app is set yet, the engine builds and applies its
                // steps before any preference is matched.
                if (!IsRemote && oW.Grilleapp == null)
                {
                    oW.GrilleEngine.SetupSteps();
                    oW.GrilleEngine.ApplyGrilles();
                }
                foreach (CommonLibrary.Preferences.clsPreferences pref in preferences)
                {
                    // When CheckForTranslation is on, the name is matched against its untranslated
                    // form; otherwise exact string equality is used. In both cases the
                    // preference's group must match the parent windowset's group.
                    if ((CommonLibrary.Preferences.QuotingPreferences.CheckForTranslation ? pref.NameMatchesUntranslated("Grille Type")
                                                                                          : pref.Name == "Grille Type")
                        && pref.GroupNameMatches(oW.ParentWindowset.GroupName))
                    {
                        foreach (AGrilleApp grilleApp in oW.AllGrilleApps)
                        {
                            // A grille app matches on either AnswerName or AnswerValue, compared
                            // trimmed and upper-cased. There is no break, so every matching app is
                            // applied in turn and each adds one to GrillePrefsUsed.
                            if (grilleApp.DisplayName.Trim().ToUpper() == pref.AnswerName.Trim().ToUpper() ||
                                grilleApp.DisplayName.Trim().ToUpper() == pref.AnswerValue.Trim().ToUpper())
                            {
                                oW.GrilleEngine.ApplyGrilleAppToWindow(oW, grilleApp);
                                GrillePrefsUsed++;
                            }
                        }
                    }
                }
                // Grille app questions are only answered when an app is set and its display name
                // is not "None".
                if (oW.Grilleapp != null && oW.Grilleapp.DisplayName != "None")
                {
                    foreach (CommonLibrary.Preferences.clsPreferences pref in preferences)
                    {
                        if (pref.GroupNameMatches(oW.ParentWindowset.GroupName))
                        {
                            for (Int32 i = 0; i < oW.Grilleapp.Questions.Count; i++)
                            {
                                Question q = oW.Grilleapp.Questions[i];
                                // Here question names are compared exactly and case-sensitively,
                                // unlike the trimmed, upper-cased app match above. The break stops
                                // at the first matching question for each preference.
                                if (pref.Name == q.DisplayName)
                                {
                                    q.PreferredAnswer = pref.AnswerName;
                                    q.PreferredAnswerValue = pref.AnswerValue;
                                    oW.SetGrilleQuestionToAnswer(q, pref.AnswerName, true, true, AnsweredBy.Preferences);
                                    break;
                                }
                            }
                        }
                    }
                }

                #region GrillePattern

                // Only the first "Grille Pattern" preference for this group counts: the outer
                // break ends the loop after it, whether or not a pattern matched. Pattern names
                // must equal AnswerName or AnswerValue exactly.
                if (oW.Grilleapp != null && oW.Grilleapp.DisplayName != "None")
                {
                    foreach (CommonLibrary.Preferences.clsPreferences pref in preferences)
                    {
                        if ((CommonLibrary.Preferences.QuotingPreferences.CheckForTranslation ? pref.NameMatchesUntranslated("Grille Pattern")
                                                                                              : pref.Name == "Grille Pattern")
                            && pref.GroupNameMatches(oW.ParentWindowset.GroupName))
                        {
                            foreach (AGrillePattern p in oW.AllGrillePatterns)
                            {
                                if (p.DisplayName == pref.AnswerName || p.DisplayName == pref.AnswerValue)
                                {
                                    oW.GrilleEngine.ApplyGrillePatternToWindow(oW, p);
                                    oW.GrillePatternAnsweredBy = AnsweredBy.Preferences;
                                    break;
                                }
                            }
                            break;
                        }
                    }
                }

                #endregion GrillePattern

                // Pattern questions need both an app and a pattern, and neither may be named
                // "None".
                if (oW.Grilleapp != null && oW.Grillepattern != null && oW.Grilleapp.DisplayName != "None" && oW.Grillepattern.DisplayName != "None")
                {
                    foreach (CommonLibrary.Preferences.clsPreferences pref in preferences)
                    {
                        if (pref.GroupNameMatches(oW.ParentWindowset.GroupName))
                        {
                            for (Int32 i = 0; i < oW.Grillepattern.Questions.Count; i++)
                            {
                                Question q = oW.Grillepattern.Questions[i];
                                if (pref.Name == q.DisplayName)
                                {
                                    q.PreferredAnswer = pref.AnswerName;
                                    q.PreferredAnswerValue = pref.AnswerValue;
                                    // ApplyLayout runs only when SetGrilleQuestionToAnswer returns
                                    // true; on false the inner loop ends without a layout pass. In
                                    // both cases the loop moves on to the next preference.
                                    if (!oW.SetGrilleQuestionToAnswer(q, pref.AnswerName, false, true, AnsweredBy.Preferences))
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

                // Rebuilds and reapplies the grille steps after all the changes above, so the
                // grilles reflect the chosen app, pattern and answers.
                if (oW.GrilleEngine != null)
                {
                    oW.GrilleEngine.SetupSteps();
                    oW.GrilleEngine.ApplyGrilles();
                }
            }
        }

        /// <summary>
        /// Sets wrapping questions from preferences whose group matches the common DLL's group and
        /// whose name matches the question's display name, trimmed and upper-cased. Unlike the
        /// dimension helper, there is no visibility check, and MultiList is tracked with the string
        /// value rather than the single value. A null or empty preference list changes nothing.
        /// </summary>
        internal static void ApplyWrapPreferences(CommonLibrary.Preferences.clsPreferencesList preferences, AMullWindowGroup oMWG, ref Int32 WrapPrefsUsed)
        {
            Answer qAnswer;
            String qAnswerValue;
            Single qAnswerSingleValue;
            if (preferences != null && preferences.Count > 0)
            {
                foreach (QuestionGroup qGroup in oMWG.WrappingDLL.QuestionGroups)
                {
                    foreach (Question q in qGroup.Questions)
                    {
                        foreach (CommonLibrary.Preferences.clsPreferences pref in preferences)
                        {
                            if (pref.GroupNameMatches(oMWG.CommonDLL.GroupName) && q.DisplayName.Trim().ToUpper() == pref.Name.Trim().ToUpper())
                            {
                                q.PreferredAnswer = pref.AnswerName;
                                q.PreferredAnswerValue = pref.AnswerValue;
                                // A question is tracked and counted only when GetPreferredAnswer
                                // returns true and its type is one of the four handled cases.
                                if (q.GetPreferredAnswer(out qAnswer, out qAnswerValue, out qAnswerSingleValue))
                                {
                                    switch (q.QuestionType)
                                    {
                                        case QuestionTypes.SingleList:
                                            oMWG.WrappingDLL.TrackQuestionChange(q, qAnswerSingleValue, AnsweredBy.Preferences);
                                            WrapPrefsUsed++;
                                            break;
                                        case QuestionTypes.MultiList:
                                            oMWG.WrappingDLL.TrackQuestionChange(q, qAnswerValue, AnsweredBy.Preferences);
                                            WrapPrefsUsed++;
                                            break;
                                        case QuestionTypes.TextBox:
                                        case QuestionTypes.YesNo:
                                            oMWG.WrappingDLL.TrackQuestionChange(q, qAnswer, AnsweredBy.Preferences);
                                            WrapPrefsUsed++;
                                            break;
                                    }

                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Upsert keyed on GroupName and QuestionName, using exact, case-sensitive Equals. Only the
        /// first match is updated. An updated entry keeps its own BrandID, HeaderName and
        /// BackendGroupName; those three are set only on a newly added entry.
        /// </summary>
        internal static void UpdatePreference(CommonLibrary.Preferences.clsPreferencesList preferences, Int32 BrandID, String GroupBackendName, String GroupName, String HeaderName,
                                              String QuestionName, String AnswerName, String AnswerValue)
        {
            Boolean blnAnswerUpdated = false;
            foreach (CommonLibrary.Preferences.clsPreferences pref in preferences)
            {
                if (pref.GroupName.Equals(GroupName) && pref.Name.Equals(QuestionName))
                {
                    //We found the question, update its answer
                    pref.AnswerName = AnswerName;
                    // OverrideQuestionAnswerName is kept equal to AnswerName on both update and
                    // insert.
                    pref.OverrideQuestionAnswerName = AnswerName;
                    pref.AnswerValue = AnswerValue;
                    blnAnswerUpdated = true;
                    break;
                }
            }

            if (!blnAnswerUpdated)
            {
                // No entry matched, so a new preference carrying every given field is appended to
                // the end of the list.
                CommonLibrary.Preferences.clsPreferences pref = new CommonLibrary.Preferences.clsPreferences();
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

        #region DataAccess methods

        /// <summary>
        /// Loads the windowset's dimensions, layout questions and system settings from the
        /// "Injected.bin" resource in the assembly that defines the windowset's runtime type. When
        /// that resource is absent, it uses InitDatabaseObjects instead. The appConfig argument is
        /// not read; defaults use the windowset's own ParadigmPlusAppConfig.
        /// </summary>
        internal static void LoadWindowsetPKGeneratedQA(AWindowset windowset, ParadigmPlusAppConfig appConfig)
        {
            Stream stream = ExtractResource("Injected.bin", Assembly.GetAssembly(windowset.GetType()));
            if (stream != null)
            {
                var windowsetWrapper = new WindowSetDataWrapper();
                windowsetWrapper.LoadBinarySerialization(stream);
                // The stream is disposed as soon as the wrapper has read it; after that only the
                // wrapper's properties are used.
                stream.Dispose();
                windowset.Dimensions = windowsetWrapper.Dimensions;
                windowset.LayoutQuestions = windowsetWrapper.Questions;
                windowset.SystemSettings = windowsetWrapper.SystemSettings;
                // Makes sure SystemSettings is never left null after a resource load, so later
                // code can iterate it.
                if (windowset.SystemSettings == null)
                {
                    windowset.SystemSettings = new SystemSettingList();
                }
                SetDefaultAnswer(windowset.LayoutQuestions, windowset.ParadigmPlusAppConfig);
            }
            else
            {
                // An empty settings list is set before InitDatabaseObjects runs, so the fallback
                // path also starts with a non-null list.
                windowset.SystemSettings = new SystemSettingList();
                windowset.InitDatabaseObjects();
            }
        }

        /// <summary>
        /// Same pattern as the windowset loader, but only QuestionGroups is copied. A null result
        /// is replaced with an empty list before defaults are set from ParadigmPlusAppConfigTyped.
        /// </summary>
        internal static void LoadWrappingPKGeneratedQA(AVSAWrapping wrapping, ParadigmPlusAppConfig appConfig)
        {
            Stream stream = ExtractResource("Injected.bin", Assembly.GetAssembly(wrapping.GetType()));
            if (stream != null)
            {
                var windowsetWrapper = new WrappingDataWrapper();
                windowsetWrapper.LoadBinarySerialization(stream);
                stream.Dispose();
                wrapping.QuestionGroups = windowsetWrapper.Questions;
                if (wrapping.QuestionGroups == null)
                {
                    wrapping.QuestionGroups = new QuestionGroupList();
                }
                SetDefaultAnswer(wrapping.QuestionGroups, wrapping.ParadigmPlusAppConfigTyped);
            }
            else
            {
                wrapping.QuestionGroups = new QuestionGroupList();
                wrapping.InitDatabaseObjects();
            }
        }

        /// <summary>
        /// Copies only the dimensions from the resource and sets no default answers, unlike the
        /// other loaders.
        /// </summary>
        internal static void LoadWindowGroupPKGeneratedQA(AWindowGroup windowGroup)
        {
            Stream stream = ExtractResource("Injected.bin", Assembly.GetAssembly(windowGroup.GetType()));
            if (stream != null)
            {
                var windowsetWrapper = new WindowGroupDataWrapper();
                windowsetWrapper.LoadBinarySerialization(stream);
                stream.Dispose();
                windowGroup.Dimensions = windowsetWrapper.Dimensions;
            }
            else
            {
                windowGroup.InitDatabaseObjects();
            }
        }
        /// <summary>
        /// Copies dimensions, question groups, object type, wrap ID, system settings, detached
        /// answers and the wrapping question group from the resource, then sets default answers for
        /// every question group.
        /// </summary>
        internal static void LoadWindowPKGeneratedQA(AWindow window, ParadigmPlusAppConfig appConfig)
        {
            Stream stream = ExtractResource("Injected.bin", Assembly.GetAssembly(window.GetType()));
            if (stream != null)
            {
                var windowsetWrapper = new WindowDataWrapper();
                windowsetWrapper.LoadBinarySerialization(stream);
                stream.Dispose();
                window.Dimensions = windowsetWrapper.Dimensions;
                window.QuestionGroups = windowsetWrapper.Questions;
                window.ObjectType = windowsetWrapper.ObjectType;
                window.WrapID = windowsetWrapper.WrapID;
                window.SystemSettings = windowsetWrapper.SystemSettings;
                window.DetachedAnswers = windowsetWrapper.DetachedAnswers;
                window.WrappingQAGroup = windowsetWrapper.WrappingQAGroup;
                if (window.SystemSettings == null)
                {
                    window.SystemSettings = new SystemSettingList();
                }
                SetDefaultAnswer(window.QuestionGroups, window.ParadigmPlusAppConfig);
            }
            else
            {
                window.SystemSettings = new SystemSettingList();
                window.InitDatabaseObjects();
            }
        }

        /// <summary>
        /// GetManifestResourceStream returns null when the assembly has no resource with exactly
        /// this manifest name. The loaders rely on that null to choose their fallback.
        /// </summary>
        internal static Stream ExtractResource(String filename, Assembly assembly)
        {
            return assembly.GetManifestResourceStream(filename);
        }

        /// <summary>
        /// With a null config the flag stays false. Every question then gets SetDefaultAnswer with
        /// the same flag.
        /// </summary>
        internal static void SetDefaultAnswer(QuestionList questions, ParadigmPlusAppConfig appConfig)
        {
            Boolean applyUnansweredAnswer = false;
            if (appConfig != null)
            {
                applyUnansweredAnswer = appConfig.ApplyUnansweredInsteadOfDefaultAnswer;
            }
            foreach (Question q in questions)
            {
                q.SetDefaultAnswer(applyUnansweredAnswer);
            }
        }

        /// <summary>
        /// Applies the same flag to the questions of each group in turn.
        /// </summary>
        internal static void SetDefaultAnswer(QuestionGroupList groups, ParadigmPlusAppConfig appConfig)
        {
            foreach (QuestionGroup g in groups)
            {
                SetDefaultAnswer(g.Questions, appConfig);
            }
        }

        internal static String LoadConfiguratorSettingsValue(String Key, IDbConnection Connection, DBSchemaVersions SchemaVersion, Boolean RemoteMode, Boolean EnableTranslator, Translator Translator)
        {
            String val = null;
            if (SchemaVersion >= DBSchemaVersions.DBVersion_41_010)
            {
                using (IDbCommand Command = Connection.CreateCommand())
                {
                    String query = "SELECT ID,Value FROM ConfiguratorSettings ";
                    if (RemoteMode)
                    {
                        query += "WITH (NOLOCK) ";
                    }
                    query += "WHERE Name = @Name";
                    Command.CommandText = query;
                    IDbDataParameter nameParameter = Command.CreateParameter();
                    nameParameter.ParameterName = "@Name";
                    // The key is sent as a parameter, and a null key becomes an empty string.
                    nameParameter.Value = Key ?? String.Empty;
                    Command.Parameters.Add(nameParameter);
                    using (IDataReader reader = Command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            Object o = reader["Value"];
                            if (o != null && o != DBNull.Value)
                            {
                                val = o.ToString();
                                // Translation needs all three: the translator enabled, schema
                                // 48_060 or later, and a key the translator lists as translatable.
                                // Because of short-circuit evaluation, Translator is only touched
                                // when EnableTranslator is true. The row's ID picks the translated
                                // Value.
                                if (EnableTranslator && SchemaVersion >= DBSchemaVersions.DBVersion_48_060 && Translator.IsTranslatableConfiguratorSetting(Key))
                                {
                                    val = Translate(val, TranslationTables.ConfiguratorSettings, reader["ID"].ToString(), "Value", EnableTranslator, Translator);
                                }
                            }
                        }
                    }
                }
            }
            return val;
        }

        /// <summary>
        /// Returns -1 for schemas older than 70_000 or when the table has no rows. Every row is
        /// read and each one overwrites val, so the last row's value is returned.
        /// </summary>
        internal static Int32 GetPublishVersion(DBSchemaVersions schemaVersion, IDbConnection connection)
        {
            Int32 val = -1;
            if (schemaVersion >= DBSchemaVersions.DBVersion_70_000)
            {
                using (IDbCommand Command = connection.CreateCommand())
                {
                    Command.CommandText = "SELECT PublishVersion FROM PublishInformation";
                    using (IDataReader reader = Command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            val = reader.GetInt32(0);
                        }
                    }
                }
            }

            return val;
        }

        /// <summary>
        /// Wraps each string field in an NFRCFieldInfo and calls the current implementation with an
        /// ambiguity limit of 0, throwing the ambiguity flag away. It returns true when at least
        /// one row comes back and fills the outputs from the first row; for example, with two rows,
        /// the second is ignored. With no rows it returns false, the four numbers are -1 and both
        /// strings are empty.
        /// </summary>
        internal static Boolean GetNFRCRatingsValuesUsingCacheFirstImplementation(OnDemandConnection OnDemandConnection,
                                                                                  Dictionary<NFRCFields, String> dFields,
                                                                                  ZALDETIACacheGeneric<NFRCQuestionSet, Tuple<NFRCCacheResults, List<NFRCAnswerValues>>> NFRCCache,
                                                                                  ref NFRCRatingsDynamicTableColumnMappings NFRCRatingsDynamicTableColumns,
                                                                                  Boolean RemoteMode,
                                                                                  out Single UFactor,
                                                                                  out Single CR,
                                                                                  out Single SHGC,
                                                                                  out Single VT,
                                                                                  out String extraFields,
                                                                                  out String CPD,
                                                                                  int pkVersion)
        {
            var NFRCFieldsInfo = new Dictionary<NFRCFields,NFRCFieldInfo>();
            foreach (var key in dFields.Keys)
            {
                var nFieldInfo = new NFRCFieldInfo();
                nFieldInfo.Value = dFields[key];
                NFRCFieldsInfo[key] = nFieldInfo;
            }
            Boolean dummyAmbiguous;
            var correlatedRows = GetNFRCRatingsValuesUsingCacheCurrentImplementation(OnDemandConnection,
                                                                                     NFRCFieldsInfo,
                                                                                     NFRCCache,
                                                                                     ref NFRCRatingsDynamicTableColumns,
                                                                                     RemoteMode,
                                                                                     0,
                                                                                     out dummyAmbiguous,
                                                                                     pkVersion);
            Boolean retVal = correlatedRows != null && correlatedRows.Count > 0;
            if (retVal)
            {
                UFactor = correlatedRows[0].UFactor;
                CR = correlatedRows[0].CR;
                SHGC = correlatedRows[0].SHGC;
                VT = correlatedRows[0].VT;
                extraFields = correlatedRows[0].extraFields;
                CPD = correlatedRows[0].CPD;
                return retVal;
            }
            else
            {
                UFactor = -1;
                CR = -1;
                SHGC = -1;
                VT = -1;
                extraFields = String.Empty;
                CPD = String.Empty;
                return retVal;
            }
        }

        /// <summary>
        /// If any field still holds "###Unanswered###", Ambiguous is set and null is returned
        /// without touching the cache or the database.
        /// </summary>
        internal static List<NFRCAnswerValues> GetNFRCRatingsValuesUsingCacheCurrentImplementation(OnDemandConnection OnDemandConnection,
                                                                                                   Dictionary<NFRCFields,NFRCFieldInfo> dFields,
                                                                                                   ZALDETIACacheGeneric<NFRCQuestionSet, Tuple<NFRCCacheResults, List<NFRCAnswerValues>>> NFRCCache,
                                                                                                   ref NFRCRatingsDynamicTableColumnMappings NFRCRatingsDynamicTableColumns,
                                                                                                   Boolean RemoteMode, int ReturnAmbiguousEntriesLimit , out Boolean Ambiguous, int pkVersion)
        {
            List<NFRCAnswerValues> correlatedRows = null;
            foreach (var field in dFields)
            {
                if (!field.Equals(default(KeyValuePair<NFRCFields, NFRCFieldInfo>))  && field.Value != null && field.Value.Value != null && field.Value.Value.Equals("###Unanswered###"))
                {
                    Ambiguous = true;
                    return correlatedRows;
                }
            }
            // The cache key is built from the full input dictionary, so a request whose fields or
            // values differ gets its own cache entry.
            NFRCQuestionSet dictionaryOfInputFields = new NFRCQuestionSet(dFields);
            Tuple<NFRCCacheResults, List<NFRCAnswerValues>> cachedRows = NFRCCache.GetData(dictionaryOfInputFields);
            if (cachedRows != null)
            {
                // On a cache hit, Ambiguous comes only from the stored result kind: Ambiguous
                // gives true and every other kind, NotSupported included, gives false. The stored
                // list is returned, and it may be null or empty for NotFound.
                switch (cachedRows.Item1)
                {
                    case NFRCCacheResults.Ambiguous:
                        Ambiguous = true;
                        break;
                    case NFRCCacheResults.NotFound:
                    case NFRCCacheResults.Correlated:
                    default:
                        Ambiguous = false;
                        break;
                }
                return cachedRows.Item2;
            }
            else
            {
                // On a cache miss the database is queried, and the result kind is chosen from the
                // returned rows and the Ambiguous flag the query sets.
                correlatedRows = GetNFRCRatingsValuesFromDatabase(OnDemandConnection.Connection, dFields, ref NFRCRatingsDynamicTableColumns, RemoteMode,ReturnAmbiguousEntriesLimit,out Ambiguous, pkVersion);
                if (correlatedRows == null || correlatedRows.Count == 0)
                {
                    // A null or empty result is cached as NotFound.
                    NFRCCache.AddData(new Tuple<NFRCCacheResults, List<NFRCAnswerValues>>(NFRCCacheResults.NotFound, correlatedRows), dictionaryOfInputFields);
                }
                else if (correlatedRows != null && Ambiguous && (correlatedRows.Count >= 1 || ReturnAmbiguousEntriesLimit > 0) )
                {
                    // Past the first branch the list has at least one row, so any ambiguous result
                    // is cached as Ambiguous.
                    NFRCCache.AddData(new Tuple<NFRCCacheResults, List<NFRCAnswerValues>>(NFRCCacheResults.Ambiguous, correlatedRows), dictionaryOfInputFields);
                }
                else if (correlatedRows != null && !Ambiguous && (correlatedRows.Count == 1 || ReturnAmbiguousEntriesLimit <= 0))
                {
                    // A non-ambiguous result is Correlated when it has exactly one row, or when
                    // the limit is 0 or less. For example, the wrapper's limit of 0 with three
                    // rows gives Correlated.
                    NFRCCache.AddData(new Tuple<NFRCCacheResults, List<NFRCAnswerValues>>(NFRCCacheResults.Correlated, correlatedRows), dictionaryOfInputFields);
                }
                else
                {
                    // This is reached only for a non-ambiguous result with more than one row and a
                    // positive limit; for example, three rows with a limit of 5 are cached as
                    // NotSupported.
                    NFRCCache.AddData(new Tuple<NFRCCacheResults, List<NFRCAnswerValues>>(NFRCCacheResults.NotSupported, correlatedRows), dictionaryOfInputFields);
                }
            }
            // On a miss the database rows are returned whatever kind was cached.
            return correlatedRows;
        }

        #endregion DataAccess methods
    }
}
