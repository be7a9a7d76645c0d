namespace WeltaRia
{
    /// <summary>The grille questions of a window.</summary>
    public class GrilleQuestionGroup
    {

        public int ID { get; set; }

        public string Name { get; set; }

        public string BackendName { get; set; }

        public ExpandedState CurrentState { get; set; }

        public int GroupOrder { get; set; }

        public object Clone()
        {
            return MemberwiseClone();
        }

        public GrilleQuestion GrilleTypeQuestion { get; set; }

        public GrilleQuestion GrillePatternQuestion { get; set; }
    }
}
