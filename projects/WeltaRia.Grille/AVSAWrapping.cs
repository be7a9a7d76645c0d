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

        public virtual void InitDatabaseObjects()
        {
        }
    }
}
