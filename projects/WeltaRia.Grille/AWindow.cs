using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>
    /// A window of a product selection: its question groups, its panes and its grille
    /// application and pattern.
    /// </summary>
    public abstract class AWindow
    {
        public Guid ID { get; set; } = Guid.NewGuid();
        public QuestionGroupList QuestionGroups { get; } = new QuestionGroupList();
        public List<Glass> glass { get; } = new List<Glass>();
        public AGrilleApp Grilleapp { get; set; }
        public AGrillePattern Grillepattern { get; set; }
        public List<AGrilleApp> AllGrilleApps { get; } = new List<AGrilleApp>();
        public List<AGrillePattern> AllGrillePatterns { get; } = new List<AGrillePattern>();

        public AGrilleApp GetGrilleApp(int GAI)
        {
            return AllGrilleApps.Find(app => app.GAI == GAI);
        }

        public AGrillePattern GetGrillePattern(int GPI)
        {
            return AllGrillePatterns.Find(pattern => pattern.GPI == GPI);
        }

        /// <summary>Applies the current grille application to the window.</summary>
        public abstract void GrilleAppChange();

        /// <summary>Applies the current grille pattern to the window.</summary>
        public abstract void GrillePatternChange();
    }
}
