/*
 * Computes a product-filter result for each item of a wrapping or a window, and merges template
 * window sets into a VSA window set. The two Load methods walk their object trees, which hold
 * dimensions, questions, answers, grille apps and grille patterns. For each item they reset
 * ActiveProductGroup and store a FilterType built in a fixed order: a window-scoped product filter
 * first, then the item's own product group only if that gave None, then a centralized
 * product-filter rule when its flag is set. One ProductGroupKey is reused for every lookup and is
 * rewritten by SetData just before each call. Answer-level rule checks depend on the parent's
 * result already stored. MergeWithTemplateWindowSets pulls layout questions, dimensions, system
 * settings and a flanker call size setting from the other window sets that share the window set's
 * template combination.
 */
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;
using WeltaRia;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        #region Get/Load Methods

        /// <summary>
        /// Sets FilterType on every question and answer of the wrapping's question groups, using
        /// the same precedence as the window loader but with wrap-scoped keys that also carry
        /// WindowSetID, WindowID and the wrap's ID. Product-group lookups happen only when
        /// bUseProductGroups is true and the matching bit is set in
        /// UsedProductGroupObjectFilterTypes. Rule lookups happen only when cpfRuleSets is
        /// non-null, non-empty and has the matching bit in its own UsedFilterTypes.
        /// </summary>
        internal static void LoadWrappingProductGroups(int WindowSetID, int WindowID, AVSAWrapping wrapping, bool bUseProductGroups, LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes, clsProductGroupsHelper ProductGroupHelper, Hashtable ProductGroups, Guid ClientID, string BizSegmentCode, CentralizedProductFilterRuleSet cpfRuleSets)
        {
            ProductGroupKey oProductGroupKey = null;

            // Question Level
            bool QuestionProductFilterIsActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 27), UsedProductGroupObjectFilterTypes);  // Window Question Product Filter flag
            // Every product-group flag is ANDed with bUseProductGroups, so when product groups are
            // off all four flags are false whatever bits UsedProductGroupObjectFilterTypes holds.
            bool QuestionPGsAreActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 11), UsedProductGroupObjectFilterTypes);  // Question Product Group flag
            // Answer Level
            bool AnswerProductFilterIsActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 28), UsedProductGroupObjectFilterTypes); // Window Answer Product Filter flag
            bool AnswerPGsAreActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 12), UsedProductGroupObjectFilterTypes); // Answer Product Group flag
            // Centralized Product Filter Rules
            bool bCPFCheckQuestFilter = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 11), cpfRuleSets.UsedFilterTypes);
            // The shift is done on a long because an int shift in C# masks its count to five bits,
            // so 1 << 47 on an int would give 1 << 15 and test the wrong bit.
            bool bCPFCheckAnsFilter = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(((long)1) << 47), cpfRuleSets.UsedFilterTypes);

            // The key is created once per call and shared by every lookup below. It is needed both
            // for product groups and for rule checks.
            if (bUseProductGroups || bCPFCheckQuestFilter || bCPFCheckAnsFilter)
            {
                oProductGroupKey = new ProductGroupKey();

                if ((bCPFCheckQuestFilter || bCPFCheckAnsFilter))
                {
                    // cpfRuleSets is passed in by the caller, so its hash can already be filled
                    // from an earlier call. It is built only while empty, which avoids rebuilding
                    // it for every wrapping.
                    if (cpfRuleSets.FilterRulesHash.Count == 0)
                    {
                        cpfRuleSets.BuildFilterRulesHashTable();    // ONLY NEEDS TO BUILD THE RULE SETS
                    }
                }
            }

            // Reused for each question and then each answer. It is reset to None at the start of
            // each item so that a result never leaks from a sibling.
            FilteringTypes FilterType;
            // Loop through all Questions and Answers to see if any have ProductGroups Assigned
            foreach (QuestionGroup questiongroup in wrapping.QuestionGroups)
            {
                foreach (Question question in questiongroup.Questions)
                {
                    FilterType = FilteringTypes.None;
                    // Cleared before any lookup, so a product group kept from an earlier load does
                    // not stay attached. The lookups below receive the question object itself.
                    question.ActiveProductGroup = null;

                    if (QuestionProductFilterIsActive)
                    {
                        // The window-scoped key is checked first. It is more specific than the
                        // plain question key because it adds window set, window and wrap IDs.
                        oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWindowWrapQuestionPG, WindowSetID, WindowID, wrapping.WrapID, question.QuestionID);
                        FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, question);
                    }
                    // The question's own product group is used only as a fallback. For example, if
                    // the window filter returned Include, this lookup is skipped and Include is
                    // kept.
                    if (QuestionPGsAreActive && FilterType == FilteringTypes.None)
                    {
                        oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWrapQuestionPG, question.QuestionID);
                        FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, question);
                    }

                    // When the rule flag is on, the rule result replaces whatever the two
                    // product-group lookups produced, including an Exclude or Include found above.
                    if (bCPFCheckQuestFilter)
                    {
                        oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWrapQuestionPG, question.QuestionID, null, null, null);
                        FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                    }
                    question.FilterType = FilterType;

                    foreach (Answer answer in question.Answers)
                    {
                        FilterType = FilteringTypes.None;
                        answer.ActiveProductGroup = null;

                        // Answers follow the same order as questions: the window-scoped key adds
                        // the question ID and answer ID, then the answer's own group as a
                        // fallback.
                        if (AnswerProductFilterIsActive)
                        {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWindowWrapAnswerPG, WindowSetID, WindowID, wrapping.WrapID, question.QuestionID, answer.ID);
                            FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, answer);
                        }
                        if (AnswerPGsAreActive && FilterType == FilteringTypes.None)
                        {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWrapAnswerPG, answer.ID);
                            FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, answer);
                        }

                        // Rule checks for answers run only under a question that is None or
                        // Include. For any other question result, the answer keeps its
                        // product-group result even when bCPFCheckAnsFilter is set.
                        if ((question.FilterType == FilteringTypes.None || question.FilterType == FilteringTypes.Include ))
                        {
                            if (bCPFCheckAnsFilter)
                            {
                                // The answer rule key is built from both the question ID and the
                                // answer ID.
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWrapQuestionAnswerCPF, question.QuestionID, answer.ID, null, null);
                                FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                            }
                        }
                        answer.FilterType = FilterType;
                    }
                }
            }

        }



        /// <summary>
        /// Sets FilterType on the window's dimensions and their answers, on its questions and
        /// answers, and on every grille app and grille pattern. It then hands each grille's
        /// questions to LoadGrilleQuestionProductGroups. The key comes from the caller and is
        /// rewritten by every SetData, so the caller's object holds the last key used when this
        /// returns.
        /// </summary>
        internal static void LoadWindowProductGroups(AWindow window, int WSID, bool bUseProductGroups,
            ProductGroupKey oProductGroupKey, LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes,
            clsProductGroupsHelper ProductGroupHelper, Hashtable ProductGroups,
            Guid ClientID, string BizSegmentCode, int currentBrandID, CentralizedProductFilterRuleSet cpfRuleSets)
        {
            // Dimension Level
            bool DimProductFilterIsActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 22), UsedProductGroupObjectFilterTypes);     // Window Dimension Product Filter flag
            // Each pair below gives a window-scoped filter flag and an object product-group flag
            // for one level. All are false when bUseProductGroups is false.
            bool DimPGsAreActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 13), UsedProductGroupObjectFilterTypes);        // Dimension Product Group flag
            // Dimension Answer Level
            bool DimAnswerProductFilterIsActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 23), UsedProductGroupObjectFilterTypes);  // Window Dimension Answer Product Filter flag
            bool DimAnswerPGsAreActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 14), UsedProductGroupObjectFilterTypes);   // Dimension Answer Product Group flag
            // Question Level
            bool QuestionProductFilterIsActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 24), UsedProductGroupObjectFilterTypes);    // Window Question Product Filter flag
            bool QuestionPGsAreActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 3), UsedProductGroupObjectFilterTypes);      // Question Product Group flag
            // Answer Level
            bool AnswerProductFilterIsActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 25), UsedProductGroupObjectFilterTypes);    // Window Answer Product Filter flag
            bool AnswerPGsAreActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 4), UsedProductGroupObjectFilterTypes);      // Answer Product Group flag
            // Attribute Level
            bool GrilleAppProductFilterIsActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 29), UsedProductGroupObjectFilterTypes);   // Window Attribute Product Filter flag
            bool GrilleAppPGsAreActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 2), UsedProductGroupObjectFilterTypes);     // Attribute Product Group flag
            // Claim Pattern Level
            bool GrillePatternProductFilterIsActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(((long)1) << 32), UsedProductGroupObjectFilterTypes);   // Window Claim Pattern Product Filter flag
            bool GrillePatternPGsAreActive = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 1), UsedProductGroupObjectFilterTypes);     // Claim Pattern Product Group flag
            // Centralized Product Filter Rules
            bool bCPFCheckAnsFilter     = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(((long)1) << 45), cpfRuleSets.UsedFilterTypes);
            bool bCPFCheckQuestFilter   = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 3), cpfRuleSets.UsedFilterTypes);
            // The rule flags are tested against cpfRuleSets.UsedFilterTypes, not the product-group
            // flags, so rules can apply while bUseProductGroups is false.
            bool bCPFCheckDimFilter     = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 13), cpfRuleSets.UsedFilterTypes);
            bool bCPFCheckDimAnsFilter  = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 14), cpfRuleSets.UsedFilterTypes);
            // Bit 59 needs the long cast for the same reason as bit 45 above.
            bool bCPFCheckGridAppFilter     = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(((long)1) << 59), cpfRuleSets.UsedFilterTypes);
            bool bCPFCheckGridAppIDFilter  = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 10), cpfRuleSets.UsedFilterTypes);
            bool bCPFCheckGridPatternFilter = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 7), cpfRuleSets.UsedFilterTypes);
            bool bCPFCheckGridPatternIDFilter = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((LinkedObjectsForProductGroupsFlags)(1 << 8), cpfRuleSets.UsedFilterTypes);


            // Non-short-circuit ORs are harmless here because all operands are already computed
            // bools. The result is true if any rule check at any level can run.
            bool bCheckPgsCPFRuleFlag = bCPFCheckAnsFilter | bCPFCheckQuestFilter |
                                        bCPFCheckDimFilter | bCPFCheckDimAnsFilter |
                                        bCPFCheckGridAppFilter | bCPFCheckGridAppIDFilter |
                                        bCPFCheckGridPatternFilter | bCPFCheckGridPatternIDFilter;
            
            FilteringTypes FilterType;
            // The initial value is never read: each of its four uses first assigns it from the
            // relevant parent or prior result.
            bool bCPFFlagValidforCheck = true;
            // First try to get Dimension Level Product Groups
            if (bCheckPgsCPFRuleFlag)
                BuildProductFilterRulesHash(ref cpfRuleSets, ref oProductGroupKey);

            // Dimension Loop
            foreach (Dimension currentdimension in window.Dimensions)
            {
                // Dimensions use the same three-step order as questions: window-scoped filter,
                // then the dimension's own group if still None, then a rule result that overrides
                // both.
                FilterType = FilteringTypes.None;
                // Cleared before the lookups, which receive the dimension object itself.
                currentdimension.ActiveProductGroup = null;

                if (DimProductFilterIsActive)
                {
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWindowDimensionPG, WSID, window.WID,
                        currentdimension.DimensionID);
                    FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, currentdimension);
                }
                if (DimPGsAreActive && FilterType == FilteringTypes.None)
                {
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSADimensionPG, currentdimension.DimensionID);
                    FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, currentdimension);
                }

                if (bCPFCheckDimFilter)
                {
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSADimensionPG, currentdimension.DimensionID, null, null, null);
                    // The rule result replaces the product-group result rather than combining with
                    // it.
                    FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                }
                currentdimension.FilterType = FilterType;

                // Answer Loop under Dimension
                foreach (Answer currentanswer in currentdimension.Answers)
                {
                    FilterType = FilteringTypes.None;
                    currentanswer.ActiveProductGroup = null;

                    if (DimAnswerProductFilterIsActive)
                    {
                        oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWindowDimensionAnswerPG, WSID, window.WID, currentdimension.DimensionID, currentanswer.ID);
                        FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, currentanswer);
                    }
                    if (DimAnswerPGsAreActive && FilterType == FilteringTypes.None)
                    {
                        oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSADimensionAnswerPG, currentanswer.ID);
                        FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, currentanswer);
                    }

                    // Answers under a dimension whose result is neither None nor Include skip the
                    // rule check and keep their product-group result.
                    bCPFFlagValidforCheck = (currentdimension.FilterType == FilteringTypes.None || currentdimension.FilterType == FilteringTypes.Include);
                    if (bCPFCheckDimAnsFilter && bCPFFlagValidforCheck)
                    {
                        // The rule key pairs the dimension ID with the answer ID.
                        oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSADimensionAnswerPG, currentdimension.DimensionID, currentanswer.ID, null, null);
                        FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                    }

                    currentanswer.FilterType = FilterType;
                }                
            }

            // Question level 
            foreach (QuestionGroup questiongroup in window.QuestionGroups)
            {
                // Questions in every question group follow the same precedence as dimensions, with
                // window-scoped keys that add window set and window IDs.
                foreach (Question question in questiongroup.Questions)
                {
                    FilterType = FilteringTypes.None;
                    question.ActiveProductGroup = null;

                    if (QuestionProductFilterIsActive)
                    {
                        oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWindowQuestionPG, WSID, window.WID, question.QuestionID);
                        FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, question);
                    }
                    if (QuestionPGsAreActive && FilterType == FilteringTypes.None)
                    {
                        oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAQuestionPG, question.QuestionID);
                        FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, question);
                    }

                    if (bCPFCheckQuestFilter)
                    {
                        // The rule key here reuses the plain question key type with only the
                        // question ID.
                        oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAQuestionPG, question.QuestionID);
                        FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                    }
                    question.FilterType = FilterType;

                    // Answer Loop
                    foreach (Answer answer in question.Answers)
                    {
                        FilterType = FilteringTypes.None;
                        answer.ActiveProductGroup = null;

                        if (AnswerProductFilterIsActive)
                        {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWindowAnswerPG, WSID, window.WID, question.QuestionID, answer.ID);
                            FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, answer);
                        }
                        if (AnswerPGsAreActive && FilterType == FilteringTypes.None)
                        {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAAnswerPG, answer.ID);
                            FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, answer);
                        }

                        // As with dimension answers, the answer rule applies only when the parent
                        // question is None or Include.
                        bCPFFlagValidforCheck = (question.FilterType == FilteringTypes.None || question.FilterType == FilteringTypes.Include);
                        if (bCPFCheckAnsFilter && bCPFFlagValidforCheck)
                        {
                            // The answer rule key pairs question ID and answer ID.
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAQuestionAnswerCPF, question.QuestionID, answer.ID, null, null);
                            FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                        }

                        answer.FilterType = FilterType;
                    }
                }
            }            

            // Next, try to get Attribute and Claim Pattern Level Product Groups            
            foreach (AGrilleApp grilleApp in window.AllGrilleApps)
            {
                // Each grille app gets up to four steps: a window-scoped filter, then its own
                // group if still None, then a general attribute rule, then an ID-specific rule.
                FilterType = FilteringTypes.None;
                grilleApp.ActiveProductGroup = null;

                if (GrilleAppProductFilterIsActive)
                {
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWindowAttributePG, WSID, window.WID, grilleApp.GAI);
                    FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, grilleApp);
                }
                if (GrilleAppPGsAreActive && FilterType == FilteringTypes.None)
                {
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAAttributePG, grilleApp.GAI);
                    FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, grilleApp);
                }

                if (bCPFCheckGridAppFilter)
                {
                    // This rule key carries no grille app ID, so the same key is used for every
                    // grille app in the loop.
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAAttributeCPF, null, null, null, null);
                    FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                }

                // The ID-specific rule is gated on the app's own result so far, not on a parent.
                // For example, an Exclude from the general rule or from a product group skips it.
                bCPFFlagValidforCheck = (FilterType == FilteringTypes.None || FilterType == FilteringTypes.Include );
                if (bCPFCheckGridAppIDFilter && bCPFFlagValidforCheck)
                {
                    // This key places the grille app's GAI in the last slot of the key data.
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAAttributeIDCPF, null, null, null, grilleApp.GAI);
                    FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                }
                // Stored before the grille questions are loaded because it is passed to
                // LoadGrilleQuestionProductGroups as the parent result.
                grilleApp.FilterType = FilterType;               

                // Grille app questions get the rule set and the app's result, with the boolean
                // argument true.
                LoadGrilleQuestionProductGroups(grilleApp.Questions, window.WID, WSID, grilleApp.GAI, true, bUseProductGroups, oProductGroupKey,
                    ProductGroupHelper, UsedProductGroupObjectFilterTypes, ProductGroups, ClientID, BizSegmentCode, cpfRuleSets, grilleApp.FilterType);                
            }

            foreach (AGrillePattern grillePattern in window.AllGrillePatterns)
            {
                // Grille patterns follow the same four steps as grille apps, keyed by GPI.
                FilterType = FilteringTypes.None;
                grillePattern.ActiveProductGroup = null;

                if (GrillePatternProductFilterIsActive)
                {
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAWindowClaimPatternPG, WSID, window.WID,
                        grillePattern.GPI);
                    FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, grillePattern);
                }
                if (GrillePatternPGsAreActive && FilterType == FilteringTypes.None)
                {
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAClaimPatternPG, grillePattern.GPI);
                    FilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BizSegmentCode, grillePattern);
                }

                if (bCPFCheckGridPatternFilter)
                {
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAClaimPatternCPF, null, null, null, null);
                    FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                }

                // Like grille apps, the ID rule depends on the pattern's result so far.
                bCPFFlagValidforCheck = (FilterType == FilteringTypes.None || FilterType == FilteringTypes.Include);
                if (bCPFCheckGridPatternIDFilter && bCPFFlagValidforCheck)
                {
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.VSAClaimPatternIDCPF, null, null, null, grillePattern.GPI);
                    FilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                }

                grillePattern.FilterType = FilterType;

                // Unlike grille apps, pattern questions are loaded with a null rule set, a parent
                // result of None and the boolean argument false.
                LoadGrilleQuestionProductGroups(grillePattern.Questions, window.WID, WSID, grillePattern.GPI, false, bUseProductGroups, oProductGroupKey, ProductGroupHelper, UsedProductGroupObjectFilterTypes, ProductGroups, ClientID, BizSegmentCode, null, FilteringTypes.None);
            }
        }


        #endregion
           

        #region Merge With Template WindowSets Methods

        /// <summary>
        /// Does its work only for VSA window sets on schema version 6 or later that have at least
        /// one template descriptor set: a non-zero series, or a product type, base product type,
        /// shape or product configuration other than None. Otherwise it returns without changes.
        /// The delegate loads each other window set in the combination, and their data is merged
        /// into windowset.
        /// </summary>
        internal static void MergeWithTemplateWindowSets(IDbConnection Connection, bool Remote, AWindowset windowset, int WSID, 
            DBSchemaVersions SchemaVersion, GetWindowSet GetWindowSetDelegate)
        {
            #region Merge Dimension Questions (and Dimensions)

            if ((windowset.ObjectType == WindowObjectTypes.VSA) && ((int)SchemaVersion >= 6) &&
                ((windowset.SeriesID != 0) || (windowset.ProductType != ProductTypes.None) ||
                 (windowset.BaseProductType != ProductTypes.None) || (windowset.Shape != WindowTypes.None) ||
                 (windowset.ProductConfiguration != ProductConfigurations.None)))
            {
                // These two flags gather the flanker call size states seen across all templates,
                // so the final value can be chosen after the loop.
                bool HasEmptyFlankerCallSize = false;
                bool HasOneOrMoreFlankerCallSize = false;
                // The combo is built from the window set's series, product types, shape and
                // configuration. After FillWindowTemplateCombo runs, its WindowSetIDs give the set
                // of window sets to merge from.
                WindowTemplateCombo windowtemplatecombo = new WindowTemplateCombo(windowset.SeriesID, 
                    windowset.ProductType, windowset.Shape, windowset.BaseProductType, windowset.ProductConfiguration);
                //Establish backend series name.
                DataAccessStatic.FillWindowTemplateCombo(windowtemplatecombo, Connection, Remote, SchemaVersion);
                // A null backend name becomes an empty string, so SeriesName is never null after
                // this line.
                windowset.SeriesName = (windowtemplatecombo.SeriesBackendName != null) ? windowtemplatecombo.SeriesBackendName : string.Empty;

                foreach (int TemplateWindowSetID in windowtemplatecombo.WindowSetIDs)
                {
                    // The window set's own ID is skipped, so it is never merged into itself.
                    if (TemplateWindowSetID != WSID)
                    {
                        AWindowset TemplateWindowSet = (AWindowset)GetWindowSetDelegate(TemplateWindowSetID, false);

                        if (TemplateWindowSet != null)
                        {
                            // Layout questions and dimensions come from every template, in the
                            // order that WindowSetIDs lists them.
                            windowset.LayoutQuestions.Merge(TemplateWindowSet.LayoutQuestions);
                            windowset.Dimensions.Merge(TemplateWindowSet.Dimensions);

                            if (TemplateWindowSet.SystemSettings != null)
                            {
                                // SystemSettings is created only when a template brings settings
                                // and the window set has none. Templates with no settings leave it
                                // untouched, even when it is null.
                                if (windowset.SystemSettings == null)
                                    windowset.SystemSettings = new SystemSettingList();
                                windowset.SystemSettings.AddRange(TemplateWindowSet.SystemSettings);
                            }

                            // Any other availability value in a template sets neither flag.
                            if (TemplateWindowSet.FlankerCallSizeAvailability == FlankerCallSizeAvailability.NoSizes)
                                HasEmptyFlankerCallSize = true;
                            else if (TemplateWindowSet.FlankerCallSizeAvailability == FlankerCallSizeAvailability.OneOrMoreSizes)
                                HasOneOrMoreFlankerCallSize = true;
                        }
                    }
                }

                // NoSizes from any template wins over everything. For example, templates giving
                // OneOrMoreSizes and NoSizes yield NoSizes. Otherwise OneOrMoreSizes is applied
                // only if the window set is not already NoSizes. So an own value of NoSizes with
                // only OneOrMoreSizes templates stays NoSizes, and with neither flag set the value
                // is unchanged.
                if (HasEmptyFlankerCallSize == true)
                    windowset.FlankerCallSizeAvailability = FlankerCallSizeAvailability.NoSizes;
                else if ((windowset.FlankerCallSizeAvailability != FlankerCallSizeAvailability.NoSizes) &&
                         (HasOneOrMoreFlankerCallSize == true))
                    windowset.FlankerCallSizeAvailability = FlankerCallSizeAvailability.OneOrMoreSizes;
            }

            #endregion
        }

        #endregion
    }
}
