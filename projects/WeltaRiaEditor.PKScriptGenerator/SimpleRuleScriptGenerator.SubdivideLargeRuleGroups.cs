using WeltaRiaEditor;
using ZALDETIA.Versioning;
using System;
using System.Collections.Generic;
using System.Text;

namespace WeltaRiaEditor.PKScriptGenerator
{
	partial class SimpleRuleScriptGenerator
	{
		/// <summary>
		/// Works in place on rules. Children are subdivided first so each child group already fits,
		/// then repeated passes pack consecutive rules into runs that fit
		/// TargetLinesPerGeneratedSubroutine. Example with target 100 and estimates [60,50,30,80]:
		/// run [0] (60+50 exceeds 100), run [1,2] (80), run [3]. Each becomes a new group unless it
		/// is the last run and still fits, giving 3 entries instead of 4. The loop ends because a
		/// pass is only repeated after it has reduced the entry count.
		/// </summary>
		private void SubdivideLargeRuleGroups(RuleDefinitionList rules, RuleDefinition parentGroup)
		{
			// First, do a recursive call on all child rules that are also groups.  Once this completes,
			// all of the child groups will have all be within their subdivision sizes (and we won't have
			// to worry about subdividing them).
			foreach (RuleDefinition rd in rules)
			{
				// Only rules that have subrules are recursed into. rd is passed as the parent so
				// groups created inside it take its PriceModType.
				if (rd.SubRules.Count > 0)
				{
					SubdivideLargeRuleGroups(rd.SubRules, rd);
				}
			}

			// Tally the total number of lines of script that are needed for all the rules.
			// We will use this below to quickly test exit any conditions below that indicate
			// the group subdivion is not necessary.
			int overallScriptLines = 0;
			// Kept parallel to rules by index. It is swapped for the new list together with rules,
			// so the two stay aligned on every pass.
			List<int> scriptLinesEstimate = new List<int>(rules.Count);
			foreach (RuleDefinition rd in rules)
			{
				int estimate = rd.EstimateLinesOfScript();
				scriptLinesEstimate.Add(estimate);
				overallScriptLines += estimate;
			}
			// Quick exit: a single rule, or a total already within the target, needs no
			// subdivision and the list is left unchanged.
			bool anySubdivided = rules.Count > 1 && overallScriptLines > Options.TargetLinesPerGeneratedSubroutine;
			while (anySubdivided)
			{
				List<RuleDefinition> newRules = new List<RuleDefinition>();
				List<int> newScriptLinesEstimate = new List<int>();
				int estimateCount = 0;
				int nextIndex;
				// nextIndex is set inside the body, so each iteration jumps past the whole run it
				// consumed.
				for (int i = 0; i < rules.Count; i = nextIndex)
				{
					// Determine a subdivision of subsquent rules that are under the lines limit to create into a group
					int estimate = scriptLinesEstimate[i];
					nextIndex = i + 1;
					// The rule at i is always taken, even if it alone exceeds the target, so every
					// run holds at least one rule. Later rules join only while the running sum
					// stays at or below the target.
					while (nextIndex < rules.Count && estimate + scriptLinesEstimate[nextIndex] <= Options.TargetLinesPerGeneratedSubroutine)
					{
						estimate += scriptLinesEstimate[nextIndex];
						nextIndex++;
					}
					int rulesFromCurIdx = nextIndex - i;
					// Only the final run may be left ungrouped, and only when the lines already
					// accumulated in this pass plus the run still fit the target. Its rules are
					// then copied as they are, with their original estimates.
					if (nextIndex >= rules.Count && estimateCount + estimate <= Options.TargetLinesPerGeneratedSubroutine)
					{
						// This is the last subdivision of rules and it fits on the current group.  Just add it to the
						// current group and sum the estimate.
						newRules.AddRange(rules.GetRange(i, rulesFromCurIdx));
						newScriptLinesEstimate.AddRange(scriptLinesEstimate.GetRange(i, rulesFromCurIdx));
						estimateCount += estimate;
						continue;
					}
					else
					{
						// This subset of rules needs to be subdivided into a new group.
						RuleDefinition newGroup = CreateGroupForRules(rules.GetRange(i, rulesFromCurIdx), parentGroup);
						newRules.Add(newGroup);
						// The new group's estimate is taken from the group itself rather than from
						// the run's sum, so later passes count whatever the group adds on top of
						// its children.
						int estimateOfNewGroup = newGroup.EstimateLinesOfScript();
						newScriptLinesEstimate.Add(estimateOfNewGroup);
						estimateCount += estimateOfNewGroup;
					}
				}
				// Fewer entries means at least one run merged two or more rules. If every run held
				// a single rule, the count is unchanged, the wrappers built in this pass are
				// dropped, and rules keeps its previous contents.
				if (newRules.Count < rules.Count)
				{
					// The rules were modified with a subdivision.
					// Remove all of the children of the rules list and replace them with the modified rules.
					rules.Clear();
					// The same list object is cleared and refilled, so the parent's SubRules
					// reference sees the result.
					rules.AddRange(newRules);
					scriptLinesEstimate = newScriptLinesEstimate;
					anySubdivided = rules.Count > 1 && estimateCount > Options.TargetLinesPerGeneratedSubroutine;
				}
				else
				{
					// No rules were modified with a subdivision.  All of the rules from this point 
					// forward (until we reach the first autgenerated group) are under the size limit of
					// a group.
					anySubdivided = false;
				}
			}
		}

