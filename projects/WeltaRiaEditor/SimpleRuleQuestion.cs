/*
 * Describes one question, dimension or answer that a rule condition tests, identified by GUIDs for
 * the group, question and dimension along with names and answer text. SameCondition decides
 * whether two instances test the same information. It first matches kind, condition type, question
 * type and visibility check, then the fields that identify that kind. DeepCopy copies every
 * property value from another instance. The two lookup methods collect error and warning messages
 * one per line, which any caller can read but only this class or a subclass can set.
 */
using System;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Base class representing a question on a rule.
	/// </summary>
	public class SimpleRuleQuestion
	{
        public int ID { set; get; }

        public int GenericIntID { set; get; }

        public SimpleRuleQuestionTypes Type { set; get; }

        public Guid GroupID { set; get; }

        public string GroupName { set; get; }

        public Guid QuestionID { set; get; }

        public string QuestionName { set; get; }

        public Guid DimensionID { set; get; }

        public string DimensionName { set; get; }

        public int ExtensibleMullQuestionID { get; set; }

        public QuestionTypes QuestionType { set; get; }

        public QuestionConditionTypes QuestionConditionType { set; get; }

        public string AnswerName { set; get; }

        public int? AnswerOnWindowQuestionCount { set; get; }

        public int? AnswerOnWrappingQuestionCount { set; get; }

        public int? AnswerOnGrilleAppQuestionCount { set; get; }

        public int? AnswerOnGrillePatternQuestionCount { set; get; }

        public int? AnswerOnLayoutQuestionCount { set; get; }

        public string AnswerValue { set; get; }

        public bool QuestionGroupOnly { set; get; }

        public bool CheckVisibility { set; get; }

		public bool SourceMissing { set; get; }

        public bool ErrorOnLookup { get; protected set; }

        public string LookupErrorMessage { get; protected set; }

        public bool WarningOnLookup { get; protected set; }

        public string LookupWarningMessage { get; protected set; }

        /// <summary>
        /// Every string set here starts empty rather than null. LookupWarningMessage,
        /// WarningOnLookup, QuestionType, ExtensibleMullQuestionID and the nullable answer counts
        /// keep their type defaults.
        /// </summary>
        public SimpleRuleQuestion()
		{
			this.Type = SimpleRuleQuestionTypes.NotSet;
			this.GroupID = Guid.Empty;
			this.GroupName = String.Empty;
			this.QuestionID = Guid.Empty;
			this.QuestionName = String.Empty;
			this.AnswerName = String.Empty;
			this.AnswerValue = String.Empty;
			this.ID = 0;
			this.CheckVisibility = false;
			this.DimensionID = Guid.Empty;
			this.DimensionName = String.Empty;
			this.QuestionConditionType = QuestionConditionTypes.NotSpecified;
            this.QuestionGroupOnly = false;
            this.SourceMissing = false;
            this.ErrorOnLookup = false;
            this.LookupErrorMessage = String.Empty;
            this.GenericIntID = 0;
		}

		/// <summary>
		/// This function will compare the current question to another question and see if the two conditions
		/// match each other.  This will be specific to the actual type and differences.
		/// </summary>
		/// <param name="compare">Question to compare to.</param>
		/// <returns>True if both questions test against the same information.</returns>
		public bool SameCondition(SimpleRuleQuestion compare)
		{
			// A null comparison target is never the same condition.
			if (compare == null)
				return false;

			// These four fields must match for every kind; if any one differs, the switch below is
			// skipped and the result is false.
			bool bAbleToConfirmSameNess = (this.Type == compare.Type);
			bAbleToConfirmSameNess &= (this.QuestionConditionType == compare.QuestionConditionType);
			bAbleToConfirmSameNess &= (this.QuestionType == compare.QuestionType);
			bAbleToConfirmSameNess &= (this.CheckVisibility == compare.CheckVisibility);

			if (bAbleToConfirmSameNess)
			{
				// Each kind then compares only its identifying fields, with case-sensitive string
				// equality on names and values. For example, two WindowQuestion entries with equal
				// GroupID, QuestionID, AnswerName and AnswerValue match even when their GroupName
				// or QuestionName differ.
				switch (this.Type)
				{
					case SimpleRuleQuestionTypes.WindowQuestion:
					case SimpleRuleQuestionTypes.WrappingQuestion:
						// Window and wrapping questions also require the same GroupID, which
						// layout and grille questions do not check.
						bAbleToConfirmSameNess &= (this.GroupID == compare.GroupID);
						bAbleToConfirmSameNess &= (this.QuestionID == compare.QuestionID);
						bAbleToConfirmSameNess &= (this.AnswerName == compare.AnswerName);
						bAbleToConfirmSameNess &= (this.AnswerValue == compare.AnswerValue);
						break;

					case SimpleRuleQuestionTypes.LayoutQuestion:
						bAbleToConfirmSameNess &= (this.QuestionID == compare.QuestionID);
						bAbleToConfirmSameNess &= (this.AnswerName == compare.AnswerName);
						bAbleToConfirmSameNess &= (this.AnswerValue == compare.AnswerValue);
						break;
                    case SimpleRuleQuestionTypes.GrilleAppQuestion:
                        bAbleToConfirmSameNess &= (this.QuestionID == compare.QuestionID);
                        bAbleToConfirmSameNess &= (this.AnswerName == compare.AnswerName);
                        bAbleToConfirmSameNess &= (this.AnswerValue == compare.AnswerValue);
                        break;
					case SimpleRuleQuestionTypes.WindowDimension:
					case SimpleRuleQuestionTypes.WindowSetDimension:
					case SimpleRuleQuestionTypes.WindowGroupDimension:
						// The dimension kinds match on DimensionID instead of QuestionID.
						bAbleToConfirmSameNess &= (this.DimensionID == compare.DimensionID);
						bAbleToConfirmSameNess &= (this.AnswerName == compare.AnswerName);
						bAbleToConfirmSameNess &= (this.AnswerValue == compare.AnswerValue);
						break;

					case SimpleRuleQuestionTypes.ExtensibleMullQuestion:
						bAbleToConfirmSameNess &= (this.ExtensibleMullQuestionID == compare.ExtensibleMullQuestionID);
						bAbleToConfirmSameNess &= (this.AnswerName == compare.AnswerName);
						bAbleToConfirmSameNess &= (this.AnswerValue == compare.AnswerValue);
						break;

					case SimpleRuleQuestionTypes.MullValue:
						bAbleToConfirmSameNess &= (this.AnswerName == compare.AnswerName);
						bAbleToConfirmSameNess &= (this.AnswerValue == compare.AnswerValue);
						break;
                    // GrilleApp and GrillePattern compare AnswerValue only, so their AnswerName
                    // may differ.
                    case SimpleRuleQuestionTypes.GrilleApp:
                        bAbleToConfirmSameNess &= (this.AnswerValue == compare.AnswerValue);
                        break;
                    case SimpleRuleQuestionTypes.GrillePattern:
                        bAbleToConfirmSameNess &= (this.AnswerValue == compare.AnswerValue);
                        break;
                    case SimpleRuleQuestionTypes.GrillePatternQuestion:
                        bAbleToConfirmSameNess &= (this.QuestionID == compare.QuestionID);
                        bAbleToConfirmSameNess &= (this.AnswerName == compare.AnswerName);
                        bAbleToConfirmSameNess &= (this.AnswerValue == compare.AnswerValue);
                        break;
                    // Any kind not listed, including the constructor's NotSet, is never treated as
                    // the same, even when an instance is compared with itself.
                    default:
                        bAbleToConfirmSameNess = false;
                        break;
				}

			}

			return bAbleToConfirmSameNess;
		}


		/// <summary>
		/// This function will establish a default QuestionConditionType based on the QuestionType.  This is not the best way
		/// of doing things, since it can be possible and desired to have two different QuestionConditionType's mapped to the
		/// same QuestionType.
		/// </summary>
		public void SetQuestionConditionTypeFromQuestionType()
		{
			// Question types other than these four leave QuestionConditionType as it was.
			if (QuestionType == QuestionTypes.FreePricedChoice || QuestionType == QuestionTypes.MultiChoiceText)
			{
				this.QuestionConditionType = QuestionConditionTypes.MultiChoiceAnswer;
			}
			else if (QuestionType == QuestionTypes.FreeNumeric)
			{
				this.QuestionConditionType = QuestionConditionTypes.FreeNumeric;
			}
			else if (QuestionType == QuestionTypes.FreeText)
			{
				this.QuestionConditionType = QuestionConditionTypes.FreeText;
			}
		}

		/// <summary>
		/// Standard blind copy function.  Copies all of the primitive types and enums.
		/// </summary>
		/// <param name="SourceObject">Source object to copy.</param>
		virtual public void DeepCopy(SimpleRuleQuestion SourceObject)
		{
			// Every property is an enum, Guid, int, nullable int, bool or string, so plain
			// assignment leaves no changeable state shared with the source. The protected setters
			// are reachable here because the target is this class.
			this.Type = SourceObject.Type;
			this.GroupID = SourceObject.GroupID;
			this.QuestionID = SourceObject.QuestionID;
			this.GroupName = SourceObject.GroupName;
			this.QuestionName = SourceObject.QuestionName;
			this.AnswerName = SourceObject.AnswerName;
			this.AnswerValue = SourceObject.AnswerValue;
			this.QuestionType = SourceObject.QuestionType;
			this.ID = SourceObject.ID;
			this.DimensionID = SourceObject.DimensionID;
			this.DimensionName = SourceObject.DimensionName;
			this.QuestionConditionType = SourceObject.QuestionConditionType;
			this.CheckVisibility = SourceObject.CheckVisibility;
			this.ExtensibleMullQuestionID = SourceObject.ExtensibleMullQuestionID;
			this.GenericIntID = SourceObject.GenericIntID;
			this.AnswerOnGrilleAppQuestionCount = SourceObject.AnswerOnGrilleAppQuestionCount;
			this.AnswerOnGrillePatternQuestionCount = SourceObject.AnswerOnGrillePatternQuestionCount;
			this.AnswerOnLayoutQuestionCount = SourceObject.AnswerOnLayoutQuestionCount;
			this.AnswerOnWindowQuestionCount = SourceObject.AnswerOnWindowQuestionCount;
			this.AnswerOnWrappingQuestionCount = SourceObject.AnswerOnWrappingQuestionCount;
			this.ErrorOnLookup = SourceObject.ErrorOnLookup;
			this.LookupErrorMessage = SourceObject.LookupErrorMessage;
			this.LookupWarningMessage = SourceObject.LookupWarningMessage;
			this.QuestionGroupOnly = SourceObject.QuestionGroupOnly;
			this.SourceMissing = SourceObject.SourceMissing;
			this.WarningOnLookup = SourceObject.WarningOnLookup;
		}

        /// <summary>
        /// Sets the flag and appends the message, putting a newline first when earlier text exists.
        /// For example, "A" then "B" gives "A", NewLine, "B". Nothing here clears earlier messages.
        /// </summary>
        public void OnLookupErrorOccured(string errorMessage)
        {
            this.ErrorOnLookup = true;

            if (!string.IsNullOrEmpty(this.LookupErrorMessage))
            {
                this.LookupErrorMessage += System.Environment.NewLine;
            }
            this.LookupErrorMessage += errorMessage;
        }

        /// <summary>
        /// Works like OnLookupErrorOccured but for warnings. Because LookupWarningMessage starts as
        /// null, the first call skips the separator, and += treats the null as empty.
        /// </summary>
        public void OnLookupWarningFound(string warningMessage)
		{
			this.WarningOnLookup = true;

			if (!string.IsNullOrEmpty(this.LookupWarningMessage))
			{
				this.LookupWarningMessage += System.Environment.NewLine;
			}
			this.LookupWarningMessage += warningMessage;
		}
	}
}
