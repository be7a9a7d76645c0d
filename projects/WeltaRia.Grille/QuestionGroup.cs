using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    public class QuestionGroup : IInfoLinkEntity
    {
        public string BackendName { get; set; }

        public QuestionList Questions { get; } = new QuestionList();

        /// <summary>A copy of the group with copies of its questions.</summary>
        public QuestionGroup Clone()
        {
            QuestionGroup copy = new QuestionGroup { BackendName = BackendName, ID = ID, GroupOrder = GroupOrder, Name = Name, CurrentState = CurrentState,
                InfoLinkURL = InfoLinkURL, InfoLinkIconURL = InfoLinkIconURL, InfoLinkToolTipMessage = InfoLinkToolTipMessage };
            foreach (Question question in Questions)
                copy.Questions.Add(question.Clone());
            return copy;
        }

        public Guid ID { get; set; }

        public int GroupOrder { get; set; }

        public string Name { get; set; }

        public ExpandedState CurrentState { get; set; }

        public string InfoLinkURL { get; set; }

        public string InfoLinkIconURL { get; set; }

        public string InfoLinkToolTipMessage { get; set; }

        public void HideAllQuestions()
        {
            Questions.HideAllQuestions();
        }

        public bool HasVisibleQuestions
        {
            get { return Questions.Exists(q => q.Visible); }
        }
    }
}
