using System.Collections.Generic;

namespace WeltaRia
{
    [System.Serializable]
    public partial class AnswerList : List<Answer> {

        /// <summary>
        /// The answer of that backend name in any case; Nothing when there is none: the pieces name
        /// one answer in several cases (WindowQuestionFiltering_Hardware_Accessories's handle locations "... From Bottom Of Sash", which
        /// CSSharedFunctions and WindowQuestionFiltering_Hardware_Accessories compare as "... From Bottom of Sash").
        /// </summary>
        public Answer this[string BackendName]
        {
            get { return Find(a => string.Equals(a.BackendName, BackendName, System.StringComparison.OrdinalIgnoreCase)); }
        }

        /// <summary>Shows or hides the answers of those backend names.</summary>
        public void SetVisible(bool Visible, params string[] BackendNames)
        {
            foreach (string name in BackendNames)
            {
                Answer answer = this[name];
                if (answer != null)
                    answer.Visible = Visible;
            }
        }

        public void HideAllAnswers()
        {
            ForEach(a => a.Visible = false);
        }

        public void ShowAllAnswers()
        {
            ForEach(a => a.Visible = true);
        }

        public List<Answer> GetVisibleAnswers()
        {
            return FindAll(a => a.Visible);
        }

        public int VisibleAnswerCount()
        {
            return FindAll(a => a.Visible).Count;
        }
    }
}
