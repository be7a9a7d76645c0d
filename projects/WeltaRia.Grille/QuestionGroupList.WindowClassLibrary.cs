using System.Collections.Generic;

namespace WeltaRia
{
    public partial class QuestionGroupList
    {
        public QuestionGroupList()
        {
        }

        /// <summary>A list of the same groups (a window's serialization sorts such a copy for hashing).</summary>
        public QuestionGroupList(IEnumerable<QuestionGroup> groups) : base(groups)
        {
        }
    }

    /// <summary>Orders question groups by their back-end names.</summary>
    public class QuestionGroupComparerByBackendName : IComparer<QuestionGroup>
    {
        public int Compare(QuestionGroup x, QuestionGroup y)
        {
            return string.CompareOrdinal(x.BackendName, y.BackendName);
        }
    }
}
