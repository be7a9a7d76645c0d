// Stand-in for the quoting program's wrapping model (not rebuilt): the windows and windowsets a
// wrapping covers, and its question groups.
using System;
using System.Collections;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections.Generic;

namespace WeltaRia
{
    public abstract class AVSAWrapping : AVSAObject
    {
        /// <summary>A copy of the wrapping for another data access.</summary>
        public virtual AVSAWrapping Clone(WeltaRia.Data.IDataAccess dataAccess)
        {
            AVSAWrapping copy = (AVSAWrapping)MemberwiseClone();
            copy.DataAccess = dataAccess;
            return copy;
        }

        public QuestionGroupList QuestionGroups { get; set; } = new QuestionGroupList();

        public List<AWindow> Windows { get; } = new List<AWindow>();

        public List<AWindowset> WindowSets { get; } = new List<AWindowset>();

        public int WrapID { get; set; }

        /// <summary>Answers a wrapping question with a value and records who answered it.</summary>
        public virtual void TrackQuestionChange(Question question, float value, AnsweredBy answeredBy)
        {
            question.CurrentFloatValue = value;
            question.AnsweredBy = answeredBy;
        }

        public virtual void TrackQuestionChange(Question question, string value, AnsweredBy answeredBy)
        {
            Answer answer = question.Answers.Find(a => a.BackendName == value);
            if (answer != null)
            {
                question.CurrentAnswer = answer;
            }
            else
            {
                question.CurrentStringValue = value;
            }
            question.AnsweredBy = answeredBy;
        }

        public virtual void TrackQuestionChange(Question question, Answer answer, AnsweredBy answeredBy)
        {
            question.CurrentAnswer = answer;
            question.AnsweredBy = answeredBy;
        }

        public virtual void InitDatabaseObjects()
        {
        }
    }
}
