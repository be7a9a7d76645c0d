namespace WeltaRia
{
    /// <summary>One bar of a grille pattern.</summary>
    public partial class GrilleBar
    {
        public GrilleBarTypes GrilleBarType { get; set; }

        public GrilleBar()
        {
        }

        public GrilleBar(GrilleBarTypes GrilleBarType)
        {
            this.GrilleBarType = GrilleBarType;
        }

        // Where the bar is drawn, and, for an arc, its center, radius and angles.
        public float DrawStartX { get; set; }
        public float DrawStartY { get; set; }
        public float DrawEndX { get; set; }
        public float DrawEndY { get; set; }
        public float CenterX { get; set; }
        public float CenterY { get; set; }
        public float Radius { get; set; }
        public float StartRad { get; set; }
        public float EndRad { get; set; }
        public float Length { get; set; }

        /// <summary>True when the bar's start (end) touches the glass edge or another bar.</summary>
        public bool StartTouch { get; set; }
        public bool EndTouch { get; set; }

        /// <summary>The bar's outline, and the outlines used for the BOM, inside the airspace and inside the glass.</summary>
        public SegmentList GrilleBarSegments { get; set; } = new SegmentList();
        public SegmentList GrilleBarSegmentsForBOM { get; set; } = new SegmentList();
        public SegmentList GrilleBarSegmentsAirSpace { get; set; } = new SegmentList();
        public SegmentList GrilleBarSegmentsInternal { get; set; } = new SegmentList();

        /// <summary>A copy of the bar with copies of its outlines.</summary>
        public GrilleBar CloneMe()
        {
            GrilleBar copy = (GrilleBar)MemberwiseClone();
            copy.GrilleBarSegments = Copy(GrilleBarSegments);
            copy.GrilleBarSegmentsForBOM = Copy(GrilleBarSegmentsForBOM);
            copy.GrilleBarSegmentsAirSpace = Copy(GrilleBarSegmentsAirSpace);
            copy.GrilleBarSegmentsInternal = Copy(GrilleBarSegmentsInternal);
            return copy;
        }

        private static SegmentList Copy(SegmentList source)
        {
            SegmentList copy = new SegmentList();
            if (source != null)
                copy.AddRange(source);
            return copy;
        }
    }
}
