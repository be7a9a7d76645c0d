// Stand-in for the quoting program's dimension model (not rebuilt): a named measure.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    public class Dimension : TormeVex.ProductGroups.ProductGroupInterface, IInfoLinkEntity
    {
        public string BackendName { get; set; }

        public string DisplayName { get; set; }

        public float Value { get; set; }

        public Guid DimensionID { get; set; }

        public bool Visible { get; set; }

        public QuestionTypes QuestionType { get; set; }

        public AnsweredBy AnsweredBy { get; set; }

        public TormeVex.ProductGroups.clsProductGroup ActiveProductGroup { get; set; }

        public FilteringTypes FilterType { get; set; }

        public MeasurementTypes MeasurementKind { get; set; }

        public bool DefinesStandard { get; set; }

        public int Order { get; set; }

        public bool ConvertUOM { get; set; }

        public bool Locked { get; set; }

        public WeltaRia.CommonLogicValues CommonLogicValue { get; set; }

        public bool IncludeInAttributeDisplay { get; set; }

        public bool CheckConsistency { get; set; }

        public bool InconsistencyCheckLocked { get; set; }

        public bool RequireAllUnitsInWindowSetSelected { get; set; }

        public StopTypeEnum UnansweredStopType { get; set; }

        public bool ShowAlternateUOM { get; set; }

        public AnswerList Answers { get; set; } = new AnswerList();

        public Answer CurrentAnswer { get; set; }

        public string CurrentAnswerBackendName
        {
            get { return CurrentAnswer == null ? null : CurrentAnswer.BackendName; }
        }

        public string PreferredAnswer { get; set; }

        public string PreferredAnswerValue { get; set; }

        /// <summary>Answers the dimension and records who answered it.</summary>
        public void SetCurrentAnswerAndAnsweredBy(Answer answer, AnsweredBy answeredBy)
        {
            CurrentAnswer = answer;
            if (answer != null)
            {
                Value = answer.FloatValue;
            }
            AnsweredBy = answeredBy;
        }

        public void SetValueAndAnsweredBy(float value, AnsweredBy answeredBy)
        {
            Value = value;
            AnsweredBy = answeredBy;
        }

        /// <summary>The preferred answer: the answer of the preferred name, else the preferred value; false when there is none.</summary>
        public bool GetPreferredAnswer(out Answer answer, out string stringValue, out float floatValue)
        {
            answer = string.IsNullOrEmpty(PreferredAnswer) ? null : Answers.Find(a => a.BackendName == PreferredAnswer);
            stringValue = PreferredAnswerValue ?? PreferredAnswer;
            float.TryParse(PreferredAnswerValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out floatValue);
            return answer != null || !string.IsNullOrEmpty(PreferredAnswer);
        }

        public string InfoLinkURL { get; set; }

        public string InfoLinkToolTipMessage { get; set; }

        public string InfoLinkIconURL { get; set; }
    }
}
