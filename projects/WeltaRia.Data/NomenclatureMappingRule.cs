/*
 * Holds one rule's data: a nomenclature answer, the series and window sets it lists, and the
 * layout, window and wrapping answers plus the grille app and pattern values. There is no logic
 * here.
 */
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>A rule mapping a nomenclature answer to window answers.</summary>
    public class NomenclatureMappingRule
    {

        public QAPair NomenclatureAnswer { get; set; }

        /// <summary>
        /// SeriesIDs, WindowSetIDs and the answer lists are null until assigned, not empty.
        /// </summary>
        public List<int> SeriesIDs { get; set; }

        public List<int> WindowSetIDs { get; set; }

        public QAPairList LayoutAnswers { get; set; }

        public QAPairList WindowAnswers { get; set; }

        public QAPairList WrappingAnswers { get; set; }

        public int GrilleAppAnswer { get; set; }

        public int GrillePatternAnswer { get; set; }

        public int ID { get; set; }
    }
}
