using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The questions of an extensible mull.</summary>
    public class ExtensibleMullQuestionList : List<ExtensibleMullQuestion>
    {
        /// <summary>The question of that backend name; Nothing when there is none.</summary>
        public ExtensibleMullQuestion this[string BackendName]
        {
            get { return Find(q => q.BackendName == BackendName); }
        }
    }
}
