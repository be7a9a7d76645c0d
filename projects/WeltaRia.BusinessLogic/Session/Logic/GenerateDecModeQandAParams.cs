/*
 * Carries what the DEC-mode question and answer generation needs about the current selection in
 * one object. The constructor receives the session's selection, caches, preferences, visual
 * indicators and flags, and copies the selection-related values into settable properties. The
 * assessment window group and the forced common questions get values only when a caller assigns
 * them after construction.
 */
using System;
using System.Collections.Generic;
using TormeVex.Preferences;
using ZALDETIA.User;

namespace WeltaRia.BusinessLogic
{
    /// <summary>What the configuration session hands BusinessLogicQandA.GenerateDECModeQandA: the selected units and the session's caches and settings.</summary>
    public class GenerateDecModeQandAParams
    {
        /// <summary>
        /// Each assignment copies a reference, so the lists and dictionaries stay shared with the
        /// caller and later changes on either side are seen through both. The properties stay
        /// settable, so a caller can still adjust the selection or mode after construction and
        /// before the object is handed on.
        /// </summary>
        public GenerateDecModeQandAParams(List<Guid> selectedWindowIDs, WindowList selectedWindows, AWindowGroup windowGroup,
            IDictionary<string, clsPreferences> dimensionPreferences, IDictionary<string, clsPreferences> nonDimensionPreferences,
            Dictionary<int, Guid> windowGroupTipToTipDimensionIDs, bool selectedQandAForUnits, List<Guid> selectedWindowSetIDs,
            Dictionary<Guid, Dictionary<int, Guid>> windowSetStaticPropIDs, NumericDisplayParameters numericDisplayParameters,
            Dictionary<Guid, Dictionary<Guid, Guid>> windowSetDimensionCache, List<Guid> forceDiffersBreakoutsForQuestions,
            Dictionary<AWindow, VisualIndicator> windowVisualIndicators, Dictionary<Guid, VisualIndicator> mullVisualIndicators,
            MullList selectedVerticalMulls, MullList selectedHorizontalMulls, Dictionary<int, Guid> horizontalMullExtensibleQuestionsCache,
            Dictionary<int, Guid> verticalMullExtensibleQuestionsCache, int wrappingIndex, Dictionary<Guid, Dictionary<Guid, Guid>> wrappingQuestionCache,
            Dictionary<Guid, Dictionary<Guid, Guid>> wrappingCategoryCache, clsUser user, bool onceSpecialOrderApproved, bool forComparison,
            bool forBuildMore, bool conditionalForComparison, bool conditionalForSelectedUnit, bool conditionalForEntireLine)
        {
            SelectedWindowIDs = selectedWindowIDs;
            SelectedWindows = selectedWindows;
            WindowGroup = windowGroup;
            // The argument named selectedQandAForUnits is kept under the name InSelectedUnitMode.
            InSelectedUnitMode = selectedQandAForUnits;
            SelectedWindowSetIDs = selectedWindowSetIDs;
            ForceDiffersBreakoutsForQuestions = forceDiffersBreakoutsForQuestions;
            WindowVisualIndicators = windowVisualIndicators;
            SelectedVerticalMulls = selectedVerticalMulls;
            SelectedHorizontalMulls = selectedHorizontalMulls;
            // The wrapping index is an int, so it is copied by value, unlike the collection
            // arguments above it.
            WrappingIndex = wrappingIndex;
        }

        public List<Guid> SelectedWindowIDs { get; set; }
        public WindowList SelectedWindows { get; set; }
        public AWindowGroup WindowGroup { get; set; }
        public bool InSelectedUnitMode { get; set; }
        public List<Guid> SelectedWindowSetIDs { get; set; }
        public List<Guid> ForceDiffersBreakoutsForQuestions { get; set; }
        public Dictionary<AWindow, VisualIndicator> WindowVisualIndicators { get; set; }
        public MullList SelectedVerticalMulls { get; set; }
        public MullList SelectedHorizontalMulls { get; set; }
        public int WrappingIndex { get; set; }
        /// <summary>
        /// This and ForceCommonQuestions are not set by the constructor, so they stay null until a
        /// caller assigns them, and readers must allow for null.
        /// </summary>
        public AWindowGroup AssessmentWindowGroup { get; set; }
        public List<Guid> ForceCommonQuestions { get; set; }
    }
}
