using System;

namespace TormeVex.Preferences
{
    /// <summary>
    /// One preference: the answer (by name, or a value) the user or brand prefers for a question
    /// or dimension of a group, under a header ("WindowSet Dimension", ...), for a brand.
    /// </summary>
    public class clsPreferences
    {
        public int BrandID { get; set; }
        public string HeaderName { get; set; }
        public string GroupName { get; set; }
        public string BackendGroupName { get; set; }
        /// <summary>The question or dimension name, as shown (translated).</summary>
        public string Name { get; set; }
        /// <summary>The name before translation; null when it was not translated.</summary>
        public string UntranslatedName { get; set; }
        public string AnswerName { get; set; }
        public string AnswerValue { get; set; }
        public string OverrideQuestionAnswerName { get; set; }

        /// <summary>True when the group name is this preference's, without regard to case and outer spaces.</summary>
        public bool GroupNameMatches(string groupName)
        {
            return string.Equals((GroupName ?? string.Empty).Trim(), (groupName ?? string.Empty).Trim(), StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>True when the untranslated name (or the name, when not translated) is the given one.</summary>
        public bool NameMatchesUntranslated(string name)
        {
            return string.Equals((UntranslatedName ?? Name ?? string.Empty).Trim(), (name ?? string.Empty).Trim(), StringComparison.OrdinalIgnoreCase);
        }
    }
}
