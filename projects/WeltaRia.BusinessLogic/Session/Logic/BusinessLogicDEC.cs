using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using TormeVex;
using WeltaRia.Data;
using ZALDETIA.User;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The business logic of a configurator's DEC mode (the questions, drawing and mulling of a product once chosen).</summary>
    public partial class BusinessLogicDEC
    {
        public BusinessLogicDEC(ConfiguratorAppObject appObject, bool skipDBFieldUpdateCheck)
        {
            AppObject = appObject;
            SkipDBFieldUpdateCheck = skipDBFieldUpdateCheck;
        }

        /// <summary>What shows a computed price: it is handed the pricing and the state its caller passed beside it.</summary>
        public delegate void ComputePricingForDisplayDisplayLogic(CustomerPricingOutput pricing, object state);

        public ConfiguratorAppObject AppObject { get; private set; }
        public bool SkipDBFieldUpdateCheck { get; private set; }

        /// <summary>The session prices a configuration for the customer when the settings show customer pricing.</summary>
        public static bool IsCustomerPricingEnabled(clsUser user, ParadigmPlusAppConfig appConfig)
        {
            return appConfig.ShowCustomerPricing;
        }

        /// <summary>A custom mulled unit may be made in debug mode, or by a user granted CreateCustomMulledUnit (as the configurator checks it).</summary>
        public static bool CanCreateCustomMulledUnit(IAppDataAccess dataAccess, clsUser user, bool debugMode)
        {
            return debugMode || (user != null && user.ValidateSecurity("CreateCustomMulledUnit"));
        }

        /// <summary>
        /// A unit is complete in DEC mode when none of its limitations stops it: no hard, required
        /// or error limitation stands.
        /// </summary>
        public static bool DetermineIfUnitComplete(LimitationList limitations, CurrentConfiguratorState state, AWindowGroup windowGroup)
        {
            if (state != CurrentConfiguratorState.DEC)
            {
                return false;
            }

            return !limitations.Any(x => x.LimitationLevel == LimitationLevels.Hard
                                         || x.LimitationLevel == LimitationLevels.Required
                                         || x.LimitationLevel == LimitationLevels.Error);
        }

        /// <summary>
        /// The window set whose product the session offers to change: the one unit shown, that is
        /// the group's only window set, or, with units selected, the one window set all of them
        /// stand in. With none or several, no window set is selected and no product selection is shown.
        /// </summary>
        public static bool DetermineSelectedWindowset(AWindowGroup windowGroup, bool selectedQandAForUnits, List<Guid> selectedWindowIDs,
            out AWindowset selectedWindowset, out int selectedWindowsetIndex)
        {
            selectedWindowset = null;
            selectedWindowsetIndex = -1;

            for (var i = 0; i < windowGroup.WindowSets.Count; i++)
            {
                var windowset = windowGroup.WindowSets[i];
                if (selectedQandAForUnits && !windowset.Windows.Cast<AWindow>().Any(w => selectedWindowIDs.Contains(w.ID)
                                                                                      || BusinessLogicQandA.GetSubUnitIDs(w).Any(selectedWindowIDs.Contains)))
                {
                    continue;
                }

                if (selectedWindowset != null)
                {
                    selectedWindowset = null;
                    selectedWindowsetIndex = -1;
                    return false;
                }

                selectedWindowset = windowset;
                selectedWindowsetIndex = i;
            }

            return selectedWindowset != null;
        }

        /// <summary>A unit is removed from its group with the mulls that joined it to the others, which leave the other units' sides too.</summary>
        public static void DeleteUnit(AWindowGroup windowGroup, AWindowset unit)
        {
            windowGroup.WindowSets.Remove(unit);
            var removed = windowGroup.mulls.FindAll(m => m.LeftWindows.Cast<AWindow>().Any(w => w.ParentWindowset == unit)
                                                      || m.RightWindows.Cast<AWindow>().Any(w => w.ParentWindowset == unit));
            windowGroup.mulls.RemoveAll(removed.Contains);
            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                windowset.LeftMulls.RemoveAll(removed.Contains);
                windowset.RightMulls.RemoveAll(removed.Contains);
            }
        }

        /// <summary>A unit may be deleted while another stays in the group; else the message says why not.</summary>
        public static bool CanDeleteWindowset(AWindowGroup windowGroup, AWindowset windowset, out string invalidSelectionMessage)
        {
            invalidSelectionMessage = windowGroup.WindowSets.Count(ws => ws != windowset) == 0 ? Resources.Strings.CannotDeleteTheOnlyUnit : null;
            return invalidSelectionMessage == null;
        }

        /// <summary>The soft stops (soft limitations and warnings) the user went past are cleared from each unit before the line is finished.</summary>
        public static void ClearSoftStops(AWindowGroup windowGroup)
        {
            foreach (var limitations in UnitLimitations(windowGroup))
            {
                limitations.RemoveAll(x => x.LimitationLevel == LimitationLevels.Soft || x.LimitationLevel == LimitationLevels.SoftWarning);
            }
        }

        /// <summary>A line is custom when a unit of it is made by custom process.</summary>
        public static bool HaveCustomLine(AWindowGroup windowGroup)
        {
            return windowGroup.mullWindowGroups.Any(m => m.CommonDLL != null && m.CommonDLL.CustomProcess);
        }

        /// <summary>A hard limitation on a unit stops the line; the flag tells whether it stands on a sunroom (configurator) rule.</summary>
        public static bool CheckForHardStop(AWindowGroup windowGroup, bool sunroomOnly, out bool isSunroomLimitation)
        {
            var hard = UnitLimitations(windowGroup).SelectMany(x => x).Where(x => x.LimitationLevel == LimitationLevels.Hard).ToList();
            isSunroomLimitation = hard.Any(x => x.LimitationType == LimitationTypes.Configurator);
            return sunroomOnly ? isSunroomLimitation : hard.Count > 0;
        }

        private static IEnumerable<LimitationList> UnitLimitations(AWindowGroup windowGroup)
        {
            return windowGroup.mullWindowGroups.Where(m => m.CommonDLL != null && m.CommonDLL.LimitationErrors != null)
                .Select(m => m.CommonDLL.LimitationErrors);
        }

        /// <summary>The product of a unit may be changed in DEC mode while the group holds that one unit (the session changes only the first).</summary>
        public static bool AllowChangeWorkflow(AWindowGroup windowGroup)
        {
            return windowGroup.WindowSets.Count == 1;
        }

        /// <summary>The window standards of a window set standard all carry the same wrapping question group.</summary>
        public static bool AllStandardsHaveSameWrapping(IAppDataAccess dataAccess, AWindowGroup windowGroup)
        {
            return windowGroup.WindowSets.Count == 0
                   || windowGroup.WindowSets[0].Windows.Cast<AWindow>().Select(w => w.WrappingQAGroup == null ? (int?)null : w.WrappingQAGroup.GroupID).Distinct().Count() <= 1;
        }

        /// <summary>The bill of materials of the group, each unit's as its line item's BOM (MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM).</summary>
        public static string GetMultiBOMXML(AWindowGroup windowGroup)
        {
            return new XElement("MultiLevelBillOfMaterials", new XElement("LineItemBOMs",
                windowGroup.mullWindowGroups.Where(m => m.CommonDLL != null).Select(GetUnitBOM))).ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>
        /// A unit's bill of materials as its line item's BOM: LineItemBOM, the line item's ID as Value and Multi set, its
        /// common's assemblies under CommonBOMS and each window's under Windows/Window/BOMS, each a multilevelbom in a BOM.
        /// </summary>
        internal static XElement GetUnitBOM(AMullWindowGroup unit)
        {
            return new XElement("LineItemBOM", new XAttribute("Value", unit.ID), new XAttribute("Multi", "True"),
                new XElement("CommonBOMS", BOMs(unit.CommonDLL.MultiLevelBOM)),
                new XElement("Windows", unit.Windows.Cast<AWindow>().Select(w => new XElement("Window", new XElement("BOMS", BOMs(w.MultiLevelBOM))))));
        }

        private static IEnumerable<XElement> BOMs(TormeVex.MultilevelBomList assemblies)
        {
            return assemblies.Cast<TormeVex.MultilevelBom>().Select(b => new XElement("BOM", XElement.Parse(b.GetSerialization())));
        }

        /// <summary>The configurator's own new line (a parent line, with no more defaults, preferences or favorite).</summary>
        public static void BetweenInitialProductSelectionAndDEC(AWindowGroup windowGroup, AWindowGroup assessment, ref LimitationList limitations,
            bool specialOrderUnitByDefault, ref int windowPreferencesUsed, ref int grillePreferencesUsed)
        {
            BetweenInitialProductSelectionAndDEC(windowGroup, assessment, out limitations, specialOrderUnitByDefault, ref windowPreferencesUsed,
                ref grillePreferencesUsed, NomenclatureRoles.Parent, null, null, false);
        }

        /// <summary>
        /// Between product selection and the DEC a new line's group takes what it starts with: the
        /// assessment's answers (building from an assessment), the brand's active preferences (not
        /// for a favorite, which brings its own answers), the customer's line defaults, and the
        /// special order the settings give new units. The counts of window and grille preferences
        /// used grow by those applied; an assessment answer the new unit has no place for comes
        /// back as a message.
        /// </summary>
        public static void BetweenInitialProductSelectionAndDEC(AWindowGroup windowGroup, AWindowGroup assessment, out LimitationList limitations,
            bool specialOrderUnitByDefault, ref int windowPreferencesUsed, ref int grillePreferencesUsed, NomenclatureRoles nomenclatureRole,
            GlobalChangeList moreLineDefaults, GlobalChangeList preferences, bool applyingFavorite)
        {
            limitations = new LimitationList();
            var windows = windowGroup.GetAllWindows().Cast<AWindow>().ToList();

            if (assessment != null)
            {
                var assessed = assessment.GetAllWindows().Cast<AWindow>().ToList();
                for (var i = 0; i < windows.Count && i < assessed.Count; i++)
                {
                    foreach (var source in Questions(assessed[i]).Where(q => q.CurrentAnswer != null))
                    {
                        var target = Questions(windows[i]).FirstOrDefault(q => SameName(q.BackendName, source.BackendName));
                        if (target != null && target.Answers.Any(a => a.BackendName == source.CurrentAnswer.BackendName))
                        {
                            windows[i].TrackQuestionChange(target, source.CurrentAnswer.BackendName, AnsweredBy.Code);
                        }
                        else
                        {
                            limitations.Add(new Limitations
                            {
                                LimitationLevel = LimitationLevels.Note, LimitationType = LimitationTypes.Window, ReferenceToSource = windows[i],
                                Message = string.Format(Resources.Strings.AssessmentAnswerNotApplied, source.BackendName, source.CurrentAnswer.BackendName)
                            });
                        }
                    }
                }
            }

            var brandID = windowGroup.DataAccess.CurrentBrandID;
            if (!applyingFavorite && preferences != null)
            {
                foreach (var preference in preferences.Where(p => p.BrandID == brandID && p.TreatAsPreference && p.PreferenceIsActive))
                {
                    foreach (var window in windows)
                    {
                        if (ApplyChange(window, preference, AnsweredBy.Preferences))
                        {
                            if (window.GrilleQuestionGroup != null && window.GrilleQuestionGroup.GrilleQuestions.Any(g => SameName(g.BackendName, preference.Name)))
                                grillePreferencesUsed++;
                            else
                                windowPreferencesUsed++;
                        }
                    }
                }
            }

            if (moreLineDefaults != null)
            {
                foreach (var lineDefault in moreLineDefaults)
                {
                    foreach (var window in windows)
                    {
                        ApplyChange(window, lineDefault, AnsweredBy.GlobalChanges);
                    }
                }
            }

            if (specialOrderUnitByDefault)
            {
                foreach (var unit in windowGroup.mullWindowGroups.Where(m => m.CommonDLL != null))
                {
                    unit.CommonDLL.CustomProcess = true;
                }
            }
        }

        /// <summary>A change answers the window's question of its name when that question is unanswered (and the change says so) or holds one of the answers it replaces.</summary>
        private static bool ApplyChange(AWindow window, GlobalChange change, AnsweredBy answeredBy)
        {
            var question = Questions(window).FirstOrDefault(q => SameName(q.BackendName, change.Name));
            if (question == null)
            {
                return false;
            }

            var unanswered = question.AnsweredBy == AnsweredBy.UnAnswered || (question.CurrentAnswer == null && string.IsNullOrEmpty(question.CurrentStringValue));
            var matches = unanswered ? change.MatchUnanswered
                                     : change.MatchValues != null && question.CurrentAnswer != null && change.MatchValues.Contains(question.CurrentAnswer.BackendName);
            var value = question.Answers.Any(a => a.BackendName == change.ReplacementValue) || string.IsNullOrEmpty(change.ReplacementAnswerValue)
                ? change.ReplacementValue : change.ReplacementAnswerValue;
            if (!matches || string.IsNullOrEmpty(value))
            {
                return false;
            }

            window.TrackQuestionChange(question, value, answeredBy);
            return true;
        }

        /// <summary>A window's questions, group by group (none when it has no groups).</summary>
        internal static IEnumerable<Question> Questions(AWindow window)
        {
            return window.QuestionGroups == null ? Enumerable.Empty<Question>() : window.QuestionGroups.SelectMany(g => g.Questions);
        }

        private static bool SameName(string a, string b)
        {
            return a != null && b != null && string.Equals(a.Trim(), b.Trim(), StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// What a mull-and-copy copies from the selection: the whole selected window set when all
        /// its windows are selected or it is a single (even with its window not selected), else the
        /// one window selected in it; with neither, both are null.
        /// </summary>
        public static void GetUnitToCopyFromCurrentSelection(AWindowset selectedWindowset, List<Guid> selectedWindowIDs, AWindowGroup windowGroup,
            out AWindowset windowsetToCopy, out AWindow windowToCopy)
        {
            windowsetToCopy = null;
            windowToCopy = null;
            if (selectedWindowset == null)
            {
                return;
            }

            var windows = selectedWindowset.Windows.Cast<AWindow>().ToList();
            var selected = windows.Where(w => selectedWindowIDs != null && selectedWindowIDs.Contains(w.ID)).ToList();
            if (windows.Count == 1 || selected.Count == windows.Count)
            {
                windowsetToCopy = selectedWindowset;
            }
            else if (selected.Count == 1)
            {
                windowToCopy = selected[0];
            }
        }

        /// <summary>The drawing container shows the group's latest prime containers.</summary>
        public static void GetLatestPrimes(WeltaRia.DrawToContainer.DCDrawing drawing, AWindowGroup windowGroup)
        {
            drawing.Primes.Clear();
            drawing.Primes.AddRange(windowGroup.GetPrimeContainers());
        }

        /// <summary>The first questions' metrics of a brand; nothing built defines or reads them, so none are kept.</summary>
        public void CalculateInitalQuestionMetrics(int brandID, int? firstQuestionCount, List<QuestionSectionInformation> questionSections, bool preferencesUsed)
        {
        }

        /// <summary>Where each limitation stands among the units' markers; the limitations hold no place for it, so the markers stay as they are.</summary>
        public void CalculateLimitationLocation(LimitationList messages, AWindowGroup windowGroup, bool relevantAtAWindowsetLevel,
            ref Dictionary<Guid, VisualIndicator> mullIndicators, ref Dictionary<AWindow, VisualIndicator> windowIndicators,
            ref Dictionary<AWindowset, VisualIndicator> windowsetIndicators)
        {
        }

        /// <summary>
        /// What the user may do to the group's units: none on a booked, rotated or standard line, or
        /// when the group's mulling workflow is not one the caller allows; else add a unit or a copy
        /// of one and edit one, copy part of a unit when a unit holds several windows, and remove
        /// one when there is more than one.
        /// </summary>
        public static List<MullingActions> DetermineAllowedMullingActions(AWindowGroup windowGroup, bool wasBooked, bool addingStandard,
            bool addingWindowSetStandard, bool rotated, bool longCheck = false, IEnumerable<MullingWorkflows> allowedMullingWorkflows = null, int tokenID = 0)
        {
            var actions = new List<MullingActions>();
            if (wasBooked || addingStandard || addingWindowSetStandard || rotated ||
                (allowedMullingWorkflows != null && !allowedMullingWorkflows.Contains(windowGroup.MullingWorkflow)))
            {
                return actions;
            }

            if (windowGroup.MullingWorkflow == MullingWorkflows.DecStepsMode) return DetermineDecStepsMullingActions(windowGroup);
            actions.Add(MullingActions.AddUnit);
            actions.Add(MullingActions.AddCopyOfUnit);
            if (windowGroup.WindowSets.Any(ws => ws.Windows.Count > 1))
            {
                actions.Add(MullingActions.AddCopyOfPartialUnit);
            }

            actions.Add(MullingActions.EditUnit);
            if (windowGroup.WindowSets.Count > 1)
            {
                actions.Add(MullingActions.RemoveUnit);
            }

            return actions;
        }

        /// <summary>
        /// The customer price of the configuration. The session's pricing holds no price, only
        /// whether it is still to be determined, and no part prices a configuration for the
        /// customer: it stays to be determined.
        /// </summary>
        public static CustomerPricingOutput CalculateCustomerPrice(ConfigurationSessionParameters configInfo, object state, ref TormeVex.Quotation.clsQuotation workerQuote,
            IAppDataAccess dataAccess, WindowGroupCloneSnapshot windowGroupSnapshot)
        {
            return new CustomerPricingOutput { IsTBDPrice = true };
        }

        /// <summary>Hands the display the group's customer price (to be determined, as CalculateCustomerPrice gives it).</summary>
        public static void ComputePricingForDisplayLogic(AWindowGroup windowGroup, ParadigmPlusAppConfig appConfig, ConfiguratorAppObject appObject,
            bool forDisplay, ComputePricingForDisplayDisplayLogic displayFunction, object state)
        {
            displayFunction(new CustomerPricingOutput { IsTBDPrice = true }, state);
        }

        /// <summary>
        /// The step set the configuration is walked through: the one the first window's PK picks
        /// (the GetStepsForWindow hook of WeltaRia's transform logic, WindowQuestionFiltering,
        /// where the PK's other question and transform hooks run), loaded by ID through the group's
        /// data access; else, and when the brand has no WeltaRia PK library, the current one. The state,
        /// null at every call, is not read.
        /// </summary>
        public static AvailableStepSetInformation GetStepsForConfiguration(AWindowGroup windowGroup, AvailableStepSetInformation currentSteps, object state)
        {
            var window = windowGroup.WindowSets.Cast<AWindowset>().SelectMany(ws => ws.Windows.Cast<AWindow>()).FirstOrDefault();
            if (window == null || window.LibraryObject == null)
            {
                return currentSteps;
            }

            var results = new GetStepsForConfigurationResults { StepSetID = currentSteps == null ? 0 : currentSteps.ID };
            window.LibraryObject.RunPKLibraryHook(210, "WindowQuestionFiltering", "GetStepsForWindow", new GetStepsForConfigurationParams(), results, window);

            if (results.StepSetID <= 0 || (currentSteps != null && currentSteps.ID == results.StepSetID))
            {
                return currentSteps;
            }

            return ((IAppDataAccess)windowGroup.DataAccess).GetStepSetInformation(results.StepSetID) ?? currentSteps;
        }

        /// <summary>
        /// Removes the window sets that asked to be removed before the group is updated. No model
        /// member holds such a request and nothing in the tree makes one, so no window set is removed.
        /// </summary>
        public static void ProcessWindowsetRequestRemoval(AWindowGroup windowGroup)
        {
        }

        /// <summary>The product photos among the group's available drawings (shown in DEC mode, with an image).</summary>
        public static DrawingSectionList GetProductPhotos(AWindowGroup windowGroup)
        {
            return AvailableDrawings(windowGroup).GetProductPhotos();
        }

        /// <summary>
        /// The group's available drawings; only those DEC mode shows when asked. The state, null at
        /// every call, is not read.
        /// </summary>
        public static DrawingSectionList GetAvailableDrawingsForDEC(AWindowGroup windowGroup, object state, bool onlyShownOnDEC)
        {
            var drawings = AvailableDrawings(windowGroup);
            return onlyShownOnDEC ? drawings.GetDrawingsToShow() : drawings;
        }

        /// <summary>The drawings the group's window group class makes available (a PK's class overrides it); none for another group.</summary>
        private static DrawingSectionList AvailableDrawings(AWindowGroup windowGroup)
        {
            var group = windowGroup as WindowGroup;
            return (group == null ? null : group.GetAvailableDrawings()) ?? new DrawingSectionList();
        }

        /// <summary>
        /// Whether the unit being copied may be mulled at the selected sites: the window set copied
        /// (a partial copy's window's own) must be one the sites' stacking inclusions allow. Nothing
        /// is checked when no unit is copied or no site is selected. The long check is the only one
        /// the callers make; its flag is not read.
        /// </summary>
        public static bool CanMullThisUnit(bool longCheck, bool mullAndCopy, AWindowset windowsetToCopy, AWindow windowToCopy,
            MullingSiteList selectedMullingSites, AWindowGroup windowGroup, int tokenID)
        {
            var windowset = windowsetToCopy ?? (windowToCopy == null ? null : windowToCopy.ParentWindowset);
            if (!mullAndCopy || windowset == null || selectedMullingSites == null || selectedMullingSites.Count == 0)
            {
                return true;
            }

            var includes = ((IAppDataAccess)windowGroup.DataAccess).GetIncludes(selectedMullingSites.GetInclusionFilters());
            return includes != null && includes.Contains(windowset.WSID);
        }
    }
}
