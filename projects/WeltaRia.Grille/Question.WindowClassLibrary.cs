namespace WeltaRia
{
    public partial class Question
    {
        /// <summary>How far two values may differ and still compare equal (the serialization writes it when not the default).</summary>
        public float CompareValueTolerance { get; set; } = 0.0001f;

        /// <summary>Whether the value follows the stacked unit's; written only when off.</summary>
        public bool SyncWhenStacking { get; set; } = true;

        /// <summary>Whether the question is shown in the drawing's annotations.</summary>
        public bool ShowInDEC { get; set; } = true;
    }
}
