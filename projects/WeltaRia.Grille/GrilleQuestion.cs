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
    }
}
