using ZALDETIA.Controls.RenderControl.Primes;

namespace WeltaRia
{
    /// <summary>
    /// A pane of a window: its own grille pattern questions, its outline (GlassSegments) and its
    /// daylight opening (DOSegments), their bounds, and the primes drawn for it.
    /// </summary>
    public partial class Glass
    {
        public PrimeContainer oPC = new PrimeContainer();

        public QuestionList Questions { get; set; } = new QuestionList();

        public SegmentList GlassSegments { get; set; } = new SegmentList();

        public SegmentList DOSegments { get; set; } = new SegmentList();

        public float StartX { get; set; }
        public float StartY { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }

        public float DOStartX { get; set; }
        public float DOStartY { get; set; }
        public float DOWidth { get; set; }
        public float DOHeight { get; set; }

        public WindowTypes GlassShape { get; set; }
        public FacingTypes GlassFacing { get; set; }
        public int GlassNumber { get; set; }

        /// <summary>False when the glass is not drawn.</summary>
        public bool DrawOrNot { get; set; } = true;
    }
}