		/// <summary>
		/// Walks backwards so removing and inserting at index i never shifts entries still to be
		/// visited. Each group's children are flattened before the group itself is tested, so
		/// content spliced upward is already flat and does not need revisiting.
		/// </summary>
		private void FlattenUnconditionalGroups(RuleDefinitionList rules)
		{
			for (int i = rules.Count - 1; i >= 0; i--)
			{
				RuleDefinition rd = rules[i];
				if (rd.IsGroup)
				{
					FlattenUnconditionalGroups(rd.SubRules);
					// A group with no ConditionInformation is replaced by its subrules at its own
					// position, which preserves their order in the parent list.
					if (rd.ConditionInformation == null)
					{
						// rd is a group and it is a group that 
						// doesn't have any conditions to test for its 
						// execution. We will "flatten" the group out by
						// just copying its contents up to its parent's list
						// and completely removing the "unconditional" group.
						rules.RemoveAt(i);
						rules.InsertRange(i, rd.SubRules);
					}
				}
			}
		}

		/// <summary>
		/// Throws ArgumentException for a null or empty children list. Identity and ordering fields
		/// are copied from the first child. PriceModType comes from the parent, or the enum default
		/// when there is no parent. RuleID takes the current NextAutoGeneratedGroupID and then
		/// moves the counter down by one, so consecutive groups get descending IDs. The group holds
		/// the same child objects that were passed in.
		/// </summary>
		protected RuleDefinition CreateGroupForRules(List<RuleDefinition> children, RuleDefinition parentGroup)
		{
			if (children == null || children.Count == 0)
			{
				throw new ArgumentException();
			}

			PriceModTypes priceModType = parentGroup == null ? default(PriceModTypes) : parentGroup.PriceModType;
			RuleDefinition firstChild = children[0];
			RuleDefinition newGroup = new RuleDefinition()
			{
				Disabled = false,
				GroupName = "Autogenerated",
				IsGroup = true,
				ParametricID = firstChild.ParametricID,
				PriceBookID = firstChild.PriceBookID,
				ParentID = firstChild.ParentID,
				PriceModType = priceModType,
				RuleID = NextAutoGeneratedGroupID--,
				RuleListID = firstChild.RuleListID,
				RuleOrder = firstChild.RuleOrder,
				RuleType = firstChild.RuleType
			};
			newGroup.SubRules.AddRange(children);
			return newGroup;
		}

		/// <summary>
		/// Non-negative IDs give "_R" plus the ID. Negative IDs give "_S" plus
		/// FirstAutoGeneratedGroupID minus RuleID plus 1. A group whose RuleID equals
		/// FirstAutoGeneratedGroupID gets "_S1", and the next one down gets "_S2".
		/// </summary>
		protected string GetSubroutineName(string baseRoutineName, RuleDefinition group)
		{
			// This will return a sub-routine name that conforms to a pattern that the Rule Editor UI can
			// recognize.
			if (group.RuleID >= 0)
			{
				return baseRoutineName + "_R" + group.RuleID.ToString();
			}
			else
			{
				return baseRoutineName + "_S" + (((-1) * (group.RuleID - FirstAutoGeneratedGroupID)) + 1).ToString();
			}
		}

		protected string GetSubroutineCallComment(RuleDefinition group, bool commentTextOnly)
		{
			if (group.RuleID >= 0)
			{
				string commentText = " Call Subfunction for Group " + group.GroupName;
				if (commentTextOnly)
				{
					return commentText;
				}
				return m_sIndent + "'" + commentText + Environment.NewLine;
			}
			else
			{
				return null;
			}
		}

