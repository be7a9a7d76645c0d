/*
 * Collects, for one standard group, the question IDs it saves, split into plain, wrap, grille
 * application and grille pattern questions, along with its dimensions.
 */
using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The questions of a standard group.</summary>
    public class StandardGroupQuestions
    {

        public Guid GroupID { get; set; }

        /// <summary>
        /// Every list here is get-only and created empty, so none is ever null; fill them in place.
        /// </summary>
        public List<object> Dimensions { get; } = new List<object>();

        public List<Guid> Questions { get; } = new List<Guid>();

        public List<Guid> WrapQuestions { get; } = new List<Guid>();

        public List<StandardGrilleQuestion> GrilleAppQuestions { get; } = new List<StandardGrilleQuestion>();

        public List<StandardGrilleQuestion> GrillePatternQuestions { get; } = new List<StandardGrilleQuestion>();
    }
}
