/*
 * Holds one grille question's display, backend and none-selected names, visibility, stop types,
 * marketing text, info link and what it asks, as plain settable properties whose only logic is
 * copying.
 */
using TormeVex;

namespace WeltaRia
{
    /// <summary>A grille question.</summary>
    public class GrilleQuestion
    {

        public string DisplayName { get; set; }

        public string BackendName { get; set; }

        public string NoneSelectedName { get; set; }

        public bool Visible { get; set; }

        public TormeVex.StopTypeEnum UnansweredStopType { get; set; }

        public string MarketingText { get; set; }

        public int ID { get; set; }

        public string InfoLinkURL { get; set; }
        public string InfoLinkIconURL { get; set; }
        public string InfoLinkToolTipMessage { get; set; }
        public TormeVex.StopTypeEnum StopType { get; set; }

        /// <summary>What the grille question asks.</summary>
        public GrilleQuestionType GrilleQuestionType { get; set; }

        /// <summary>
        /// MemberwiseClone copies each property by value, so the copy shares its strings with the
        /// original.
        /// </summary>
        public GrilleQuestion Clone()
        {
            return (GrilleQuestion)MemberwiseClone();
        }
    }
}
