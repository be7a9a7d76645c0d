// Stand-in for the quoting program's wrapping model (not rebuilt): the windows and windowsets a
// wrapping covers, and its question groups.
using System.Collections.Generic;

namespace WeltaRia
{
    public abstract class AVSAWrapping
    {
        public QuestionGroupList QuestionGroups { get; set; } = new QuestionGroupList();

        public List<AWindow> Windows { get; } = new List<AWindow>();

        public List<AWindowset> WindowSets { get; } = new List<AWindowset>();
    }
}