		/// <summary>
		/// A null description gives an empty comment line with no rule ID. Otherwise, CRLF and lone
		/// CR are first normalized to LF, and each LF then becomes newline, indent and apostrophe,
		/// so every line stays a comment. Example: rule 7 with "A\r\nB" gives 'Rule ID: 7, A and
		/// then 'B on its own indented line.
		/// </summary>
		protected string GetDescriptionAsMultiLineCommment(RuleDefinition ruleDef)
		{
			if (ruleDef.Description == null)
			{
				return m_sIndent + "'";
			}
			else
			{
				string rawComment = "Rule ID: " + ruleDef.RuleID.ToString() + ", ";
				rawComment += ruleDef.Description;
				rawComment = rawComment.Replace("\r\n", "\n").Replace('\r', '\n');
				rawComment = rawComment.Replace("\n", Environment.NewLine + m_sIndent + "'");
				return m_sIndent + "'" + rawComment;
			}
		}

		/// <summary>
		/// Removes CR and turns LF into a space, so a multi-line description collapses onto one
		/// comment line.
		/// </summary>
		protected string GetDescriptionAsSingleLineComment(SimpleRule rule)
		{
			if (rule.Description == null)
			{
				return m_sIndent + "'";
			}
			else
			{
                return m_sIndent + "'" + rule.Description.Replace("\r", "").Replace("\n", " ");
			}
		}

