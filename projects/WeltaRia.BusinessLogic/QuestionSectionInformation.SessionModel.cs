/*
 * Exposes one section's questions through the same ordering the static multi-section enumeration
 * uses.
 */
using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    public partial class QuestionSectionInformation
    {
        /// <summary>This section's questions in display order.</summary>
        public IEnumerable<QuestionInformation> EnumerateQuestions()
        {
            // If SubQuestions is null, the static method skips this section, giving an empty
            // sequence.
            return EnumerateQuestions(new[] { this });
        }
    }
}
