/*
 * Carries a window's answers over to a new series after a global change, fills gaps from user
 * preferences and records each outcome as XML. ApplyGCSeriesPreferences walks one window and then
 * its sub units recursively. It compares each dimension, grille question and ordinary question
 * with its counterpart on the old window, paired by backend name, and pairs sub units by position.
 * The Synced...Differ helpers decide whether an answered value failed to carry over, and the
 * ApplyPreferenceTo... methods find a preference for the new series, apply it and report through
 * UpdateGlobalChangesResult. The walk and the preference methods share one XmlWriter plus the ref
 * stop type and result text, which each report may update.
 */
namespace WeltaRia
{
    using TormeVex;
    using TormeVex.ABTesting;
    using TormeVex.Preferences;
    using ZALDETIA.DataAccess;
    using ZALDETIA.WindowClassLibrary;
    using ZALDETIA.WindowClassLibrary.AEventArgs;
    using ZALDETIA.WindowClassLibrary.ZALDETIAClassFactory;
    using System;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Security.Principal;
    using System.Xml;

    /// <summary>
    /// Needs to be public, so it can be loaded in 'ConfigurationApplication' dynamically
    /// </summary>
    public partial class WindowAndDoorConfigurator : MarshalByRefObject, IABTestConsumer, IABTestConsumerInAppDomain, IConfigurator, IWindowAndDoorConfigurator,
                                       IConfiguratorNoDomain
    {

        /// <summary>
        /// Brings one new window in line with its old counterpart, then recurses into sub units.
        /// oOldWindow may be null, and then only unanswered questions receive preferences, because
        /// the diff helpers return false for a null old question. bReturnDetail turns on XML
        /// reporting, and bFewerWindows suppresses the dimension report. Each report overwrites
        /// eStopTypeForReturn rather than combining with it, so the caller sees the value from the
        /// last reported item. In this file sResult is only ever set to "Incomplete", so it stays
        /// that way once any item is left unanswered.
        /// </summary>
        private void ApplyGCSeriesPreferences(AWindow oNewWindow, AWindow oOldWindow, TormeVex.Preferences.clsPreferencesList alPreferences,
        string sNewSeries, System.Xml.XmlWriter oXmlTextWriter, bool bReturnDetail, ref string sResult, ref StopTypeEnum eStopTypeForReturn, bool bFewerWindows)
        {
            // Dimensions are only reported here, never changed. A visible unanswered dimension
            // stops the flow and marks the result incomplete, and a visible answered one whose
            // value did not carry over is flagged as defaulted. The report needs an old window and
            // is skipped entirely when bFewerWindows is set.
            if (bReturnDetail)
            {
                foreach (Dimension oNewOverallDimension in oNewWindow.Dimensions)
                {
                    if (!bFewerWindows)
                    {
                        if (oOldWindow != null)
                        {
                            // Paired by BackendName; whatever this yields for a name the old
                            // window lacks goes to SyncedDimensionAnswersDiffer, which returns
                            // false for null.
                            Dimension oOldOverallDimension = oOldWindow.Dimensions[oNewOverallDimension.BackendName];

                            if (oNewOverallDimension.Visible)
                            {
                                if (oNewOverallDimension.IsNotAnswered())
                                {
                                    eStopTypeForReturn = StopTypeEnum.StopHere;
                                    UpdateGlobalChangesResult(oXmlTextWriter, oNewOverallDimension.DisplayName, string.Empty, "Unanswered",
                                                          string.Empty);
                                    sResult = "Incomplete";
                                }
                                else if (SyncedDimensionAnswersDiffer(oNewOverallDimension, oOldOverallDimension, oOldWindow.ParadigmPlusAppConfig))
                                {
                                    // A changed value does not halt the flow: OverrideStop lets it
                                    // continue, while the report shows the new value as defaulted.
                                    // The old window's app config supplies the custom width and
                                    // height names that the comparison exempts.
                                    eStopTypeForReturn = StopTypeEnum.OverrideStop;
                                    UpdateGlobalChangesResult(oXmlTextWriter, oNewOverallDimension.DisplayName,
                                                            oNewOverallDimension.Value.ToString(), "Could Not Sync", "Defaulted");
                                }
                            }
                        }
                    }
                }
            }



            // Without an old window there is nothing to carry grilles over from, so the grille
            // block is skipped and the new window keeps its grille state.
            if (oOldWindow != null)
            {
                // Grille carry-over runs only when the old window has a sub unit type other than
                // none.
                if (oOldWindow.SubUnitType != SubUnitTypes.none)
                {
                    //need to apply grille information
                    bool bApply = true;
                    bool bGrillLayoutChanged = false;
                    // With no grille app on the new window, the grille steps are built and applied
                    // first and a preference is then sought. When both windows already have the
                    // same grille app (equal GAI), no preference is applied and the existing app
                    // is kept.
                    if (oNewWindow.Grilleapp == null)
                    {
                        oNewWindow.GrilleEngine.SetupSteps();
                        oNewWindow.GrilleEngine.ApplyGrilles();
                    }
                    else if (oOldWindow != null && oOldWindow.Grilleapp != null
                            && oOldWindow.Grilleapp.GAI == oNewWindow.Grilleapp.GAI)
                    {
                        bApply = false;
                    }
                    if (bApply)
                    {
                        // bOldWindowExists only controls reporting: ApplyPreferenceToGrillApp
                        // writes its "Could Not Sync" row only when the old window had a grille
                        // app to carry over.
                        bool bOldWindowExists = (oOldWindow != null && oOldWindow.Grilleapp != null) ? true : false;
                        bGrillLayoutChanged = ApplyPreferenceToGrillApp(oNewWindow, alPreferences, sNewSeries, oXmlTextWriter,
                                        bReturnDetail, ref sResult, ref eStopTypeForReturn, bOldWindowExists);
                    }

                    //if the models do not match, this probably means the series changed.  Add special logic to respect preferences
                    if ((oNewWindow.Grilleapp != null
                         && oNewWindow.Grilleapp.DisplayName != "None"))
                    {
                        // The pattern preference is sought when either pattern is missing or the
                        // pattern ids (GPI) differ; equal patterns are kept. The |= keeps a true
                        // from the grille app step, so the rebuild below still runs when only the
                        // app changed.
                        if ((oOldWindow == null)
                            || (oOldWindow.Grillepattern == null)
                            || (oNewWindow.Grillepattern == null)
                            || (oOldWindow.Grillepattern.GPI != oNewWindow.Grillepattern.GPI))
                        {
                            //Just like the grillapp, if the sudoorconfiguration has a preference for grille type on the new series, use it in lieu
                            //of the old answer
                            bool bOldWindowExists = (oOldWindow != null && oOldWindow.Grillepattern != null) ? true : false;
                            bGrillLayoutChanged |= ApplyPreferenceToGrillPattern(oNewWindow, alPreferences, sNewSeries, oXmlTextWriter,
                                           bReturnDetail, ref sResult, ref eStopTypeForReturn, bOldWindowExists);

                        }


                        // Runs before the question loops below, so they iterate the questions as
                        // they stand after the preferred grille app or pattern has been applied.
                        if (bGrillLayoutChanged)
                        {
                            oNewWindow.GrilleEngine.SetupSteps();
                            oNewWindow.GrilleEngine.ApplyGrilles();
                        }

                        //Grilleapp
                        foreach (Question oNewGrilleQ in oNewWindow.Grilleapp.Questions)
                        {
                            Question oOldGrilleQ = null;
                            // An old grille app named "None" is not paired, so the old question
                            // stays null and only unanswered new questions receive a preference.
                            if (oOldWindow != null && oOldWindow.Grilleapp != null && oOldWindow.Grilleapp.DisplayName != "None")
                            {
                                oOldGrilleQ = oOldWindow.Grilleapp.Questions[oNewGrilleQ.BackendName];
                            }
                            if (oNewGrilleQ.Visible)
                            {

                                // Unanswered questions go in with bAnswerIsDefault false, so a
                                // missing preference is reported as unanswered. Answered ones that
                                // differ from an old question flagged SyncOnSeriesChange go in
                                // with bAnswerIsDefault true, so a miss is reported as defaulted.
                                // The last argument true routes the answer to the grille app
                                // rather than the pattern.
                                if (oNewGrilleQ.IsNotAnswered())
                                {
                                    ApplyPreferenceToGrilleQuestion(oNewWindow, oNewGrilleQ, alPreferences, sNewSeries, oXmlTextWriter,
                                                              bReturnDetail, ref sResult, ref eStopTypeForReturn, false, true);
                                }
                                else if ((oOldGrilleQ != null) && (oOldGrilleQ.SyncOnSeriesChange) && SyncedQuestionAnswersDiffer(oNewGrilleQ, oOldGrilleQ))
                                {
                                    ApplyPreferenceToGrilleQuestion(oNewWindow, oNewGrilleQ, alPreferences, sNewSeries, oXmlTextWriter,
                                                               bReturnDetail, ref sResult, ref eStopTypeForReturn, true, true);
                                }
                            }
                        }

                        // Pattern questions follow the same rules as grille app questions, but
                        // pass false as the last argument. That makes
                        // ApplyPreferenceToGrilleQuestion reapply the pattern layout after an
                        // answer is set.
                        if (oNewWindow.Grillepattern != null && oNewWindow.Grillepattern.DisplayName != "None")
                        {
                            //Grillepattern
                            foreach (Question oNewGrilleQ in oNewWindow.Grillepattern.Questions)
                            {
                                Question oOldGrilleQ = null;
                                if (oOldWindow != null && oOldWindow.Grillepattern != null && oOldWindow.Grillepattern.DisplayName != "None")
                                {
                                    oOldGrilleQ = oOldWindow.Grillepattern.Questions[oNewGrilleQ.BackendName];
                                }
                                if (oNewGrilleQ.Visible)
                                {

                                    if (oNewGrilleQ.IsNotAnswered())
                                    {
                                        ApplyPreferenceToGrilleQuestion(oNewWindow, oNewGrilleQ, alPreferences, sNewSeries, oXmlTextWriter,
                                                                  bReturnDetail, ref sResult, ref eStopTypeForReturn, false, false);
                                    }
                                    else if ((oOldGrilleQ != null) && (oOldGrilleQ.SyncOnSeriesChange) && SyncedQuestionAnswersDiffer(oNewGrilleQ, oOldGrilleQ))
                                    {
                                        ApplyPreferenceToGrilleQuestion(oNewWindow, oNewGrilleQ, alPreferences, sNewSeries, oXmlTextWriter,
                                                                   bReturnDetail, ref sResult, ref eStopTypeForReturn, true, false);
                                    }
                                }
                            }
                        }


                    }
                    else
                    {
                        // Without a usable grille app the pattern step and the question loops are
                        // skipped, so only the grille app preference can have set
                        // bGrillLayoutChanged here, and its layout still needs rebuilding.
                        if (bGrillLayoutChanged)
                        {
                            oNewWindow.GrilleEngine.SetupSteps();
                            oNewWindow.GrilleEngine.ApplyGrilles();
                        }

                    }

                }
            }

            //for now non dimensions can flow through
            foreach (QuestionGroup oNewQG in oNewWindow.QuestionGroups)
            {
                // Groups and questions are paired by BackendName; with no old window or no
                // matching group, the old question stays null.
                QuestionGroup oOldQG = null;
                if (oOldWindow != null)
                {
                    oOldQG = oOldWindow.QuestionGroups[oNewQG.BackendName];
                }
                foreach (Question oNewWindowQ in oNewQG.Questions)
                {
                    if (oNewWindowQ.Visible)
                    {
                        Question oOldWindowQ = null;
                        if (oOldQG != null)
                        {
                            oOldWindowQ = oOldQG.Questions[oNewWindowQ.BackendName];
                        }
                        // Unlike grille questions, ordinary questions do not check
                        // SyncOnSeriesChange. Any answered value that differs from the old one is
                        // treated as not carried over and is offered a preference with
                        // bAnswerIsDefault true.
                        if (oNewWindowQ.IsNotAnswered())
                        {
                            ApplyPreferenceToQuestion(oNewWindow, oNewWindowQ, alPreferences, sNewSeries, oXmlTextWriter,
                                                      bReturnDetail, ref sResult, ref eStopTypeForReturn, false);
                        }
                        else if (SyncedQuestionAnswersDiffer(oNewWindowQ, oOldWindowQ))
                        {
                            ApplyPreferenceToQuestion(oNewWindow, oNewWindowQ, alPreferences, sNewSeries, oXmlTextWriter,
                                                       bReturnDetail, ref sResult, ref eStopTypeForReturn, true);
                        }
                    }
                }
            }

            AWindow oNewSubWindow = null;
            AWindow oOldSubWindow = null;
            // Sub units are paired by index, not by name. With three new sub units and two old
            // ones, the third gets a null old window, so it skips dimension and grille handling
            // and only its unanswered questions receive preferences. The same writer and ref
            // results are threaded through, so sub unit reports land in the same document.
            for (int iSub = 0; iSub < oNewWindow.SubUnits.Count; iSub++)
            {
                oNewSubWindow = oNewWindow.SubUnits[iSub];
                oOldSubWindow = null;
                if ((oOldWindow != null)
                    && (iSub < oOldWindow.SubUnits.Count))
                {
                    oOldSubWindow = oOldWindow.SubUnits[iSub];
                }
                ApplyGCSeriesPreferences(oNewSubWindow, oOldSubWindow, alPreferences, sNewSeries, oXmlTextWriter,
                                                     bReturnDetail, ref sResult, ref eStopTypeForReturn, bFewerWindows);
            }
        }

        /// <summary>
        /// Returns true when an answer failed to carry over. Numbers compare as exact floats, text
        /// by string value and choices by the answer's BackendName. If only one side has a current
        /// answer, the references differ and the result is true; if neither has one, it is false. A
        /// null question on either side, or any other question type, yields false.
        /// </summary>
        private bool SyncedQuestionAnswersDiffer(Question oNewQuestion, Question oOldQuestion)
        {
            bool bResult = false;
            if (oNewQuestion == null || oOldQuestion == null)
            {
                return false;
            }
            switch (oNewQuestion.QuestionType)
            {
                case QuestionTypes.numeric:
                    bResult = (oNewQuestion.CurrentFloatValue != oOldQuestion.CurrentFloatValue);
                    break;
                case QuestionTypes.text:
                    bResult = (oNewQuestion.CurrentStringValue != oOldQuestion.CurrentStringValue);
                    break;
                case QuestionTypes.multiple_choice:
                case QuestionTypes.single_choice:
                    if ((oNewQuestion.CurrentAnswer != null) && (oOldQuestion.CurrentAnswer != null))
                    {
                        bResult = (oNewQuestion.CurrentAnswer.BackendName != oOldQuestion.CurrentAnswer.BackendName);
                    }
                    else
                    {
                        bResult = (oNewQuestion.CurrentAnswer != oOldQuestion.CurrentAnswer);
                    }
                    break;
            }


            return bResult;
        }

        /// <summary>
        /// Applies the same comparison rules as SyncedQuestionAnswersDiffer to
        /// ExtensibleMullQuestion, which is a separate parameter type, so the two must be kept in
        /// step when the rules change.
        /// </summary>
        private bool SyncedMullQuestionAnswersDiffer(ExtensibleMullQuestion oNewQuestion, ExtensibleMullQuestion oOldQuestion)
        {
            bool bResult = false;
            if (oNewQuestion == null || oOldQuestion == null)
            {
                return false;
            }
            switch (oNewQuestion.QuestionType)
            {
                case QuestionTypes.numeric:
                    bResult = (oNewQuestion.CurrentFloatValue != oOldQuestion.CurrentFloatValue);
                    break;
                case QuestionTypes.text:
                    bResult = (oNewQuestion.CurrentStringValue != oOldQuestion.CurrentStringValue);
                    break;
                case QuestionTypes.multiple_choice:
                case QuestionTypes.single_choice:
                    if ((oNewQuestion.CurrentAnswer != null) && (oOldQuestion.CurrentAnswer != null))
                    {
                        bResult = (oNewQuestion.CurrentAnswer.BackendName != oOldQuestion.CurrentAnswer.BackendName);
                    }
                    else
                    {
                        bResult = (oNewQuestion.CurrentAnswer != oOldQuestion.CurrentAnswer);
                    }
                    break;
            }


            return bResult;
        }

        /// <summary>
        /// Only single choice and numeric dimensions can differ; other types return false. A single
        /// choice answer whose backend name changed still counts as synced when the new answer is
        /// the app config's custom name for that measurement kind, compared case-insensitively.
        /// appConfig is only read when the names differ.
        /// </summary>
        private bool SyncedDimensionAnswersDiffer(Dimension oNewDimension, Dimension oOldDimension, ParadigmPlusAppConfig appConfig)
        {
            bool bResult = false;
            if (oNewDimension == null || oOldDimension == null)
            {
                return false;
            }

            switch (oNewDimension.QuestionType)
            {


                case QuestionTypes.single_choice:
                    if ((oNewDimension.CurrentAnswer != null) && (oOldDimension.CurrentAnswer != null))
                    {
                        bResult = (oNewDimension.CurrentAnswer.BackendName != oOldDimension.CurrentAnswer.BackendName);
                        if (bResult)
                        {
                            // Example: with CustomDimensionNameWidth "Custom", a width dimension
                            // moving from any other answer to one with backend name "CUSTOM" gets
                            // bResult reset to false.
                            if ((oNewDimension.MeasurementKind == MeasurementTypes.Width
                                && oNewDimension.CurrentAnswer.BackendName.ToLower() == appConfig.CustomDimensionNameWidth.ToLower())
                                || (oNewDimension.MeasurementKind == MeasurementTypes.Height
                                && oNewDimension.CurrentAnswer.BackendName.ToLower() == appConfig.CustomDimensionNameHeight.ToLower()))
                                bResult = false;
                        }
                    }
                    else
                    {
                        bResult = (oNewDimension.CurrentAnswer != oOldDimension.CurrentAnswer);
                    }
                    break;
                case QuestionTypes.numeric:
                    // Numeric dimensions compare Value directly, so any change in size counts as
                    // not synced.
                    bResult = (oNewDimension.Value != oOldDimension.Value);
                    break;
            }

            return bResult;
        }

        /// <summary>
        /// Scans preferences in order and applies the first grille app whose trimmed,
        /// case-insensitive display name equals a preference's AnswerName or AnswerValue. A
        /// preference counts when its GroupName is empty, meaning any series, or equals sNewSeries
        /// ignoring case; sNewSeries is read only for preferences that have a group name. The
        /// preference name must be "Grille Type", or the translated name when translation is on.
        /// The return value tells the caller whether to rebuild the grille layout.
        /// </summary>
        private bool ApplyPreferenceToGrillApp(AWindow oNewWindow, TormeVex.Preferences.clsPreferencesList alPreferences,
        string sNewSeries, System.Xml.XmlWriter oXmlTextWriter, bool bReturnDetail, ref string sResult, ref StopTypeEnum eStopTypeForReturn, bool bOldWindowExists)
        {
            bool bApplied = false;

            if (alPreferences != null)
            {
                foreach (TormeVex.Preferences.clsPreferences oPref in alPreferences)
                {
                    if ((oPref.GroupName == string.Empty)
                       || ((oPref.GroupName != string.Empty && sNewSeries.ToUpper() == oPref.GroupName.ToUpper())))
                    {
                        if (QuotingPreferences.CheckForTranslation? oPref.Name == QuotingPreferences.TryGetTranslatedGrilleTypeOrPatternName(true) : oPref.Name == "Grille Type")
                        {
                            foreach (AGrilleApp oGrilleApp in oNewWindow.AllGrilleApps)
                            {
                                if (oGrilleApp.DisplayName.Trim().ToUpper() == oPref.AnswerName.Trim().ToUpper()
                                    || oGrilleApp.DisplayName.Trim().ToUpper() == oPref.AnswerValue.Trim().ToUpper())
                                {
                                    oNewWindow.GrilleEngine.ApplyGrilleAppToWindow(oNewWindow, oGrilleApp);                                    
                                    bApplied = true;
                                    break;
                                }
                            }
                            // A preference with the right name but no matching app does not end
                            // the scan, so a later preference can still supply an app.
                            if (bApplied)
                            {
                                break;
                            }

                        }
                    }
                }

            }


            // When the old window had a grille app, the row is always reported as "Could Not
            // Sync". The message tells whether a preference or the default filled the gap, and the
            // stop type becomes OverrideStop either way.
            if (bReturnDetail & bOldWindowExists)
            {
                eStopTypeForReturn = StopTypeEnum.OverrideStop;
                string sMessage = "Defaulted";
                if (bApplied)
                {
                    sMessage = "Preference Applied";
                }
                UpdateGlobalChangesResult(oXmlTextWriter, "Grille Type", oNewWindow.Grilleapp.DisplayName, "Could Not Sync", sMessage);
            }

            return bApplied;
        }

        /// <summary>
        /// Mirrors ApplyPreferenceToGrillApp for patterns: the preference name is "Grille Pattern"
        /// or its translation, and matches are sought in AllGrillePatterns by display name against
        /// AnswerName or AnswerValue. The report writes an empty answer if the window is left
        /// without a pattern.
        /// </summary>
        private bool ApplyPreferenceToGrillPattern(AWindow oNewWindow, TormeVex.Preferences.clsPreferencesList alPreferences,
        string sNewSeries, System.Xml.XmlWriter oXmlTextWriter, bool bReturnDetail, ref string sResult, ref StopTypeEnum eStopTypeForReturn, bool bOldWindowExists)
        {
            bool bApplied = false;

            if (alPreferences != null)
            {
                foreach (TormeVex.Preferences.clsPreferences oPref in alPreferences)
                {
                    if ((oPref.GroupName == string.Empty)
                       || ((oPref.GroupName != string.Empty && sNewSeries.ToUpper() == oPref.GroupName.ToUpper())))
                    {
                        if (QuotingPreferences.CheckForTranslation? oPref.Name == QuotingPreferences.TryGetTranslatedGrilleTypeOrPatternName(false) : oPref.Name == "Grille Pattern")
                        {
                            foreach (AGrillePattern oGrillePattern in oNewWindow.AllGrillePatterns)
                            {
                                if (oGrillePattern.DisplayName.Trim().ToUpper() == oPref.AnswerName.Trim().ToUpper()
                                    || oGrillePattern.DisplayName.Trim().ToUpper() == oPref.AnswerValue.Trim().ToUpper())
                                {
                                    oNewWindow.GrilleEngine.ApplyGrillePatternToWindow(oNewWindow, oGrillePattern);
                                    bApplied = true;
                                    break;
                                }
                            }
                            if (bApplied)
                            {
                                break;
                            }

                        }
                    }
                }

            }


            if (bReturnDetail  && bOldWindowExists)
            {
                eStopTypeForReturn = StopTypeEnum.OverrideStop;
                string sMessage = "Defaulted";
                if (bApplied)
                {
                    sMessage = "Preference Applied";
                }
                UpdateGlobalChangesResult(oXmlTextWriter, "Grille Pattern", oNewWindow.Grillepattern != null ? oNewWindow.Grillepattern.DisplayName : string.Empty, "Could Not Sync", sMessage);
            }
            return bApplied;
        }

        /// <summary>
        /// Matches a preference to a grille question by comparing the question's display name with
        /// the preference name, trimmed and ignoring case, and stops at the first match. bApplied
        /// becomes true on any name match, whatever SetGrilleQuestionToAnswer returns. The report
        /// has three outcomes: applied, defaulted when an existing answer was kept
        /// (bAnswerIsDefault), or unanswered, which sets StopHere and "Incomplete".
        /// </summary>
        private void ApplyPreferenceToGrilleQuestion(AWindow oNewWindow, Question oNewGrilleQuestion, TormeVex.Preferences.clsPreferencesList alPreferences,
        string sNewSeries, System.Xml.XmlWriter oXmlTextWriter, bool bReturnDetail, ref string sResult, ref StopTypeEnum eStopTypeForReturn, bool bAnswerIsDefault,
        bool bGrilleApp)
        {
            //if found: this conversion preference "supersedes" all grid pattern layout options. 
            //More importantly, if it is found, the grill layout options were previously applied and should have worked! 
            //No need to "redo" them if the  situation allows.
            //The Confirguration class handles the fact that the grid layout is, and should be, unanswered when the
            //user changes series if the conversion has not been found.  
            bool bApplied = false;

            if (alPreferences != null)
            {
                foreach (TormeVex.Preferences.clsPreferences oPref in alPreferences)
                {
                    if ((oPref.GroupName == string.Empty)
                       || ((oPref.GroupName != string.Empty && sNewSeries.ToUpper() == oPref.GroupName.ToUpper())))
                    {
                        if (oNewGrilleQuestion.DisplayName.Trim().ToUpper() == oPref.Name.Trim().ToUpper())
                        {
                            oNewGrilleQuestion.PreferredAnswer = oPref.AnswerName;
                            oNewGrilleQuestion.PreferredAnswerValue = oPref.AnswerValue;
                            // bGrilleApp tells SetGrilleQuestionToAnswer whether the question
                            // belongs to the grille app or to the pattern, and
                            // AnsweredBy.Conversion is passed as the answer's source. The layout
                            // is reapplied only for a pattern question whose answer was set.
                            if (oNewWindow.SetGrilleQuestionToAnswer(oNewGrilleQuestion, oPref.AnswerName, bGrilleApp, true, AnsweredBy.Conversion)
                                && !bGrilleApp)
                            {
                                //need to add this here, because when grilleapp is done since grilleapp is first, the pattern logic above
                                //will call this again. 
                                oNewWindow.Grillepattern.ApplyLayout();
                            }
                            bApplied = true;
                            break;
                        }
                    }
                }
            }
            if (bReturnDetail)
            {

                if (bAnswerIsDefault && !bApplied)
                {
                    oNewGrilleQuestion.StopType = StopTypeEnum.OverrideStop;
                    eStopTypeForReturn = StopTypeEnum.OverrideStop;
                    UpdateGlobalChangesResult(oXmlTextWriter, oNewGrilleQuestion.DisplayName, oNewGrilleQuestion.CurrentStringValue, "Could Not Sync", "Defaulted");
                }
                else if (!bApplied)
                {
                    eStopTypeForReturn = StopTypeEnum.StopHere;
                    sResult = "Incomplete";
                    UpdateGlobalChangesResult(oXmlTextWriter, oNewGrilleQuestion.DisplayName, string.Empty, "Unanswered",
                                                              string.Empty);
                }
                else
                {
                    oNewGrilleQuestion.StopType = StopTypeEnum.OverrideStop;
                    eStopTypeForReturn = StopTypeEnum.OverrideStop;
                    UpdateGlobalChangesResult(oXmlTextWriter, oNewGrilleQuestion.DisplayName, oNewGrilleQuestion.CurrentStringValue,
                                                                 "Preference Applied", string.Empty);
                }

            }

        }

        /// <summary>
        /// Applies a preference to an ordinary question. The first preference for this series whose
        /// name equals the question's display name (trimmed, ignoring case) is stored as the
        /// preferred answer. GetPreferredAnswer then resolves it into an answer object, a string
        /// and a float. The value that fits the question type is recorded through the window's
        /// TrackQuestionChange; any other type leaves bApplied false.
        /// </summary>
        private void ApplyPreferenceToQuestion(AWindow oNewWindow, Question oNewWindowQ, TormeVex.Preferences.clsPreferencesList alPreferences,
        string sNewSeries, System.Xml.XmlWriter oXmlTextWriter, bool bReturnDetail, ref string sResult, ref StopTypeEnum eStopTypeForReturn, bool bAnswerIsDefault)
        {
            bool bApplied = false;
            if (alPreferences != null)
            {
                foreach (TormeVex.Preferences.clsPreferences oPref in alPreferences)
                {
                    if ((oPref.GroupName == string.Empty)
                       || ((oPref.GroupName != string.Empty && sNewSeries.ToUpper() == oPref.GroupName.ToUpper())))
                    {
                        if (oNewWindowQ.DisplayName.Trim().ToUpper() == oPref.Name.Trim().ToUpper())
                        {
                            Answer oAns = null;
                            string sAns;
                            float fAns;
                            oNewWindowQ.PreferredAnswer = oPref.AnswerName;
                            oNewWindowQ.PreferredAnswerValue = oPref.AnswerValue;

                            // A preference that cannot be resolved ends the search, so a later
                            // preference with the same name is never tried and the question is
                            // reported as defaulted or unanswered.
                            if (!oNewWindowQ.GetPreferredAnswer(out oAns, out sAns, out fAns))
                            {
                                break;
                            }

                            switch (oNewWindowQ.QuestionType)
                            {
                                case QuestionTypes.numeric:
                                    oNewWindow.TrackQuestionChange(oNewWindowQ, fAns, AnsweredBy.Conversion);
                                    bApplied = true;
                                    break;
                                case QuestionTypes.text:
                                    oNewWindow.TrackQuestionChange(oNewWindowQ, sAns, AnsweredBy.Conversion);
                                    bApplied = true;
                                    break;
                                case QuestionTypes.multiple_choice:
                                case QuestionTypes.single_choice:
                                    oNewWindow.TrackQuestionChange(oNewWindowQ, oAns, AnsweredBy.Conversion);
                                    bApplied = true;
                                    break;
                            }
                            break;
                        }
                    }

                }

            }

            // Only an unanswered question with no applied preference sets StopHere and
            // "Incomplete". The other two outcomes set OverrideStop on both the question and the
            // returned stop type, and report the question's current string value.
            if (bReturnDetail)
            {

                if (bAnswerIsDefault && !bApplied)
                {
                    oNewWindowQ.StopType = StopTypeEnum.OverrideStop;
                    eStopTypeForReturn = StopTypeEnum.OverrideStop;
                    string sMessage = "Defaulted";
                    UpdateGlobalChangesResult(oXmlTextWriter, oNewWindowQ.DisplayName, oNewWindowQ.CurrentStringValue, "Could Not Sync", sMessage);
                }
                else if (!bApplied)
                {
                    eStopTypeForReturn = StopTypeEnum.StopHere;
                    UpdateGlobalChangesResult(oXmlTextWriter, oNewWindowQ.DisplayName, string.Empty, "Unanswered",
                                                              string.Empty);

                    sResult = "Incomplete";
                }
                else
                {
                    oNewWindowQ.StopType = StopTypeEnum.OverrideStop;
                    eStopTypeForReturn = StopTypeEnum.OverrideStop;
                    UpdateGlobalChangesResult(oXmlTextWriter, oNewWindowQ.DisplayName, oNewWindowQ.CurrentStringValue,
                                                                 "Preference Applied", string.Empty);

                }

            }

        }

        /// <summary>
        /// Follows the same flow and reporting as ApplyPreferenceToQuestion for a question on a
        /// wrapping. The resolved value is recorded through the wrapping's TrackQuestionChange
        /// instead of a window's.
        /// </summary>
        private void ApplyPreferenceToWrapQuestion(AVSAWrapping oNewWrapping, Question oNewWrapQuestion, TormeVex.Preferences.clsPreferencesList alPreferences,
        string sNewSeries, System.Xml.XmlWriter oXmlTextWriter, bool bReturnDetail, ref string sResult, ref StopTypeEnum eStopTypeForReturn, bool bAnswerIsDefault)
        {
            bool bApplied = false;
            if (alPreferences != null)
            {
                foreach (TormeVex.Preferences.clsPreferences oPref in alPreferences)
                {
                    if ((oPref.GroupName == string.Empty)
                       || ((oPref.GroupName != string.Empty && sNewSeries.ToUpper() == oPref.GroupName.ToUpper())))
                    {
                        if (oNewWrapQuestion.DisplayName.Trim().ToUpper() == oPref.Name.Trim().ToUpper())
                        {
                            Answer oAns = null;
                            string sAns;
                            float fAns;
                            oNewWrapQuestion.PreferredAnswer = oPref.AnswerName;
                            oNewWrapQuestion.PreferredAnswerValue = oPref.AnswerValue;
                            // As with ordinary questions, an unresolvable first match ends the
                            // scan and leaves bApplied false.
                            if (!oNewWrapQuestion.GetPreferredAnswer(out oAns, out sAns, out fAns))
                            {
                                break;
                            }
                            switch (oNewWrapQuestion.QuestionType)
                            {
                                case QuestionTypes.numeric:
                                    oNewWrapping.TrackQuestionChange(oNewWrapQuestion, fAns, AnsweredBy.Conversion);
                                    bApplied = true;
                                    break;
                                case QuestionTypes.text:
                                    oNewWrapping.TrackQuestionChange(oNewWrapQuestion, sAns, AnsweredBy.Conversion);
                                    bApplied = true;
                                    break;
                                case QuestionTypes.multiple_choice:
                                case QuestionTypes.single_choice:
                                    oNewWrapping.TrackQuestionChange(oNewWrapQuestion, oAns, AnsweredBy.Conversion);
                                    bApplied = true;
                                    break;
                            }
                            break;
                        }
                    }

                }

            }

            if (bReturnDetail)
            {

                if (bAnswerIsDefault && !bApplied)
                {
                    oNewWrapQuestion.StopType = StopTypeEnum.OverrideStop;
                    eStopTypeForReturn = StopTypeEnum.OverrideStop;
                    String sMessage = "Defaulted";
                    UpdateGlobalChangesResult(oXmlTextWriter, oNewWrapQuestion.DisplayName, oNewWrapQuestion.CurrentStringValue, "Could Not Sync", sMessage);
                }
                else if (!bApplied)
                {
                    eStopTypeForReturn = StopTypeEnum.StopHere;
                    sResult = "Incomplete";
                    UpdateGlobalChangesResult(oXmlTextWriter, oNewWrapQuestion.DisplayName, string.Empty, "Unanswered",
                                                              string.Empty);
                }
                else
                {
                    oNewWrapQuestion.StopType = StopTypeEnum.OverrideStop;
                    eStopTypeForReturn = StopTypeEnum.OverrideStop;
                    UpdateGlobalChangesResult(oXmlTextWriter, oNewWrapQuestion.DisplayName, oNewWrapQuestion.CurrentStringValue,
                                                                 "Preference Applied", string.Empty);
                }
            }

        }

        /// <summary>
        /// Appends one Question element, with the question name in its value attribute and Answer,
        /// Result and Message children in that order, inside whatever element the writer has open.
        /// The writer is forward-only, so the four end calls must balance the four start calls, or
        /// later rows would nest inside this one.
        /// </summary>
        private void UpdateGlobalChangesResult(System.Xml.XmlWriter oXmlTextWriter, string sQuestion, string sAnswer, string sResult, string sMessage)
        {
            oXmlTextWriter.WriteStartElement("Question");
            oXmlTextWriter.WriteAttributeString("value", sQuestion);
            oXmlTextWriter.WriteStartElement("Answer");
            oXmlTextWriter.WriteString(sAnswer);
            oXmlTextWriter.WriteEndElement();
            oXmlTextWriter.WriteStartElement("Result");
            oXmlTextWriter.WriteString(sResult);
            oXmlTextWriter.WriteEndElement();
            oXmlTextWriter.WriteStartElement("Message");
            oXmlTextWriter.WriteString(sMessage);
            oXmlTextWriter.WriteEndElement();
            oXmlTextWriter.WriteEndElement();

        }


    }

}
