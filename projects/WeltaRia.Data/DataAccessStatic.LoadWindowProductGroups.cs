/*
 * Assigns product-group filter types to the objects of a loaded wrapping or window, reads the
 * product groups linked to a window set, and merges template window sets into a main window set.
 * Both loading methods first turn the used-filter flags and the centralized rule set into
 * booleans. They then walk the object tree, clearing ActiveProductGroup and filling FilterType on
 * each object. For each object the specific key (window set, window and object IDs) is tried
 * before the plain object key, and an enabled rule-set lookup then replaces that result. A single
 * ProductGroupKey is re-filled before every lookup, so each SetData must stay directly before the
 * lookup that reads it.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Linq;
using WeltaRia;
using WeltaRia.ConstantsConfigs;
using ZALDETIA.Data;
using FENMERO.ParadigmSqlRetry;

namespace WeltaRia.Data
{
	/// <summary>
	/// Handles data access to windows (primarily AWindow and AWindowSet).
	/// </summary>

	internal partial class DataAccessStatic
	{
		/// <summary>
		/// Sets FilterType on every question and answer in the wrapping's question groups, where 0
		/// means no match. An answer's rule-set step runs only when its question ended as
		/// NotFiltered or FilteredByAnswer, so each question's FilterType must be stored before its
		/// answers are visited.
		/// </summary>
		internal static void LoadWrappingProductGroups(int WindowSetID, int WindowID, WeltaRia.AVSAWrapping wrapping, bool bUseProductGroups, CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes, CommonLibrary.ProductGroups.clsProductGroupsHelper ProductGroupHelper, Hashtable ProductGroups, Guid ClientID, string BizSegmentCode, CommonLibrary.CentralizedProductFiltering.CentralizedProductFilterRuleSet cpfRuleSets)
		{
			// Stays null when neither product groups nor rule-set operators are in use. In that
			// case every flag that leads to a SetData call is false, so the loops below only reset
			// the objects.
			CommonLibrary.ProductGroups.ProductGroupKey oPGK = null;
			// Each product-group flag is false whenever bUseProductGroups is false, which skips
			// all helper lookups.
			bool bSignificantQuestion = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.WrappingSignificantQuestionObjectFilter, UsedProductGroupObjectFilterTypes);
			bool bQuestion = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.QuestionObjectFilter, UsedProductGroupObjectFilterTypes);
			bool bSignificantAnswer = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.WrappingSignificantAnswerObjectFilter, UsedProductGroupObjectFilterTypes);
			bool bAnswer = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.AnswerObjectFilter, UsedProductGroupObjectFilterTypes);
			// The rule-set flags do not depend on bUseProductGroups. They need a non-empty
			// cpfRuleSets whose UsedFilterTypes include the tested flag.
			bool bTransformOperator = cpfRuleSets != null && cpfRuleSets.Count > 0 && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.QuestionObjectFilter, cpfRuleSets.UsedFilterTypes);
			bool bVSATransformOperator = cpfRuleSets != null && cpfRuleSets.Count > 0 && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.VSATransformOperator, cpfRuleSets.UsedFilterTypes);

			if (bUseProductGroups || bTransformOperator || bVSATransformOperator)
			{
				oPGK = new CommonLibrary.ProductGroups.ProductGroupKey();

				// The rule hash is built only when it is still empty. An already filled hash is
				// reused as it is.
				if ((bTransformOperator || bVSATransformOperator) && cpfRuleSets.FilterRulesHash.Count == 0)
				{
					cpfRuleSets.BuildFilterRulesHashTable();
				}
			}

			CommonLibrary.ProductGroups.FilteringTypes oFilterType;
			foreach (WeltaRia.QuestionGroup oQuestionGroup in wrapping.QuestionGroups)
			{
				foreach (WeltaRia.Question oQuestion in oQuestionGroup.Questions)
				{
					// Reset for each object, so a result or an active group from an earlier object
					// or load does not survive when no lookup matches.
					oFilterType = 0;
					oQuestion.ActiveProductGroup = null;

					if (bSignificantQuestion)
					{
						oPGK.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WSIDWIDWrappingQuestion, WindowSetID, WindowID, wrapping.WrapID, oQuestion.QuestionID);
						oFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oPGK, ClientID, BizSegmentCode, oQuestion);
					}
					// Fallback: the plain question key is tried only when the significant key was
					// not enabled or returned 0.
					if (bQuestion && oFilterType == 0)
					{
						oPGK.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WrappingQuestion, oQuestion.QuestionID);
						oFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oPGK, ClientID, BizSegmentCode, oQuestion);
					}
					// This step is not gated on oFilterType. When enabled, the rule-set result
					// replaces whatever the product-group lookups found, including a non-zero one.
					if (bTransformOperator)
					{
						oPGK.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WrappingQuestion, oQuestion.QuestionID, null, null, null);
						oFilterType = cpfRuleSets.DetermineObjectRuleFilterType(oPGK);
					}

					// Must be stored before the answer loop, which reads it to decide whether the
					// rule-set step applies.
					oQuestion.FilterType = oFilterType;

					foreach (WeltaRia.Answer oAnswer in oQuestion.Answers)
					{
						oFilterType = 0;
						oAnswer.ActiveProductGroup = null;

						if (bSignificantAnswer)
						{
							oPGK.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WSIDWIDWrappingQuestionAnswer, WindowSetID, WindowID, wrapping.WrapID, oQuestion.QuestionID, oAnswer.ID);
							oFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oPGK, ClientID, BizSegmentCode, oAnswer);
						}
						if (bAnswer && oFilterType == 0)
						{
							oPGK.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.Answer, oAnswer.ID);
							oFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oPGK, ClientID, BizSegmentCode, oAnswer);
						}
						// Example: a question stored as FilteredByAnswer lets each of its answers
						// take the rule-set result. For a question of any other stored type, the
						// answer keeps its product-group result.
						if ((oQuestion.FilterType == CommonLibrary.ProductGroups.FilteringTypes.NotFiltered || oQuestion.FilterType == CommonLibrary.ProductGroups.FilteringTypes.FilteredByAnswer) && bVSATransformOperator)
						{
							oPGK.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WrappingQuestionAnswer, oQuestion.QuestionID, oAnswer.ID, null, null);
							oFilterType = cpfRuleSets.DetermineObjectRuleFilterType(oPGK);
						}

						oAnswer.FilterType = oFilterType;
					}
				}
			}
		}

		/// <summary>
		/// Applies the same scheme to a window's dimensions, questions, grille apps and grille
		/// patterns, taking flags, rule set and lookups from DataAccess. oProductGroupKey is passed
		/// by ref into BuildProductFilterRulesHash, so the instance used by the loops and handed to
		/// LoadGrilleQuestionProductGroups can differ from the caller's.
		/// </summary>
		internal static void LoadWindowProductGroups(WeltaRia.AWindow window, int WSID, bool bUseProductGroups, CommonLibrary.ProductGroups.ProductGroupKey oProductGroupKey, IInternalDataAccess DataAccess)
		{
			// Every product-group flag requires bUseProductGroups and tests one flag against
			// DataAccess.UsedProductGroupObjectFilterTypes.
			bool bDimension = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.DimensionObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bSignificantDimension = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.SignificantDimensionObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bDimensionAnswer = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.DimensionAnswerObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bSignificantDimensionAnswer = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.SignificantDimensionAnswerObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bQuestion = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.WindowQuestionObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bSignificantQuestion = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.SignificantWindowQuestionObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bAnswer = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.WindowAnswerObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bSignificantAnswer = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.SignificantWindowAnswerObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bVisualEditor = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.GridAnswerObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bSignificantProductVisualEditor = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.WindowSignificantGridAnswerObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bCombination = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.CombinationObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			bool bSignificantProductCombination = bUseProductGroups && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.WindowSignificantGridPatternObjectFilter, DataAccess.UsedProductGroupObjectFilterTypes);
			// These flags test DataAccess.CPFRs.UsedFilterTypes instead and are false when CPFRs
			// is null or empty. Each variable means the flag in its own initializer; for example,
			// bQuestionTransform tests SignificantWindowQuestionObjectFilter.
			bool bQuestionTransformOperator = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.WindowQuestionTransformOperator, DataAccess.CPFRs.UsedFilterTypes);
			bool bQuestionTransform = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.SignificantWindowQuestionObjectFilter, DataAccess.CPFRs.UsedFilterTypes);
			bool bTransformOperator = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.SignificantDimensionObjectFilter, DataAccess.CPFRs.UsedFilterTypes);
			bool bVSATransformOperator = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.SignificantDimensionAnswerObjectFilter, DataAccess.CPFRs.UsedFilterTypes);
			bool bVisualEditorTransform = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.WindowSetSettings, DataAccess.CPFRs.UsedFilterTypes);
			bool bGlobal = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.GlobalObjectFilter, DataAccess.CPFRs.UsedFilterTypes);
			bool bCombinationTransform = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.CombinationSettings, DataAccess.CPFRs.UsedFilterTypes);
			bool bCombinationGlobal = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && CommonLibrary.ProductGroups.LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(CommonLibrary.ProductGroups.LinkedObjectsForProductGroupsFlags.CombinationGlobalObjectFilter, DataAccess.CPFRs.UsedFilterTypes);

			// The non-short-circuit | only combines plain bools. The result is true when any
			// rule-set step below can run.
			bool bVisualEditorLevelPGs = bQuestionTransformOperator
									   | bQuestionTransform
									   | bTransformOperator
									   | bVSATransformOperator
									   | bVisualEditorTransform
									   | bGlobal
									   | bCombinationTransform
									   | bCombinationGlobal;

			CommonLibrary.ProductGroups.FilteringTypes oFilterType;
			// Recomputed before every read, so the initial value is never used.
			bool isFilteredOrTransformed = true;

			// Prepares the rule lookup once, before any DetermineObjectRuleFilterType call below,
			// whenever at least one rule-set flag is set.
			if (bVisualEditorLevelPGs)
			{
				 BuildProductFilterRulesHash(DataAccess.CPFRs, ref oProductGroupKey);
			}

			foreach (WeltaRia.Dimension oDimension in window.Dimensions)
			{
				oFilterType = 0;
				oDimension.ActiveProductGroup = null;

				// For dimensions the window-set-and-window key comes first. The plain Dimension
				// key is used only when that lookup returns 0.
				if (bDimension)
				{
					oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WSIDWIDDimension, WSID, window.WID, oDimension.DimensionID);
					oFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, oDimension);
				}
				if (bSignificantDimension && oFilterType == 0)
				{
					oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.Dimension, oDimension.DimensionID);
					oFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, oDimension);
				}

				// When enabled, this replaces the dimension's product-group result, as the other
				// transform steps do.
				if (bTransformOperator)
				{
					oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.Dimension, oDimension.DimensionID, null, null, null);
					oFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
				}

				oDimension.FilterType = oFilterType;

				foreach (WeltaRia.Answer oAnswer in oDimension.Answers)
				{
					oFilterType = 0;
					oAnswer.ActiveProductGroup = null;

					if (bDimensionAnswer)
					{
						oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WSIDWIDDimensionAnswer, WSID, window.WID, oDimension.DimensionID, oAnswer.ID);
						oFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, oAnswer);
					}
					if (bSignificantDimensionAnswer && oFilterType == 0)
					{
						oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.DimensionAnswer, oAnswer.ID);
						oFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, oAnswer);
					}

					// Uses the parent dimension's stored type, so the value is the same for every
					// answer of one dimension.
					isFilteredOrTransformed = oDimension.FilterType == CommonLibrary.ProductGroups.FilteringTypes.NotFiltered || oDimension.FilterType == CommonLibrary.ProductGroups.FilteringTypes.FilteredByAnswer;

					if (bVSATransformOperator & isFilteredOrTransformed)
					{
						// This DimensionAnswer key carries both the dimension ID and the answer
						// ID. The product-group DimensionAnswer key above carries only the answer
						// ID.
						oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.DimensionAnswer, oDimension.DimensionID, oAnswer.ID, null, null);
						oFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
					}
					
					oAnswer.FilterType = oFilterType;
				}
			}

			CommonLibrary.ProductGroups.FilteringTypes filterType;

			// Entries are enumerated as object and cast, so an entry that is not a QuestionGroup
			// throws InvalidCastException.
			foreach (object oQuestionGroup in window.QuestionGroups)
			{
				foreach (WeltaRia.Question oQuestion in ((WeltaRia.QuestionGroup)oQuestionGroup).Questions)
				{
					filterType = 0;
					oQuestion.ActiveProductGroup = null;

					if (bQuestion)
					{
						oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WSIDWIDQuestion, WSID, window.WID, oQuestion.QuestionID);
						filterType = GetObjectFilterType(DataAccess, oProductGroupKey, oQuestion);
					}
					if (bSignificantQuestion && filterType == 0)
					{
						oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.Question, oQuestion.QuestionID);
						filterType = GetObjectFilterType(DataAccess, oProductGroupKey, oQuestion);
					}
					// When enabled, the rule-set result replaces the question's result. It is
					// looked up with the same plain Question key as the fallback.
					if (bQuestionTransform)
					{
						oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.Question, oQuestion.QuestionID);
						filterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
					}

					oQuestion.FilterType = filterType;

					foreach (WeltaRia.Answer oAnswer in oQuestion.Answers)
					{
						filterType = 0;
						oAnswer.ActiveProductGroup = null;

						if (bAnswer)
						{
							oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WSIDWIDQuestionAnswer, WSID, window.WID, oQuestion.QuestionID, oAnswer.ID);
							filterType = GetObjectFilterType(DataAccess, oProductGroupKey, oAnswer);
						}
						if (bSignificantAnswer && filterType == 0)
						{
							oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.QuestionAnswer, oAnswer.ID);
							filterType = GetObjectFilterType(DataAccess, oProductGroupKey, oAnswer);
						}

						// As with dimensions, the answer's rule step depends on the parent
						// question's stored type.
						isFilteredOrTransformed = oQuestion.FilterType == CommonLibrary.ProductGroups.FilteringTypes.NotFiltered || oQuestion.FilterType == CommonLibrary.ProductGroups.FilteringTypes.FilteredByAnswer;

						if (bQuestionTransformOperator & isFilteredOrTransformed) 
						{
							oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WindowQuestionAnswer, oQuestion.QuestionID, oAnswer.ID, null, null);
							filterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
						}
						
						oAnswer.FilterType = filterType;
					}
				}
			}

			// Unlike answers, grille apps gate their Global rule step on their own current result,
			// not on a parent's.
			foreach (WeltaRia.AGrilleApp oGrille in window.AllGrilleApps)
			{
				filterType = 0;
				oGrille.ActiveProductGroup = null;

				if (bVisualEditor)
				{
					oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WSIDWIDGA, WSID, window.WID, oGrille.GAI);
					filterType = GetObjectFilterType(DataAccess, oProductGroupKey, oGrille);
				}
				if (bSignificantProductVisualEditor && filterType == 0)
				{
					oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.GridAnswer, oGrille.GAI);
					filterType = GetObjectFilterType(DataAccess, oProductGroupKey, oGrille);
				}

				// The WindowSetSettings key carries no object IDs, so this lookup uses the same
				// key contents for every grille app.
				if (bVisualEditorTransform)
				{
					oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WindowSetSettings, null, null, null, null);
					filterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
				}

				// Checked after the settings rule step. Example: if that step yields
				// FilteredByAnswer, the Global rule keyed by the grille's GAI then sets the final
				// type; if it yields any other type, the type stays.
				isFilteredOrTransformed = filterType == CommonLibrary.ProductGroups.FilteringTypes.NotFiltered || filterType == CommonLibrary.ProductGroups.FilteringTypes.FilteredByAnswer;

				if (isFilteredOrTransformed && bGlobal)
				{
					oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.Global, null, null, null, oGrille.GAI);
					filterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
				}

				oGrille.FilterType = filterType;

				// Passes true together with the grille's final FilterType, so this call must
				// follow the assignment above.
				LoadGrilleQuestionProductGroups(oGrille.Questions, window.WID, WSID, oGrille.GAI, true , bUseProductGroups, oProductGroupKey, DataAccess, oGrille.FilterType);
			}

			// Patterns follow the same two-stage rule logic as grille apps, using the
			// CombinationSettings key and then the CombinationGlobal key with GPI.
			foreach (object opattern in window.AllGrillePatterns)
			{
				oFilterType = 0;
				((WeltaRia.AGrillePattern)(opattern)).ActiveProductGroup = null;

				if (bCombination)
				{
					oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WSIDWIDGP, WSID, window.WID, ((WeltaRia.AGrillePattern)(opattern)).GPI);
					oFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, (WeltaRia.AGrillePattern)(opattern));
				}
				if (bSignificantProductCombination && oFilterType == 0)
				{
					oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.GridPattern, ((WeltaRia.AGrillePattern)(opattern)).GPI);
					oFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, (WeltaRia.AGrillePattern)(opattern));
				}

				if (bCombinationTransform)
				{
					oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.CombinationSettings, null, null, null, null);
					oFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
				}

				isFilteredOrTransformed = oFilterType == CommonLibrary.ProductGroups.FilteringTypes.NotFiltered || oFilterType == CommonLibrary.ProductGroups.FilteringTypes.FilteredByAnswer;

				if (isFilteredOrTransformed && bCombinationGlobal)
				{
					oProductGroupKey.SetData(CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.CombinationGlobal, null, null, null, ((WeltaRia.AGrillePattern)(opattern)).GPI);
					oFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
				}

				((WeltaRia.AGrillePattern)(opattern)).FilterType = oFilterType;

				// Patterns pass false and 0 as the parent type, where grille apps pass true and
				// their own FilterType.
				LoadGrilleQuestionProductGroups(((WeltaRia.AGrillePattern)(opattern)).Questions, window.WID, WSID, ((WeltaRia.AGrillePattern)(opattern)).GPI, false, bUseProductGroups, oProductGroupKey, DataAccess, 0);
			}
		}

		/// <summary>
		/// Returns names of product groups linked directly to the window set. Only when there are
		/// none does it return the groups of the first tree ID, in treeIDs order, that has any.
		/// Example: treeIDs {5, 9} with links only for 9 returns 9's names, and any window-set link
		/// makes the tree rows irrelevant. treeIDs must not be null because its Length is read. The
		/// tree case returns the list held in the map itself.
		/// </summary>
		public static List<string> GetAssociatedProductGroups(int wsid, int[] treeIDs, OnDemandConnection connection, CommonLibrary.DataProviderType? providerType)
		{
			List<string> assocProductGroups = new List<string>();

			//keep a treeID => product group mapping
			Dictionary<int, List<string>> treeIDMap = new Dictionary<int, List<string>>();

			StringBuilder sql = new StringBuilder();
			// Columns are read by position below (0 ObjectIDInt, 1 Name, 2 LinkType), so the
			// SELECT order must be kept.
			sql.Append("SELECT PGL.ObjectIDInt, PG.Name, PGL.LinkType FROM ProductGroupLinks PGL").AppendWithNoLock(providerType).AppendLine();
			sql.Append("INNER JOIN ProductGroups PG").AppendWithNoLock(providerType).AppendLine(" ON PG.ID = PGL.ProductGroupID");
			// Only integers are appended into the SQL text: the enum values, wsid and the tree
			// IDs.
			sql.Append("WHERE ( PGL.LinkType = ").Append((int)CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WindowSetID).Append(" AND PGL.ObjectIDInt = ").Append(wsid).AppendLine(")");

			// With no tree IDs the OR clause is left out, because IN () with an empty list is not
			// valid SQL.
			if (treeIDs.Length != 0)
			{
				sql.Append("OR (PGL.LinkType = ").Append((int)CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.TreeID).Append(" AND PGL.ObjectIDInt IN ( ").
					Append(string.Join(",", treeIDs)).
					Append("))");
			}

			using (IDbCommand command = connection.Connection.CreateCommand())
			{
				command.CommandText = sql.ToString();
				using (IDataReader reader = command.ExecuteReader())
				{
					while (reader.Read())
					{
						string pg = reader[1].ToString();

						// Window-set rows go straight into the result. Every other row, which here
						// can only be a TreeID link, is grouped under its ObjectIDInt.
						if (Convert.ToInt32(reader[2]) == (int)CommonLibrary.ProductGroups.LinkedObjectsForProductGroups.WindowSetID)
						{
							assocProductGroups.Add(pg);
						}
						else
						{
							int treeID = Convert.ToInt32(reader[0]);
							AddGroupedItem(treeIDMap, treeID, pg);
						}
					}
				}
			}

			//if we found none for the wsid, look it up by tree ID
			if (assocProductGroups.Count == 0)
			{
				// Iterating treeIDs rather than the dictionary makes the caller's order the
				// priority.
				foreach (int treeID in treeIDs)
				{
					if (treeIDMap.ContainsKey(treeID))
					{
						assocProductGroups = treeIDMap[treeID];
						break;
					}
				}
			}

			return assocProductGroups;
		}

		//merges template window sets into one window set
		internal static void MergeWithTemplateWindowSets(System.Data.IDbConnection Connection, bool Remote, AWindowset windowset, int WSID, DBSchemaVersions SchemaVersion, GetWindowSet GetWindowSetDelegate)
		{
			//only main windowsets may merge (ie: not GA's)
			if (windowset.ObjectType != WindowObjectTypes.MainWindow)
				return;

			//templates available only in v6+
			if ((int)SchemaVersion < (int)DBSchemaVersions.Version6)
				return;

			//skip out if the window set isn't using series or the new window type properties
			if (windowset.SeriesID == 0 && 
				windowset.ProductType == ProductTypes.None && 
				windowset.BaseProductType == ProductTypes.None && 
				windowset.Shape == WindowTypes.None && 
				windowset.ProductConfiguration == ProductConfigurations.None)
				return;

			// allVarDim records that at least one merged template had None availability;
			// someVarDim records that at least one had Some.
			bool someVarDim = false, allVarDim = false;

			//get the template combos
			WindowTemplateCombo combo = new WindowTemplateCombo(windowset.SeriesID, windowset.ProductType, windowset.Shape, windowset.BaseProductType, windowset.ProductConfiguration);
			// The combo's WindowSetIDs and SeriesBackendName are read after this call.
			FillWindowTemplateCombo(combo, Connection, Remote, SchemaVersion);
			// Set to empty rather than null when there is no backend name, and set even if no
			// template ends up merged.
			windowset.SeriesName = combo.SeriesBackendName ?? string.Empty;

			//get the windowsets in the combo and merge each into the actual windowset
			foreach (int templateWindowSetId in combo.WindowSetIDs)
			{
				// The window set's own ID is skipped, so it is never merged into itself.
				if (templateWindowSetId != WSID)
				{
					AWindowset templateWindowSet = (AWindowset)GetWindowSetDelegate(templateWindowSetId, false);
					// A template the delegate returns as null is skipped without affecting the
					// availability flags.
					if (templateWindowSet != null)
					{
						// Template layout questions and dimensions are merged into the window
						// set's own collections. Any duplicate handling is left to Merge.
						windowset.LayoutQuestions.Merge(templateWindowSet.LayoutQuestions);
						windowset.Dimensions.Merge(templateWindowSet.Dimensions);
						//handle settings separately
						if (templateWindowSet.SystemSettings != null)
						{
							// Created on demand, so a window set without settings can still
							// receive template settings, which are appended.
							if (windowset.SystemSettings == null)
								windowset.SystemSettings = new SystemSettingList();
							windowset.SystemSettings.AddRange(templateWindowSet.SystemSettings);
						}

						// A template's availability only raises a flag here. The window set's own
						// value is changed once, after the loop.
						if (templateWindowSet.FlankerCallSizeAvailability == FlankerCallSizeAvailability.None)
							allVarDim = true;
						else if (templateWindowSet.FlankerCallSizeAvailability == FlankerCallSizeAvailability.Some)
							someVarDim = true;
					}
				}
			}

			// None from any template wins. Otherwise Some applies only if a template had Some and
			// the window set itself is not None, so a None window set stays None. With no flag
			// raised, the value is unchanged.
			if (allVarDim)
				windowset.FlankerCallSizeAvailability = FlankerCallSizeAvailability.None;
			else if (windowset.FlankerCallSizeAvailability != FlankerCallSizeAvailability.None)
			{
				if (someVarDim)
					windowset.FlankerCallSizeAvailability = FlankerCallSizeAvailability.Some;
			}
		}
    }
}