		/// <summary>
		/// m_iSupportsCustomFunctions caches a three-state answer: 0 not yet checked, 1 supported,
		/// 2 unsupported. The check runs once, comparing m_sStdPKVersion with 3.5.1015.0, and a
		/// null or empty version counts as unsupported. Later changes to m_sStdPKVersion do not
		/// change the cached answer.
		/// </summary>
		protected virtual bool SupportsCustomFunctions()
		{
			if (m_iSupportsCustomFunctions == 0)
			{
				// Haven't determined whether custom functions are supported yet.  Need to figure it our.
				if (!string.IsNullOrEmpty(m_sStdPKVersion))
				{
					if (ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1015.0")))
					{
						// The standard script generator version is large enough to support custome functions.
						m_iSupportsCustomFunctions = 1;
					}
					else
					{
						m_iSupportsCustomFunctions = 2;
					}
				}
				else
				{
					m_iSupportsCustomFunctions = 2;
				}
			}
			return (m_iSupportsCustomFunctions == 1);
		}

		/// <summary>
		/// Uses the same three-state caching and version threshold as SupportsCustomFunctions, but
		/// keeps its own field, so each answer is cached on its own.
		/// </summary>
		protected virtual bool SupportsDetailDrawings()
		{
			if (m_iSupportsDetailDrawings == 0)
			{
				// Haven't determined whether detail drawings are supported yet.  Need to figure it our.
				if (!string.IsNullOrEmpty(m_sStdPKVersion))
				{
					if (ApplicationVersioning.VersionGreaterThanOrEqualTo(ApplicationVersioning.CreateVersionFromText(m_sStdPKVersion), ApplicationVersioning.CreateVersionFromText("3.5.1015.0")))
					{
						// The standard script generator version is large enough to support detail drawings.
						m_iSupportsDetailDrawings = 1;
					}
					else
					{
						m_iSupportsDetailDrawings = 2;
					}
				}
				else
				{
					m_iSupportsDetailDrawings = 2;
				}
			}
			return (m_iSupportsDetailDrawings == 1);
		}

		/// <summary>
		/// Raises StatusMessage only when there is a subscriber; otherwise the message is
		/// discarded.
		/// </summary>
		protected virtual void UpdateStatusMessage(string sMsg)
		{
			if (StatusMessage != null)
			{
				StatusMessage(sMsg);
			}
		}

		#region StatementGenerators

		/// <summary>
		/// Returns null unless the question is a MullValue question. Existing variables are matched
		/// on condition type only, so there is at most one MullValue variable per condition type. A
		/// new one takes the next m_iCounter value. Unlike the other helpers, this one does not set
		/// Used.
		/// </summary>
		protected QuestionValueVariable FindOrCreateMullValue(SimpleRuleQuestion ruleQ)
		{
			if (ruleQ == null || ruleQ.Type != SimpleRuleQuestionTypes.MullValue)
			{
				return null;
			}


			QuestionValueVariable variable = null;
			bool alreadyCreated = false;
			foreach (QuestionValueVariable v in m_MullVariables.MullValueVariables)
			{
				if (v.QuestionConditionType == ruleQ.QuestionConditionType)
				{
					alreadyCreated = true;
					variable = v;
					break;
				}
			}

			if (!alreadyCreated)
			{
				variable = new QuestionValueVariable("MullValue", m_iCounter++, ruleQ.QuestionConditionType, string.Empty, QuestionValueVariablePropertyType.Answer);
				variable.ContainerName = m_MullVariables.ObjectName;
				m_MullVariables.MullValueVariables.Add(variable);
			}

			return variable;
		}

		/// <summary>
		/// Returns null when the question is not MullExtValue or its ExtensibleMullQuestionID is 0.
		/// A match requires both the question ID and the condition type to agree. When setUsed is
		/// true, Used is set on either the found or the new variable.
		/// </summary>
		protected QuestionVariable<int> FindOrCreateExtensibleMullQuestion(SimpleRuleQuestion ruleQ, bool setUsed)
		{
			if (ruleQ == null || ruleQ.ExtensibleMullQuestionID == 0 || ruleQ.Type != SimpleRuleQuestionTypes.MullExtValue)
			{
				return null;
			}


			QuestionVariable<int> variable = null;
			bool alreadyCreated = false;
			foreach (QuestionVariable<int> qv in m_MullVariables.ExtensibleMullQuestions)
			{
				if (qv.QuestionID == ruleQ.ExtensibleMullQuestionID && qv.QuestionConditionType == ruleQ.QuestionConditionType)
				{
					alreadyCreated = true;
					variable = qv;
					break;
				}
			}

			if (!alreadyCreated)
			{
				variable = new QuestionVariable<int>(ruleQ.ExtensibleMullQuestionID, ruleQ.QuestionName, m_iCounter++, ruleQ.QuestionConditionType, string.Empty, "ExtensibleMullQuestion");
				variable.ContainerName = m_MullVariables.ObjectName;
				variable.ValueVariable.ContainerName = m_MullVariables.ObjectName;
				m_MullVariables.ExtensibleMullQuestions.Add(variable);
			}

			if (setUsed)
			{
				variable.Used = true;
			}

			return variable;
		}

		/// <summary>
		/// Shortcut that requires a matching condition type and marks the variable as used.
		/// </summary>
		protected QuestionVariable<Guid> FindOrCreateQuestion(SimpleRuleQuestion ruleQ, QuestionListVariable list)
		{
			return FindOrCreateQuestion(ruleQ, list, false, true);
		}

		/// <summary>
		/// Returns null for a missing question, an empty QuestionID or a null list. With
		/// ignoreConditionType, the first variable with the same ID is reused whatever its
		/// condition type. A new variable takes the list's GroupBackendName, and the list's
		/// ContainerName is set on both the variable and its value variable.
		/// </summary>
		protected QuestionVariable<Guid> FindOrCreateQuestion(SimpleRuleQuestion ruleQ, QuestionListVariable list, bool ignoreConditionType, bool setUsed)
		{
			if (ruleQ == null || ruleQ.QuestionID == Guid.Empty || list == null)
			{
				return null;
			}

			QuestionVariable<Guid> variable = null;
			bool alreadyCreated = false;
			foreach (QuestionVariable<Guid> qv in list.Questions)
			{
				if ((qv.QuestionID == ruleQ.QuestionID) && (qv.QuestionConditionType == ruleQ.QuestionConditionType || ignoreConditionType))
				{
					alreadyCreated = true;
					variable = qv;
					break;
				}
			}

			if (!alreadyCreated)
			{
				variable = new QuestionVariable<Guid>(ruleQ.QuestionID, ruleQ.QuestionName, m_iCounter++, ruleQ.QuestionConditionType, list.GroupBackendName, "Question");
				variable.ContainerName = list.ContainerName;
				variable.ValueVariable.ContainerName = list.ContainerName;
				list.Questions.Add(variable);
			}

			if (setUsed)
			{
				variable.Used = true;
			}

			return variable;
		}

		/// <summary>
		/// Unit and wrap questions are matched by GroupID within their own container, and an empty
		/// GroupID yields null. GA line-item and window-set questions always get the first list
		/// already in their container, which is marked used. Complete_Window_Glass_Name uses a
		/// single shared GPQA/Glass list. Any other type yields null.
		/// </summary>
		protected QuestionListVariable FindOrCreateQuestionList(SimpleRuleQuestion ruleQ)
		{
			if (ruleQ == null)
			{
				return null;
			}

			QuestionListVariable questionList = null;

			bool alreadyCreated = false;
			switch (ruleQ.Type)
			{
				case SimpleRuleQuestionTypes.UnitQuestion:
					if (ruleQ.GroupID != Guid.Empty)
					{
						foreach (QuestionListVariable qlv in m_UnitOrSubunitVariables.QuestionLists)
						{
							if (ruleQ.GroupID == qlv.GroupID)
							{
								questionList = qlv;
								alreadyCreated = true;
								break;
							}
						}
						if (false == alreadyCreated)
						{
							questionList = new QuestionListVariable(ruleQ.GroupID, ruleQ.GroupName, m_iCounter++);
							questionList.ContainerName = m_UnitOrSubunitVariables.ObjectName;
							m_UnitOrSubunitVariables.QuestionLists.Add(questionList);
						}
					}
					break;

				case SimpleRuleQuestionTypes.WrapQuestion:
					if (ruleQ.GroupID != Guid.Empty)
					{
						foreach (QuestionListVariable qlv in m_WrapVariables.QuestionLists)
						{
							if (ruleQ.GroupID == qlv.GroupID)
							{
								questionList = qlv;
								alreadyCreated = true;
								break;
							}
						}

						if (false == alreadyCreated)
						{
							questionList = new QuestionListVariable(ruleQ.GroupID, ruleQ.GroupName, m_iCounter++);
							questionList.ContainerName = m_WrapVariables.ObjectName;
							m_WrapVariables.QuestionLists.Add(questionList);
						}
					}
					break;

				case SimpleRuleQuestionTypes.GALineItemQuestion:
					questionList = m_GAVariables.QuestionLists[0];
					questionList.Used = true;
					break;

				case SimpleRuleQuestionTypes.Complete_Window_Glass_Name:
					// There's only one Glass Picture variable.  Using the group name of GPQA to differentiate it
					// from the others.
					foreach (QuestionListVariable qlv in m_UnitOrSubunitVariables.QuestionLists)
					{
						if (qlv.GroupBackendName == "GPQA" && qlv.VariableType == "Glass")
						{
							questionList = qlv;
							alreadyCreated = true;
							break;
						}
					}
					if (false == alreadyCreated)
					{
						questionList = new QuestionListVariable("GPQA", "Glass");
						questionList.ContainerName = m_UnitOrSubunitVariables.ObjectName;
						m_UnitOrSubunitVariables.QuestionLists.Add(questionList);
						// Marks the container's glass list variable used only when the GPQA list
						// is first created.
						m_UnitOrSubunitVariables.FindVariable(VAR_GLASS_LIST).Used = true;
					}
					break;

				case SimpleRuleQuestionTypes.WindowSetQuestion:
					questionList = m_WindowSetVariables.QuestionLists[0];
					questionList.Used = true;
					break;
			}


			return questionList;
		}

		/// <summary>
		/// Returns null for a null question; otherwise passes the question's dimension fields to
		/// the full overload.
		/// </summary>
		protected DimensionVariable FindOrCreateDimension(SimpleRuleQuestion ruleQ, bool ignoreConditionType, bool setUsed)
		{
			if (ruleQ == null)
			{
				return null;
			}
			return FindOrCreateDimension(ruleQ.DimensionID, ruleQ.DimensionName, ruleQ.Type, ruleQ.QuestionConditionType, ignoreConditionType, setUsed);
		}

		/// <summary>
		/// The level picks the container: unit/subunit, window set or window group. Any other
		/// level, or an empty dimension ID, yields null. Matching follows the same ID and optional
		/// condition-type rule as questions. Name and value variable both take the container's
		/// ObjectName.
		/// </summary>
		protected DimensionVariable FindOrCreateDimension(Guid dimensionID, string dimensionName, SimpleRuleQuestionTypes level, QuestionConditionTypes questionConditionType, bool ignoreConditionType, bool setUsed)
		{
			if (dimensionID == Guid.Empty)
			{
				return null;
			}

			DimensionVariable dimensionVariable = null;
			bool alreadyCreated = false;
			string containerName = null;
			List<DimensionVariable> values = null;
			switch (level)
			{
				case SimpleRuleQuestionTypes.UnitDimension:
					containerName = m_UnitOrSubunitVariables.ObjectName;
					values = m_UnitOrSubunitVariables.Dimensions;
					break;

				case SimpleRuleQuestionTypes.WindowSetDimension:
					containerName = m_WindowSetVariables.ObjectName;
					values = m_WindowSetVariables.Dimensions;
					break;

				case SimpleRuleQuestionTypes.WindowGroupDimension:
					containerName = m_WindowGroupVariables.ObjectName;
					values = m_WindowGroupVariables.Dimensions;
					break;
				default:
					return null;
			}

			foreach (DimensionVariable dv in values)
			{
				if (dimensionID == dv.DimensionID && (questionConditionType == dv.QuestionConditionType || ignoreConditionType))
				{
					dimensionVariable = dv;
					alreadyCreated = true;
					break;
				}
			}

			if (!alreadyCreated)
			{
				dimensionVariable = new DimensionVariable(dimensionID, dimensionName, m_iCounter++, questionConditionType);
				dimensionVariable.ContainerName = containerName;
				dimensionVariable.ValueVariable.ContainerName = containerName;
				values.Add(dimensionVariable);
			}

			if (setUsed)
			{
				dimensionVariable.Used = true;
			}

			return dimensionVariable;
		}

		/// <summary>
		/// Only WindowInfo returns true. Every other container returns false, or throws an
		/// ApplicationException naming that script kind and the rule ID when invalidIsError is
		/// true.
		/// </summary>
		protected bool ValidateContainerForUseWithMultipleUnitConditions(VariableContainerClass currentContainer, SimpleRule simpleRule, bool invalidIsError)
		{
			if (currentContainer is WindowInfo)
			{
				return true;
			}
			else if (currentContainer is WindowSetInfo)
			{
				if (invalidIsError)
				{
					throw new ApplicationException("The windowset script does not support rule conditions that target multiple units.  Rule ID = " + simpleRule.ID.ToString());
				}
			}
			else if (currentContainer is WindowGroupInfo)
			{
				if (invalidIsError)
				{
					throw new ApplicationException("The windowgroup script does not support rule conditions that target multiple units.  Rule ID = " + simpleRule.ID.ToString());
				}
			}
			else if (currentContainer is MullInfo)
			{
				if (invalidIsError)
				{
					throw new ApplicationException("The mulling script does not support rule conditions that target multiple units.  Rule ID = " + simpleRule.ID.ToString());
				}
			}
			else if (currentContainer is GrilleAppInfo)
			{
				if (invalidIsError)
				{
					throw new ApplicationException("The grille script does not support rule conditions that target multiple units.  Rule ID = " + simpleRule.ID.ToString());
				}
			}
			else
			{
				if (invalidIsError)
				{
					throw new ApplicationException("Rule conditions that target multiple units can only be used within the window script.  Rule ID = " + simpleRule.ID.ToString());
				}
			}

			return false;
		}


		/// <summary>
		/// Validation is called with invalidIsError true, so a container that is not a window
		/// throws rather than returning null. Functions are reused by rule, condition type and
		/// script variable name. A new function gets an empty name suffix, and the variable name is
		/// passed as its value argument.
		/// </summary>
		protected MultipleUnitsConditionFunction FindOrCreateMultipleUnitsConditionFunction(VariableContainerClass currentContainer, SimpleRule simpleRule, ScriptVariable standardScript, ConditionTypes sourceConditionType)
		{
			if (currentContainer == null || simpleRule == null || standardScript == null)
			{
				return null;
			}

			MultipleUnitsConditionFunction func = null;
			if (ValidateContainerForUseWithMultipleUnitConditions(currentContainer, simpleRule, true))
			{
				func = currentContainer.FindMultipleUnitsConditionFunctions(simpleRule, sourceConditionType, standardScript.VariableName);
				if (func == null)
				{
					func = new MultipleUnitsConditionFunction(simpleRule, sourceConditionType, m_iCounter++, string.Empty, standardScript.VariableName, currentContainer.ObjectName);
					func.SourceScriptVariable = standardScript;
					currentContainer.MultipleUnitsConditionFunctions.Add(func);
				}
			}
			return func;
		}

		/// <summary>
		/// Only unit questions are accepted; every other type throws. standardScript must be
		/// non-null because its VariableName is read for the lookup. The suffix is the question
		/// name plus the condition-type word. The value is the answer name for Answer, or the
		/// answer value for the string and float types. Other condition types keep the bare name
		/// and an empty value.
		/// </summary>
		protected MultipleUnitsConditionFunction FindOrCreateMultipleUnitsConditionFunction(SimpleRule simpleRule, SimpleRuleQuestion sourceQuestion, QuestionVariable<Guid> standardScript)
		{
			if (simpleRule == null || sourceQuestion == null)
			{
				return null;
			}

			MultipleUnitsConditionFunction func = null;
			VariableContainerClass currentContainer = null;
			switch (sourceQuestion.Type)
			{
				case SimpleRuleQuestionTypes.UnitQuestion:
					currentContainer = m_UnitOrSubunitVariables;
					break;
				case SimpleRuleQuestionTypes.WrapQuestion:
					throw new ApplicationException("The wrapping script does not support rule conditions that target multiple units.  Rule ID = " + simpleRule.ID.ToString());
				case SimpleRuleQuestionTypes.GALineItemQuestion:
					throw new ApplicationException("The grille app script does not support rule conditions that target multiple units.  Rule ID = " + simpleRule.ID.ToString());
				default:
					throw new ApplicationException("A question type was expected but an invalid simple rule question type of " + sourceQuestion.Type.ToString() + " was used instead.  Rule ID = " + simpleRule.ID.ToString());
			}

			func = currentContainer.FindMultipleUnitsConditionFunctions(simpleRule, simpleRule.ConditionTypes.SourceQuestionCondition, standardScript.VariableName);
			if (func == null)
			{
				string functionNameSuffix = sourceQuestion.QuestionName;
				string sourceConditionValue = string.Empty;
				switch (sourceQuestion.QuestionConditionType)
				{
					case QuestionConditionTypes.Answer:
						functionNameSuffix += "Answer";
						sourceConditionValue = sourceQuestion.AnswerName ?? string.Empty;
						break;
					case QuestionConditionTypes.StringValue:
						functionNameSuffix += "StringValue";
						sourceConditionValue = sourceQuestion.AnswerValue ?? string.Empty;
						break;
					case QuestionConditionTypes.FloatValue:
						functionNameSuffix += "FloatValue";
						sourceConditionValue = sourceQuestion.AnswerValue ?? string.Empty;
						break;
				}
				func = new MultipleUnitsConditionFunction(simpleRule, simpleRule.ConditionTypes.SourceQuestionCondition, m_iCounter++, functionNameSuffix, sourceConditionValue, currentContainer.ObjectName);
				func.SourceQuestionVariable = standardScript;
				currentContainer.MultipleUnitsConditionFunctions.Add(func);
			}
			return func;
		}

		/// <summary>
		/// Same lookup-or-create flow as the question overload, but only unit dimensions are
		/// accepted. The suffix starts from the dimension's backend name, and the dimension
		/// variable is recorded as the source.
		/// </summary>
		protected MultipleUnitsConditionFunction FindOrCreateMultipleUnitsConditionFunction(SimpleRule simpleRule, SimpleRuleQuestion sourceQuestion, DimensionVariable standardScript)
		{
			if (simpleRule == null || sourceQuestion == null)
			{
				return null;
			}

			MultipleUnitsConditionFunction func = null;
			VariableContainerClass currentContainer = null;
			switch (sourceQuestion.Type)
			{
				case SimpleRuleQuestionTypes.UnitDimension:
					currentContainer = m_UnitOrSubunitVariables;
					break;
				case SimpleRuleQuestionTypes.WindowSetDimension:
					throw new ApplicationException("The windowset script does not support rule conditions that target multiple units.  Rule ID = " + simpleRule.ID.ToString());
				case SimpleRuleQuestionTypes.WindowGroupDimension:
					throw new ApplicationException("The windowgroup script does not support rule conditions that target multiple units.  Rule ID = " + simpleRule.ID.ToString());
				default:
					throw new ApplicationException("A dimension type was expected but an invalid simple rule question type of " + sourceQuestion.Type.ToString() + " was used instead.  Rule ID = " + simpleRule.ID.ToString());
			}

			func = currentContainer.FindMultipleUnitsConditionFunctions(simpleRule, simpleRule.ConditionTypes.SourceQuestionCondition, standardScript.VariableName);
			if (func == null)
			{
				string functionNameSuffix = standardScript.DimensionBackendName;
				string sourceConditionValue = string.Empty;
				switch (sourceQuestion.QuestionConditionType)
				{
					case QuestionConditionTypes.Answer:
						functionNameSuffix += "Answer";
						sourceConditionValue = sourceQuestion.AnswerName ?? string.Empty;
						break;
					case QuestionConditionTypes.StringValue:
						functionNameSuffix += "StringValue";
						sourceConditionValue = sourceQuestion.AnswerValue ?? string.Empty;
						break;
					case QuestionConditionTypes.FloatValue:
						functionNameSuffix += "FloatValue";
						sourceConditionValue = sourceQuestion.AnswerValue ?? string.Empty;
						break;
				}
				func = new MultipleUnitsConditionFunction(simpleRule, simpleRule.ConditionTypes.SourceQuestionCondition, m_iCounter++, functionNameSuffix, sourceConditionValue, currentContainer.ObjectName);
				func.SourceDimensionVariable = standardScript;
				currentContainer.MultipleUnitsConditionFunctions.Add(func);
			}
			return func;
		}

		#endregion

		#region Variables

		/// <summary>
		/// Emits the tmpCondition declaration, then a props object for each used container, built
		/// from its script-side object. Each adds matching text to the call-argument and
		/// parameter-definition builders. Every fragment starts with ", " so it can follow existing
		/// parameters. Both builders are filled in the same fixed order, so arguments and parameter
		/// definitions line up.
		/// </summary>
		private void SetupVariables(StringBuilder sbTop, StringBuilder groupFuncParams, StringBuilder groupFuncParamDefs)
		{
			sbTop.AppendLine();
			sbTop.AppendLine(m_sIndent + "Dim tmpCondition As Boolean");

			if (m_GAVariables.Used)
			{
				sbTop.Append(m_sIndent + "Dim gaProps As " + m_GAVariables.ClassName);
				sbTop.AppendLine(" = New " + m_GAVariables.ClassName + "(ga)");
				groupFuncParams.Append(", gaProps");
				groupFuncParamDefs.Append(", gaProps As " + m_GAVariables.ClassName);
			}

			if (m_WrapVariables.Used)
			{
				sbTop.Append(m_sIndent + "Dim wrapProps As " + m_WrapVariables.ClassName);
				sbTop.AppendLine(" = New " + m_WrapVariables.ClassName + "(oWrap)");
				groupFuncParams.Append(", wrapProps");
				groupFuncParamDefs.Append(", wrapProps As " + m_WrapVariables.ClassName);
			}

			if (m_WindowVariables.Used)
			{
				sbTop.Append(m_sIndent + "Dim winProps As " + m_WindowVariables.ClassName);
				sbTop.AppendLine(" = New " + m_WindowVariables.ClassName + "(oWindow)");
				groupFuncParams.Append(", winProps");
				groupFuncParamDefs.Append(", winProps As " + m_WindowVariables.ClassName);
			}

			if (m_MullVariables.Used)
			{
				sbTop.Append(m_sIndent + "Dim mullProps As " + m_MullVariables.ClassName);
				sbTop.AppendLine(" = New " + m_MullVariables.ClassName + "(mull)");
				groupFuncParams.Append(", mullProps");
				groupFuncParamDefs.Append(", mullProps As " + m_MullVariables.ClassName);
			}

			if (m_WindowSetVariables.Used)
			{
				sbTop.Append(m_sIndent + "Dim wsProps As " + m_WindowSetVariables.ClassName);
				sbTop.AppendLine(" = New " + m_WindowSetVariables.ClassName + "(windowSet)");
				groupFuncParams.Append(", wsProps");
				groupFuncParamDefs.Append(", wsProps As " + m_WindowSetVariables.ClassName);
			}

			if (m_WindowGroupVariables.Used)
			{
				sbTop.Append(m_sIndent + "Dim wgProps As " + m_WindowGroupVariables.ClassName);
				sbTop.AppendLine(" = New " + m_WindowGroupVariables.ClassName + "(windowGroup)");
				groupFuncParams.Append(", wgProps");
				groupFuncParamDefs.Append(", wgProps As " + m_WindowGroupVariables.ClassName);
			}

			sbTop.AppendLine();
		}

		private void SetupVariables(StringBuilder sbTop, StringBuilder groupFuncParams, StringBuilder groupFuncParamDefs, StringBuilder groupFunctionVariableDefs)
		{
			// The (Action)null cast selects the five-argument overload and passes no extra action.
			SetupVariables(sbTop, groupFuncParams, groupFuncParamDefs, groupFunctionVariableDefs, (Action)null);
		}
		#endregion

	}
}
