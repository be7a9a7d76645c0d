using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>
    /// One change a global change (or a preference) makes to a question: the answer it puts in, on the
    /// lines whose answer is one of MatchValues (or that have none, with MatchUnanswered).
    /// </summary>
    public partial class GlobalChange
    {
        public string Name { get; set; }
        public List<string> MatchValues { get; set; }
        public bool MatchUnanswered { get; set; }
        public string ReplacementValue { get; set; }
        public string ReplacementAnswerValue { get; set; }
        public int BrandID { get; set; }
        public bool TreatAsPreference { get; set; }
        public bool PreferenceIsActive { get; set; }
        public ConfiguratorPreferenceType PreferenceType { get; set; }
    }
}
