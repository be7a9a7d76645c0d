using System.Collections;
using System.Drawing;
using TormeVex.ProductGroups;
using System;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRia
{
    [Serializable]
    public partial class Question : TormeVex.ProductGroups.ProductGroupInterface, IInfoLinkEntity
    {
        public Guid QuestionID { get; set; } = Guid.NewGuid();
        public string BackendName { get; set; }
        public string DisplayName { get; set; }
        public QuestionTypes QuestionType { get; set; }
        public bool Visible { get; set; } = true;
        public bool Locked { get; set; }
        public StopTypeEnum StopType { get; set; }
        public AnswerList Answers { get; set; } = new AnswerList();
        private Answer _currentAnswer;

        /// <summary>
        /// The selected answer; selecting a named one also sets the question's text value to its backend name and, when that
        /// names a number, its value (GP12 defaults and copies its spoke and lite counts so, then reads their values).
        /// </summary>
        public Answer CurrentAnswer
        {
            get { return _currentAnswer; }
            set
            {
                _currentAnswer = value;
                float number;
                if (value != null && value.BackendName != null)
                {
                    CurrentStringValue = value.BackendName;
                    if (float.TryParse(value.BackendName, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out number))
                        CurrentFloatValue = number;
                }
            }
        }

        /// <summary>The backend name of the current answer; null when there is none (WeltaRia.PKLibrary's and WeltaRia.PKLibrary.Derived's callers test it for Nothing).</summary>
        public string CurrentAnswerBackendName
        {
            get { return CurrentAnswer == null ? null : CurrentAnswer.BackendName; }
        }

        public float CurrentFloatValue { get; set; } = -1;
        public string CurrentStringValue { get; set; } = "";

        /// <summary>The answers shown to the user, in order.</summary>
        public List<Answer> GetVisibleAnswers()
        {
            return Answers.FindAll(answer => answer.Visible);
        }

        /// <summary>A copy with its own current value; the answers are shared.</summary>
        public Question Clone()
        {
            return (Question)MemberwiseClone();
        }

        public TormeVex.ProductGroups.clsProductGroup ActiveProductGroup { get; set; }

        public FilteringTypes FilterType { get; set; }

        public bool HasHelp { get; set; }

        public AnsweredBy AnsweredBy { get; set; }

        public bool UOMConversion { get; set; }

        public bool DefaultVisible { get; set; }

        public bool IncludeInAttributeDisplay { get; set; }

        public bool CheckConsistency { get; set; }

        public bool InconsistencyCheckLocked { get; set; }

        public int QuestionOrder { get; set; }

        public bool ExcludeFromHash { get; set; }

        public StopTypeEnum UnansweredStopType { get; set; }

        public string InfoLinkIconURL { get; set; }

        public string InfoLinkURL { get; set; }

        public string MarketingText { get; set; }

        public bool DefinesStandard { get; set; }

        public bool AllowDrawingPreview { get; set; }

        public bool CausesRedraw { get; set; }

        public CommonLogicValues CommonLogicValue { get; set; }

        public bool DeletesGlass { get; set; }

        public string DefaultAnswer { get; set; }

        public LayoutQuestionTypes LayoutQuestionType { get; set; }

        public string PreferredAnswer { get; set; }

        public string PreferredAnswerValue { get; set; }

        /// <summary>The preferred answer: the answer of the preferred name, else the preferred value; false when there is none.</summary>
        public bool GetPreferredAnswer(out Answer answer, out string stringValue, out float floatValue)
        {
            answer = string.IsNullOrEmpty(PreferredAnswer) ? null : Answers.Find(a => a.BackendName == PreferredAnswer);
            stringValue = PreferredAnswerValue ?? PreferredAnswer;
            float.TryParse(PreferredAnswerValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out floatValue);
            return answer != null || !string.IsNullOrEmpty(PreferredAnswer);
        }

        public bool PreserveOnTransform { get; set; }

        public bool RequireAllUnitsInWindowSetSelected { get; set; }

        /// <summary>Answers the question with its default answer, unless the settings apply "unanswered" instead of default answers.</summary>
        public void SetDefaultAnswer(bool applyUnansweredInsteadOfDefaultAnswer = false)
        {
            Answer answer = string.IsNullOrEmpty(DefaultAnswer) || applyUnansweredInsteadOfDefaultAnswer ? null : Answers.Find(a => a.BackendName == DefaultAnswer);
            if (answer != null)
            {
                CurrentAnswer = answer;
                AnsweredBy = AnsweredBy.Default;
            }
        }

        public string InfoLinkToolTipMessage { get; set; }

        /// <summary>How the question is locked across the units of the line item.</summary>
        public CommonLock CommonLocked { get; set; }

        /// <summary>True once the program or a PK library, not the user, changed the question.</summary>
        public bool SystemModified { get; set; }

        public void SetSystemModified(bool Modified)
        {
            SystemModified = Modified;
        }

        public void HideAllAnswers()
        {
            Answers.HideAllAnswers();
        }

        public void ShowAllAnswers()
        {
            Answers.ShowAllAnswers();
        }

        public int VisibleAnswerCount()
        {
            return Answers.VisibleAnswerCount();
        }

        /// <summary>Selects the answer of that backend name; false, and the answer unchanged, when there is none.</summary>
        public bool SetCurrentAnswer(string BackendName)
        {
            Answer answer = Answers[BackendName];
            if (answer == null)
                return false;
            CurrentAnswer = answer;
            return true;
        }

        /// <summary>Selects the answer of that backend name and records who answered.</summary>
        public bool SetCurrentAnswerByAnswerNameAndAnsweredBy(string BackendName, AnsweredBy answeredBy)
        {
            if (!SetCurrentAnswer(BackendName))
                return false;
            AnsweredBy = answeredBy;
            return true;
        }

        /// <summary>Sets the value and records who answered.</summary>
        public void SetCurrentFloatValueAndAnsweredBy(float Value, AnsweredBy answeredBy)
        {
            CurrentFloatValue = Value;
            AnsweredBy = answeredBy;
        }

        /// <summary>Keeps the current answer when it is still visible; else selects the first visible answer, or none.</summary>
        public void ValidateCurrentAnswer()
        {
            if (CurrentAnswer != null && CurrentAnswer.Visible && Answers.Contains(CurrentAnswer))
                return;
            List<Answer> visible = Answers.GetVisibleAnswers();
            CurrentAnswer = visible.Count > 0 ? visible[0] : null;
        }
    }
}
